' Adds groups of verbs to a stack-driven interpreter form: each Sup function receives a verb
' suffix, pops its arguments from the shared data stack with PopObject, PopLong, PopLogic or
' PopDouble, runs a form, registry, shell-link, process, URL or date operation, and pushes any
' results back. Each function returns True when Select Case matches the verb and False from Case
' Else, so the caller can tell whether the verb was handled. Errors jump to L9, which hands Erring
' the error number, a source path tagged with the verb, and the description, and resumes at the
' next statement when Erring returns True. Shared fields such as long1, string1, MepForm and
' oShellLink carry values between calls, and Option Compare Text makes the verb matching
' case-insensitive.
Option Compare Text
Imports Microsoft.Win32
Imports System.Runtime.InteropServices
Imports VB = Microsoft.VisualBasic
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6
Partial Public Class Fire
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Handles the MEP verbs; arguments are popped in reverse of the order they were pushed, so the
    ''' last value pushed is read first.
    ''' </summary>
    Public Function SupMep(ByVal verbsuf As String) As Boolean
        Dim name2 As String
        SupMep = True
        On Error GoTo L9
        Select Case verbsuf
            Case "_"
                name2 = PopObject()
                ' An empty name pushes the current MepForm; a numeric name is converted with CLng
                ' and used as an index on Me; any other name is looked up through NumOf.
                If Len(name2) > 0 Then
                    If IsNumeric(name2) Then
                        PushObject(Me(CLng(name2)))
                    Else
                        PushStr(NumOf(name2))
                    End If
                Else
                    PushStr(MepForm)
                End If
            Case "_Hwnd"
                long1 = PopLong()
                PushStr(Hwnd(long1))
            Case "!Mep"
                MepForm = PopLong()
                ' A negative id allocates a fresh number, for example MepCounter 4 and a popped -1
                ' give MepCounter 5 and MepForm 5.
                If MepForm < 0 Then
                    MepCounter = MepCounter + 1
                    MepForm = MepCounter
                End If
            Case "/"
                MepClear(PopObject())
            Case "Action"
                MepBaseAct(PopObject())
            Case "End"
                ' MepFamily is assigned before MepEnds runs, so MepEnds sees the popped value.
                MepFamily = PopObject() : MepEnds()
            Case "Decode"
                MepDecode(PopObject())
            Case "FormOf"
                long1 = PopLong()
                PushObject(Me(long1))
            Case "Perform"
                ' Runs the same decode-then-execute sequence as the Event verb in SupApp.
                MepDecode(PopObject()) : MepExecute()
            Case "Start"
                Inject(MepF(PopObject()))
            Case "Halt"
                MepStack.Clear()
            Case "Seen"
                SubSeen(NumOf(Mep))
            Case Else
                SupMep = False
        End Select
        On Error GoTo 0
        Exit Function
