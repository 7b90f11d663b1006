Option Compare Text
Option Strict Off
Option Explicit On
''' <summary>
''' The Win. verbs.
''' </summary>
Module Win

    ''' <summary>
    ''' The Win. verbs. Returns False for a verb it does not know.
    ''' </summary>
    Public Function SupWin(ByVal verbsuf As String) As Boolean
        SupWin = True
        On Error GoTo Errors
        Select Case verbsuf
            Case Else
                SupWin = False
        End Select
        On Error GoTo 0
        Exit Function

Errors:
        If Fire.Erring(Err.Number, Err.Source & "/Win Support/" & verbsuf, Err.Description) Then
            Resume Next
        End If
    End Function

End Module
