Option Compare Text
Option Strict Off
Option Explicit On
''' <summary>
''' The engine's error state: what the error view shows, and the interpreter flags an error stops.
''' </summary>
Module ErrorManager

    Public Interpreting As Boolean
    Public InterpretError As Boolean
    Public InterpretCycle As Boolean

    ' Number, source and description of the last error, for the error view.
    Public GlobalReporter As String = ""
    Public GlobalTexter As String = ""
    Public GlobalDescriber As String = ""
    ' The last error as one text ("*" when there was none) and its number.
    Public FiError As String = "*"
    Public LastFi As Integer
    Public ErrorValve As String = ""

    ''' <summary>
    ''' Records an error, stops the running script (Run then answers False and the error view
    ''' shows) and locks its call records. Answers whether the caller resumes: it does not.
    ''' </summary>
    Public Function GlobalError(ByVal errnum As Integer, ByVal errsource As String, ByVal errdesc As String) As Boolean
        GlobalReporter = CStr(errnum)
        GlobalTexter = errsource
        GlobalDescriber = errdesc
        FiError = errnum & ", " & errdesc & " <" & errsource & ">"
        LastFi = errnum
        InterpretError = True
        InterpretCycle = False
        LockC = LastC
        Return False
    End Function

End Module