' Resume Next continues with the statement after the failing one, so a verb can finish with fewer
' values pushed than usual.
L9:     If Erring(Err.Number, Err.Source & "/MEP Support/" & verbsuf, Err.Description) Then Resume Next
    End Function
    ''' <summary>
    ''' Handles the application verbs for form geometry, ownership, the Bin folder and named keys.
    ''' </summary>
    Private Function SupApp( _
  ByVal verbsuf As String) As Boolean
        Dim DimForm As Form
        Dim BackForm As Form
        Dim AimForm As Form
        SupApp = True 'Until Proven False
        On Error GoTo L9
        Select Case verbsuf
            Case "Backing" : FormBacking(Me)
            ' Pushes five values in a fixed order, so a caller pops HasVer first and WorkingBin
            ' last.
            Case "_Bin" : PushObject(WorkingBin)
                PushObject(VerBin)
                PushObject(GetRkey("Bin"))
                PushLogical(HasBin)
                PushLogical(HasVer)
            Case "_Rect"
                ' Height is pushed last and so sits on top of the stack.
                DimForm = FormOf(PopLong())
                PushObject(DimForm.Left)
                PushObject(DimForm.Top)
                PushObject(DimForm.Width)
                PushObject(DimForm.Height)
            Case "_Sub"
                long1 = PopLong()
                ' A zero or negative id pushes this form's own handle.
                If long1 > 0 Then PushStr(FormOf(long1).Handle) Else PushStr(Me.Handle)
            Case "Bin" : PushObject(ActBin)
            Case "Dim" : SubDim(PopLong())
            Case "DimForm"
                ' The four values are popped as height, width, top, left, so the script pushes
                ' them as left, top, width, height; only this form is resized.
                long4 = PopLong()
                long3 = PopLong()
                long2 = PopLong()
                long1 = PopLong()
                Call Me.SetBounds(long1, long2, long3, long4)
            ' End stops the whole program at once, with no further cleanup in this function.
            Case "End" : End
            Case "Event"
                MepDecode(PopObject()) : MepExecute()
            Case "Float" 'f Form
                ' The owner id sits on top of the target id; an owner below 1 makes this form the
                ' owner.
                long1 = PopLong() : long2 = PopLong()
                AimForm = FormOf(long2)
                If long1 < 1 Then
                    BackForm = Me
                Else
                    BackForm = FormOf(long1)
                End If
                AimForm.Owner = BackForm
            Case "GetBin" 'path [ errormessage
                Dim number As Integer = 0 'No Error Yet
                Dim string1 As String = ""
                ' Errors from the dialog are caught here instead of in L9, so the file name is
                ' pushed first, then the error number, with 0 meaning no error.
                On Error Resume Next
                Me.dlgSetBinSave.ShowDialog()
                number = Err.Number
                string1 = Me.dlgSetBinSave.FileName
                On Error GoTo 0
                PushObject(string1)
                PushStr(number)
            Case "GetKey"
                string4 = PopObject()
                ' string4 is popped first, so it is the last value pushed; the second argument is
                ' popped while the call is evaluated.
                PushObject(GetNkey(string4, PopObject()))
            Case "SetBin"
                ' The path is written and then read back, so WorkingBin holds the value the key
                ' actually stores.
                SetRkey("Bin", PopObject())
                WorkingBin = GetRkey("Bin")
                ' Ensures one trailing backslash, for example "D:\Work" becomes "D:\Work\" and
                ' VerBin becomes "D:\Work\" & CoreVersion & "\".
                If Strings.Right(WorkingBin, 1) <> "\" Then WorkingBin = WorkingBin & "\"
                HasBin = True
                VerBin = WorkingBin & CoreVersion & "\"
                HasVer = True
                ActBin = VerBin
            Case "SetKey"
                ' Three values are popped, top first, and the result of SetNkey is pushed.
                string5 = PopObject()
                string4 = PopObject()
                PushStr(SetNkey(string4, string5, PopObject()))
            Case "Seen"
                SubSeen(PopLong())
            Case "Serial"
                PushObject(WorkingSerial)
            Case "SubOff" : MepClose(NumOf(Mep))
            Case "SubOn" : Inject(MepF(PopObject()))
            Case Else : SupApp = False
        End Select
        On Error GoTo 0
        Exit Function
L9:     If Erring(Err.Number, Err.Source & "/Time Support/" & verbsuf, Err.Description) Then Resume Next
    End Function
    ''' <summary>
    ''' Keeps ASCII letters and digits, writes a space as "+" or "%20", and writes every other
    ''' character as "%" plus at least two hex digits, so "a b!" becomes "a%20b%21".
    ''' </summary>
    Friend Function UrlEncode( _
         ByRef StringToEncode As String, _
         Optional ByRef UsePlusRatherThanHexForSpace As Boolean = False _
      ) As String

        Dim TempAns As String = ""
        Dim CurChr As Integer

        CurChr = 1
        ' For an empty string CurChr - 1 already equals Len, so the loop is skipped and "" is
        ' returned.
        Do Until CurChr - 1 = Len(StringToEncode)
            Select Case Asc(Mid(StringToEncode, CurChr, 1))
                Case 48 To 57, 65 To 90, 97 To 122
                    TempAns = TempAns & _
                    Mid(StringToEncode, CurChr, 1)
                Case 32
                    If UsePlusRatherThanHexForSpace Then
                        TempAns = TempAns & "+"
                    Else
                        TempAns = TempAns & "%" & Hex(32)
                    End If
                Case Else
                    TempAns = TempAns & "%" & _
                    Hex(Asc(Mid(StringToEncode, _
                    CurChr, 1))).PadLeft(2, "0"c)
            End Select

            CurChr = CurChr + 1
        Loop

        UrlEncode = TempAns
    End Function
    ''' <summary>
    ''' Turns "+" into a space and "%XX" into the character with that hex code, so "a%41+b" becomes
    ''' "aA b".
    ''' </summary>
    Private Function UrlDec( _
         ByRef StringToDecode As String _
      ) As String

        'Passed in an encoded string and it will decode it for you

        Dim TempAns As String = ""
        Dim CurChr As Integer
        CurChr = 1

        ' The test uses >= because a "%" moves the index three places, which can step past the
        ' exact end.
        Do Until CurChr - 1 >= Len(StringToDecode)
            Select Case Mid(StringToDecode, CurChr, 1)
                Case "+"
                    TempAns = TempAns & " "
                Case "%"
                    ' Val parses the two characters after "%" as hex through the "&h" prefix.
                    TempAns = TempAns & Chr(CInt(Val("&h" & Mid( _
                    StringToDecode, CurChr + 1, 2))))
                    CurChr = CurChr + 2
                Case Else
                    TempAns = TempAns & Mid(StringToDecode, CurChr, 1)
            End Select
            CurChr = CurChr + 1
        Loop

        UrlDec = TempAns
    End Function
    ''' <summary>
    ''' Handles the system verbs for directories, process priority, keys, shelling out, stopping the
    ''' run and URL coding.
    ''' </summary>
    Private Function SupSystem( _
       ByVal verber As String) As Boolean
        Dim newstate As Boolean

        SupSystem = True 'until proven false
        On Error GoTo L9
        Select Case verber
            Case "Calls"
                PushObject(RecordCountC)
            Case "Chdir"
                My.Computer.FileSystem.CurrentDirectory = PopObject()
            Case "Curdir"
                PushObject(My.Computer.FileSystem.CurrentDirectory)
            Case "Events"
                Application.DoEvents()
            Case "LastApi"
                PushObject(Err.LastDllError)
            Case "Name"
                PushObject(AppNamed)
            Case "Repository"
                PushObject(Repository)
            Case "Objects"
                PushObject(DataStack.Count())
            Case "Priority"
                ' Priority pops the priority class and then a window handle, and errors in this
                ' block are ignored rather than reported.
                On Error Resume Next
                long2 = PopLong()
                long1 = PopLong()
                Call GetWindowThreadProcessId(long1, lProcessID)
                ' The process is found from the window's thread, opened, given the new class and
                ' closed again.
                lProcessHandle = OpenProcess(&H200, 0, lProcessID)
                lRet = SetPriorityClass(lProcessHandle, long2)
                lRet = CloseHandle(lProcessHandle)
                On Error GoTo L9
            Case "PriSelf"
                On Error Resume Next
                long1 = PopLong()
                ChangePriority(long1)
                On Error GoTo L9
            Case "SendKeys"
                ' The wait flag is popped before the key string.
                newstate = PopLogic()
                VB6.SendKeys(PopObject(), newstate)
            Case "Shell"
                ' Four arguments are popped top first as timeout, wait flag, window style and
                ' command, and Shell's return value is pushed.
                shellTimeout = PopLong()
                logic1 = PopLogic()
                shellStyle = PopLong()
                string1 = PopObject()
                PushObject(Shell(string1, shellStyle, logic1, shellTimeout))
            Case "Exit"
                ' Stopping clears the interpret loop flag, swaps the status labels, stops the
                ' timers and arms Timer2 to fire after one second.
                InterpretCycle = False
                Me.lblRunning.Visible = False
                Me.lblStop.Visible = True
                NoTimers()
                Restarter = ""
                Me.Timer2.Interval = 1000
                Me.Timer2.Enabled = True
            Case "UrlDec"
                PushObject(UrlDec(PopObject()))
            Case "UrlEnc"
                ' Encodes spaces as "%20", while UrlDec accepts both "+" and "%20".
                PushObject(UrlEncode(PopObject, False))
            Case Else
                SupSystem = False
        End Select
        On Error GoTo 0
        Exit Function
L9:     If Erring(Err.Number, Err.Source & "/Sysx Support/" & verber, Err.Description) Then Resume Next
    End Function
    ''' <summary>
    ''' Reads one registry value from under HKEY_LOCAL_MACHINE.
    ''' </summary>
    Public Function SupReg(ByVal verbsuf As String) As Boolean
        Dim S As String
        Dim subKeyName As String
        Dim basePath As String
        Dim SoftBin As Microsoft.Win32.RegistryKey
        Dim SoftKey As Microsoft.Win32.RegistryKey

        SupReg = True 'until proven false
        On Error GoTo L9
        Select Case verbsuf
            Case "Get"  'LastKey RType Threshold RKey
                string1 = "" 'Default
                ' Pops the value name, then the subkey name, then the base path, whatever the
                ' trailing notes say.
                S = PopObject() 'RKey registry key
                subKeyName = PopObject() 'RType registry type
                basePath = PopObject() 'RLong registry sub key
                ' CreateSubKey opens each key and creates it when absent.
                SoftBin = Registry.LocalMachine.CreateSubKey(basePath)
                SoftKey = SoftBin.CreateSubKey(subKeyName)
                ' A failed read leaves string1 as "", which is then pushed.
                On Error Resume Next
                string1 = SoftKey.GetValue(S)
                On Error GoTo 0
                SoftKey.Close()
                SoftBin.Close()
                PushStr(string1)
            Case Else
                SupReg = False
        End Select
        On Error GoTo 0
        Exit Function
