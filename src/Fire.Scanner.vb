Option Compare Text
Option Strict Off
Option Explicit On
Partial Public Class Fire
    Inherits System.Windows.Forms.Form

    '€€ Interpreter state

    ' The running text, the place being read in it, and the end of what the last scan read.
    Private Verb As String = ""
    Private Position As Integer
    Private EndPos As Integer
    ' Block transfer: while XitFlag is set, code is only scanned, XitLevel deep in blocks; a "{"
    ' block begins at XitAnchor.
    Private XitFlag As Boolean
    Private XitLevel As Integer
    Private XitAnchor As Integer
    Private CatFlag As Boolean
    ' The look block being run: its anchor, and whether an alternative matched (LookTriggered),
    ' all match (LookThru, "~"), none match (LookSkip, "^"), the anchor is tested by code
    ' (LookInline, bare "|"), or alternatives are counted (LookTally, "^" before the block).
    Private LookAnchor As String = ""
    Private LookTriggered As Boolean
    Private LookThru As Boolean
    Private LookInline As Boolean
    Private LookSkip As Boolean
    Private LookTally As Boolean
    Private LookCount As Integer
    Private FileProc As String = ""
    Private SingleStep As Boolean

    '€€ Scanning

    ''' <summary>
    ''' A word ends at a blank or control character, or where a string, block, call or look opens
    ''' or closes.
    ''' </summary>
    Private Function WordEnds(ByVal at As Integer) As Boolean
        Dim c As String = Mid(Verb, at, 1)
        Return AscW(c) <= 32 OrElse InStr("""'(){}<>[]|", c, CompareMethod.Binary) > 0
    End Function

    ''' <summary>
    ''' The word that begins at Position, its first character whatever it is: "+5 x" gives "+5".
    ''' EndPos is left on the character after it.
    ''' </summary>
    Private Function NextToken() As String
        EndPos = Position + 1
        Do While EndPos <= Len(Verb) AndAlso Not WordEnds(EndPos)
            EndPos = EndPos + 1
        Loop
        Return Mid(Verb, Position, EndPos - Position)
    End Function

    ''' <summary>
    ''' The name after the sign at Position: "!total 5" gives "total", a lone "!" gives "".
    ''' </summary>
    Private Function NextValue() As String
        Return Mid(NextToken(), 2)
    End Function

    ''' <summary>
    ''' The text after the opening character at Position up to the closer, where a doubled closer
    ''' stands for one: "a""b" gives a"b. Position moves past the closer (or the end of Verb when
    ''' there is none).
    ''' </summary>
    Private Function NextString(ByVal closer As String) As String
        Dim found As New System.Text.StringBuilder
        Dim at As Integer = Position + 1
        Do While at <= Len(Verb)
            If Mid(Verb, at, 1) = closer Then
                If Mid(Verb, at + 1, 1) <> closer Then Exit Do
                at = at + 1
            End If
            found.Append(Mid(Verb, at, 1))
            at = at + 1
        Loop
        Position = at + 1
        EndPos = Position
        Return found.ToString
    End Function

    ''' <summary>
    ''' "%" remarks the rest of its line: EndPos is left on the line's end.
    ''' </summary>
    Private Sub NextTerm()
        EndPos = Position
        Do While EndPos <= Len(Verb) AndAlso Mid(Verb, EndPos, 1) <> vbCr AndAlso Mid(Verb, EndPos, 1) <> vbLf
            EndPos = EndPos + 1
        Loop
    End Sub

    '€€ Calls

    ''' <summary>
    ''' Saves the running text and place as a return frame, resumed when the text set next is used
    ''' up.
    ''' </summary>
    Private Sub PushCurrent()
        AddCall(ReturnLevel, Verb, Position)
    End Sub

    ''' <summary>
    ''' Pushes code as a call, to be run later by ")(" or the end of a look block, or taken as
    ''' text by "*". The data stack is not touched.
    ''' </summary>
    Private Sub PushCall(ByVal code As String, ByVal level As Integer)
        AddCall(level, code, 1)
    End Sub

    ''' <summary>
    ''' ")(" runs the call pushed back-th last (1 is the newest), then goes on here.
    ''' </summary>
    Private Sub PushPullCall(ByVal back As Integer)
        Dim s As Integer = NewestCall(1, back)
        If s = 0 Then Err.Raise(-12, "Calls", "No call to run")
        Dim code As String = ObjectsC(s).Verb
        DropCall(s)
        PushCurrent()
        Verb = code
        Position = 1
    End Sub

    ''' <summary>
    ''' At the end of a look block its relook call runs, and the rest of the running text resumes
    ''' after it.
    ''' </summary>
    Private Sub SwapCurrent()
        PushPullCall(1)
    End Sub

    ''' <summary>
    ''' "*" takes the newest call off the call stack as text.
    ''' </summary>
    Private Function PopCallData() As String
        Dim s As Integer = NewestCall(1)
        If s = 0 Then Err.Raise(-12, "Calls", "No call to take")
        PopCallData = ObjectsC(s).Verb
        DropCall(s)
    End Function

    ''' <summary>
    ''' The running text is used up: the newest unlocked return frame resumes (False). With none
    ''' left the run is over (True), and what the call stack still holds is let go.
    ''' </summary>
    Private Function PullUnlocked() As Boolean
        Dim s As Integer = NewestCall(ReturnLevel)
        If s = 0 Then
            ClearCalls()
            Return True
        End If
        Verb = ObjectsC(s).Verb
        Position = ObjectsC(s).Position
        DropCall(s)
        Return False
    End Function

    ''' <summary>
    ''' "?" leaves the running text; its caller resumes.
    ''' </summary>
    Private Sub XitExiting()
        Position = Len(Verb) + 1
    End Sub

    Private Sub NoOp()
    End Sub

    '€€ Base words

    ''' <summary>
    ''' The words the engine itself writes into code: relook, written by "&lt;" and "[" to restore
    ''' the look state of the enclosing block, and the logicals that Logic writes.
    ''' </summary>
    Private Function SupBase(ByVal baseitem As String) As Boolean
        SupBase = True
        On Error GoTo problem
        Select Case baseitem
            Case "relook"
                LookInline = PopLogic()
                LookThru = PopLogic()
                LookTriggered = PopLogic()
                LookAnchor = PopObject()
            Case "true"
                PushLogical(True)
            Case "false"
                PushLogical(False)
            Case Else
                SupBase = False
        End Select
        On Error GoTo 0
        Exit Function
problem:
        If GlobalError(Err.Number, Err.Source & "/Base Support/" & baseitem, Err.Description) Then Resume Next
    End Function

    ''' <summary>
    ''' Runs a stored Mep action; a failure shows the error view.
    ''' </summary>
    Private Sub Running(ByVal actupon As String)
        If Not Run(actupon) Then DispError()
    End Sub

End Class
