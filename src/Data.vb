Option Compare Text
Option Strict Off
Option Explicit On
''' <summary>
''' The data engine and the Data. verbs.
''' </summary>
Module Data

    ' The DAO engine Fire_Load makes, and whether it has been started.
    Public EngineStarted As Boolean
    Public CurrentDB As DAO.DBEngine

    ''' <summary>
    ''' The Data. verbs. Returns False for a verb it does not know.
    ''' </summary>
    Public Function SupData(ByVal verbsuf As String) As Boolean
        SupData = True
        On Error GoTo Errors
        Select Case verbsuf
            Case Else
                SupData = False
        End Select
        On Error GoTo 0
        Exit Function

Errors:
        If Fire.Erring(Err.Number, Err.Source & "/Data Support/" & verbsuf, Err.Description) Then
            Resume Next
        End If
    End Function

End Module