L9:     If Erring(Err.Number, Err.Source & "/Registry Support/" & verbsuf, Err.Description) Then Resume Next
    End Function
    ''' <summary>
    ''' Builds Windows shortcut files through the WScript.Shell COM object created by the On verb.
    ''' </summary>
    Public Function SupShell(ByVal verbsuf As String) As Boolean
        SupShell = True 'until proven false
        On Error GoTo L9
        Select Case verbsuf
            Case "On" : Me.WshShell = CreateObject("WScript.Shell")
            Case "Off" : Me.WshShell = Nothing
            Case "Shortcut"
                ' True pops a shortcut path and starts a new link object; False discards the
                ' current one.
                logic1 = PopLogic()
                If logic1 Then
                    oShellLink = WshShell.CreateShortcut(PopObject())
                Else
                    oShellLink = Nothing
                End If
            ' The property verbs and SaveShort need an earlier Shortcut True; with oShellLink set
            ' to Nothing the failure goes to Erring.
            Case "!Target" : oShellLink.TargetPath = PopObject()
            Case "!Args" : oShellLink.Arguments = PopObject()
            Case "!Window" : oShellLink.WindowStyle = PopObject()
            Case "!HotKey" : oShellLink.HotKey = PopObject()
            Case "!Description" : oShellLink.Description = PopObject()
            Case "!Icon" : oShellLink.IconLocation = PopObject()
            Case "!Working" : oShellLink.WorkingDirectory = PopObject()
            Case "_Name" : PushObject(oShellLink.FullName)
            Case "SaveShort" : oShellLink.Save()
            Case Else : SupShell = False
        End Select
        On Error GoTo 0
        Exit Function
L9:     If Erring(Err.Number, Err.Source & "/Shell Support/" & verbsuf, Err.Description) Then Resume Next
    End Function
    ''' <summary>
    ''' Handles the date, time, window and file-timestamp verbs.
    ''' </summary>
    Private Function SupTime(ByVal verber As String) As Boolean
        Dim file1 As IO.FileInfo

        SupTime = True 'until proven false
        On Error GoTo L9
        Select Case verber
            Case "Format"
                ' The format string is popped before the value it applies to.
                string1 = PopObject()
                PushObject(VB6.Format(PopObject(), string1))
            Case "Hwnd" : PushStr(Me.Handle.ToInt32)
            Case "Pulse" : ActingPulse = PopLong()
            Case "Seen"
                If PopLogic() Then
                    Me.Show()
                Else
                    Me.Hide()
                End If
            Case "Add"
                ' Pops the interval, then the amount, then the date it is added to.
                string3 = PopObject() : double1 = PopDouble()
                PushObject(DateAdd(string3, double1, CDate(PopObject())))
            Case "Datels"
                ' With Resume Next each part falls back to "" when the stamp is not a date, so
                ' Datels always pushes four values: year, month, day, weekday.
                On Error Resume Next
                string3 = PopObject() : string2 = ""
                string2 = Year(string3) : PushObject(string2)
                string2 = Month(string3) : PushObject(string2)
                string2 = Microsoft.VisualBasic.Day(string3) : PushObject(string2)
                string2 = Weekday(string3) : PushObject(string2)
                On Error GoTo L9
            Case "Diff"
                ' The earlier date is the deepest of the three, so DateDiff measures from string1
                ' to string3 in the interval string2.
                string2 = PopObject() : string3 = PopObject() : string1 = PopObject()
                PushObject(DateDiff(string2, CDate(string1), CDate(string3)))
            ' Pops the file name, then the modified time, then the creation time, and applies both
            ' to the file.
            Case "File"
                'FileCreated FileModified FileName
                file1 = New IO.FileInfo(PopObject)
                file1.LastWriteTime = CDate(PopObject()) 'FileModifies
                file1.CreationTime = CDate(PopObject()) 'FileCreated
                file1 = Nothing
            Case "Now" : PushObject(Now)
            Case "Timels" 'Stamp Hour Minute Second
                ' Like Datels, always pushes three values, hour, minute and second, with "" for
                ' any part that fails.
                On Error Resume Next
                string3 = PopObject() : string2 = ""
                string2 = Microsoft.VisualBasic.DateAndTime.Hour(string3) : PushObject(string2)
                string2 = Minute(string3) : PushObject(string2)
                string2 = Microsoft.VisualBasic.DateAndTime.Second(string3) : PushObject(string2)
                On Error GoTo L9
            Case Else : SupTime = False
        End Select
        On Error GoTo 0
        Exit Function
L9:     If Erring(Err.Number, Err.Source & "/Time Support/" & verber, Err.Description) Then Resume Next
    End Function
End Class
