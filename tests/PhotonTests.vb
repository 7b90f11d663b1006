Option Strict Off

''' <summary>
''' The Photoshop bridge: the Photon form opened by Mep.Start, its Pho. verbs against the
''' Photoshop stand-in and the dictionary (Bin\PhoDict.txt), and its Hub.
''' </summary>
Public Class PhotonTests

    Private Const Open As String = "-1 Mep.!Mep 'Pho' with 'Photon' Mep.Start Pho.Open "

    <Fact>
    Public Sub TypeIdsTurnToTextsAndBack()
        Try
            Dim got As String() = Results(Open &
                "'phKeySelection' Pho.StrToLong !k _k _k 'phKey' Pho.LongToStr _k 'phKey' Pho.LongToDict _k 'phCla' Pho.LongToStr " &
                """'Msge'"" Pho.StringToHash !h _h _h Pho.HashToString " &
                "'madeUpName' Pho.StrToLong !r _r _r '' Pho.LongToStr " &
                "'phClassChannel' Pho.StrToLong Pho.PushKeysInClass Pho._VisibleF true Pho.!VisibleF Pho._VisibleF")
            ' A name neither in the dictionary nor a hash gets a runtime id from Photoshop.
            Assert.InRange(CLng(got(6)), 1, &H2020201F)
            Assert.Equal({"1718838636", "phKeySelection", "Selection", "'fsel'", "1299408741", "'Msge'", got(6), "madeUpName",
                          "'Ordn'", "1", "False", "True"}, got)
        Finally
            Results("'Pho' Mep.End")
        End Try
        Assert.Equal({"0"}, Results("'Pho' Mep._"))
    End Sub

    <Fact>
    Public Sub VerbErrorsAreKeptUntilReadOrStopTheScriptOnFault()
        Dim stack As Object() = Nothing
        Try
            Assert.Equal({"-13", "-13, Stack is empty <Stacker> ...", "*", "after"},
                         Results(Open & "Pho.PushKeysInClass Pho.Result Pho.Error Pho.Error 'after'"))
            Assert.False(Runs("true Pho.Fault Pho.PushKeysInClass 'after'", stack))
            Assert.Empty(stack)
            Assert.Equal({"-13"}, Results("false Pho.Fault Pho.PushKeysInClass Pho.Result"))
        Finally
            Results("false Pho.Fault 'Pho' Mep.End")
        End Try
    End Sub

End Class
