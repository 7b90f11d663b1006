Option Compare Text
Option Explicit On
Imports Microsoft.Win32
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6

Partial Public Class Fire
    Inherits System.Windows.Forms.Form

    Private Function DoBase(verbroot As String) As Boolean

        On Error GoTo DoErr

        DoBase = True

        Select Case verbroot

            Case "active" 'Get Current Form NAME AND CONTROL INFO ****

                string4 = ""
                string5 = ""

                ' When there is no active form or control, the error is skipped and an empty
                ' string is pushed.
                On Error Resume Next

                string4 = Form.ActiveForm.Name
                string5 = VB6.GetActiveControl().Name

                On Error GoTo 0

                PushObject(string4)
                PushObject(string5)

            Case "aux"

                ' Values are popped in reverse: the script pushes the action, then the interval,
                ' the sync flag and the timer number.
                long2 = PopLong()
                logic1 = PopLogic()
                long1 = PopLong()
                string1 = PopObject()

                Aux(long2, string1, long1, logic1)

            Case "base"

                long1 = PopLong()

                ' A positive count converts decimal to that base. Zero or negative takes the
                ' reverse branch with the count negated.
                If long1 > 0 Then

                    ' CONVERT DEC TO BASE #DIGITS PARAMETER **********************************************

                    double1 = PopDouble()

                    PushObject(ConvertDecToBaseN(double1, long1))

                Else

                    ' CONVERT BASE TO DECIMAL VALUE PARAMETER is NEGATIVE # digits ******************************

                    PushStr(ConvertBaseNToDec(PopObject, -long1))

                End If

            Case "cmds"

                ' load POSSIBLE PARAMATER TYPE

                PushObject(CheckNull(ArgArray(1)))

                ' load DESCOPE

                PushObject(CmdLine)

            Case "copyfile"

                string2 = PopObject()
                string1 = PopObject()

                ' Here an existing target is overwritten, and errors go to DoErr, unlike the other
                ' file verbs, which ignore their errors.
                My.Computer.FileSystem.CopyFile(string1, string2, True)

            Case "copydir"

                string2 = PopObject()
                string1 = PopObject()

                On Error Resume Next

                My.Computer.FileSystem.CopyDirectory(string1, string2, True)

                On Error GoTo DoErr

            Case "current" 'makes this form visible/invisible

                If PopLogic() Then Show() Else Hide()

            Case "del"

                string1 = PopObject()

                On Error Resume Next

                My.Computer.FileSystem.DeleteFile(string1)

                On Error GoTo DoErr

            Case "deldir"

                string1 = PopObject()

                On Error Resume Next

                ' DeleteAllContents removes non-empty folders as well.
                My.Computer.FileSystem.DeleteDirectory(string1, Microsoft.VisualBasic.FileIO.DeleteDirectoryOption.DeleteAllContents)

                On Error GoTo DoErr

            Case "dims" 'pushes the primary screen's bounds

                ' Left and top are reported as 1, ahead of width and height.
                PushStr(1)
                PushStr(1)
                PushStr(Screen.PrimaryScreen.Bounds.Width)
                PushStr(Screen.PrimaryScreen.Bounds.Height)

            Case "direxists"

                PushObject(My.Computer.FileSystem.DirectoryExists(PopObject))

            Case "drive"

                PushObject(DriveStr(PopObject))


            Case "drops"

                string4 = ""

                If DroppedItems Then
                    ' ? whenever quote is found set toggle from current state

                    logic1 = False

                    long2 = 1
                    long3 = 0

                    ' The trailing space flushes the last unquoted token. Spaces inside quotes are
                    ' kept as part of the token.
                    string5 = Trim(CmdLine) & " "

                    ' Tokens are wrapped in Chr(145)/Chr(146) and prepended, so the output comes
                    ' out in reverse order. For the command line "a b" c, the result is Chr(145) c
                    ' Chr(146), then Chr(145) a b Chr(146), each followed by a space.
                    For long1 = 1 To Len(string5)

                        Select Case Mid(string5, long1, 1)

                            Case Chr(34)

                                If logic1 Then

                                    string4 = Chr(145) & Mid(string5, long2 + 1, long1 - (long2 + 1)) & Chr(146) & " " & string4
                                    ' Adding 2 skips the closing quote and the space after it.
                                    long2 = long1 + 2

                                Else

                                    long2 = long1

                                End If

                                logic1 = Not logic1

                            Case " "

                                If logic1 Then

                                Else

                                    If long2 < long1 Then

                                        string4 = Chr(145) & Mid(string5, long2, long1 - long2) & Chr(146) & " " & string4
                                        long2 = long1 + 1

                                    Else

                                        ' nothing to store

                                    End If

                                End If

                        End Select

                    Next long1

                End If

                PushObject(string4)
                PushLogical(DroppedItems)

            Case "escape"

                PushObject(UrlSup.UrlEnc(PopObject))

            Case "event"

                long1 = PopLong()

                Select Case long1

                    Case 0

                        CurrentEvent = PopObject()

                        NamedDoStart()

                    Case 1

                        PushStr(CurrentCount)

                    Case 2

                        PushLogical(NamedDoEvents(CurrentEvent))

                    Case 3

                        PushObject(CurrentEvent)

                End Select

            Case "exists" ' true if the file argument is found

                PushObject(My.Computer.FileSystem.FileExists(PopObject))

            Case "freeze" 'Freeze

                InterpretCycle = False

                ActingValve = True

                ' A popped interval below 1 throws and goes to DoErr.
                Timer1.Interval = PopLong()
                Timer1.Enabled = True

            Case "hexstr"

                string4 = PopObject()
                string5 = ""

                For long1 = 1 To Len(string4)
                    ' Right keeps only the last two hex digits. "A" gives 41 and a line feed gives
                    ' 0A. A code above 255 loses its high digits.
                    string5 = string5 & Strings.Right("0" & Hex(Asc(Mid(string4, long1, 1))), 2)
                Next long1

                PushObject(string5)

            Case "inhibit"

                logic1 = PopLogic()

                Dim form1 = MepFormed(MepDist.Mep)

                If IsNothing(form1) Then

                Else

                    form1.EvBypass = logic1

                End If

            Case "mkdir"

                string1 = PopObject()

                On Error Resume Next

                My.Computer.FileSystem.CreateDirectory(string1)

                On Error GoTo DoErr

            Case "monitor"

                'controls monitoring
                ' usage:
                ' ?monitor<-1/0

                Monitored = PopLogic()

            Case "move"

                string2 = PopObject()
                string1 = PopObject()

                On Error Resume Next

                ' Without overwrite, an existing target makes the move fail silently.
                My.Computer.FileSystem.MoveFile(string1, string2)

                On Error GoTo DoErr

            Case "movedir"

                string2 = PopObject()
                string1 = PopObject()

                On Error Resume Next

                My.Computer.FileSystem.MoveDirectory(string1, string2)

                On Error GoTo DoErr

            Case "photon"

                'sets the photon form, or pushes the current one

                long1 = PopLong()
                If long1 > 0 Then MepDist.Photonic = long1 : MepDist.PhotonF = FormOf(long1) Else PushObject(MepDist.Photonic)

            Case "pipe"

                PipeMethod = PopObject()

            Case "rename"

                string2 = PopObject()
                string1 = PopObject()

                On Error Resume Next

                ' The second argument must be a bare name, not a path, or the rename fails
                ' silently.
                My.Computer.FileSystem.RenameFile(string1, string2)

                On Error GoTo DoErr

            Case "resume"

                long1 = PopLong()

                Resuming(PopObject(), long1)

            Case "runext"

                PushObject(MsAccessExt())

            Case "sendkeys"

                logic1 = PopLogic()
                string1 = PopObject()

                On Error Resume Next

                ' logic1 is the wait flag: true waits until the keys are processed.
                My.Computer.Keyboard.SendKeys(string1, logic1)

                On Error GoTo DoErr

            Case "stop"

                Erring(-991, "/Stop/", "Debug Stop")

            Case "strhex"

                string4 = PopObject()
                string5 = ""

                ' Two hex digits become one character, and the loop steps by 2 through the manual
                ' increment plus Next. For example, "4142" gives "AB". With an odd length, the
                ' last step reads a single digit.
                For long1 = 1 To Len(string4)
                    string5 = string5 & Chr(HexTranslate(Mid(string4, long1, 2)))
                    long1 = long1 + 1
                Next long1

                PushObject(string5)

            Case "this"

                PushObject(MepDist.Mep)

            Case "unescape"

                PushObject(UrlDec(PopObject))

            Case "version"

                PushObject(CoreVersion)

            Case "viewer"

                viewerArg = PopObject()

                If Len(viewerArg) > 0 Then

                    CurrentViewer = NumOf(viewerArg)

                    If CurrentViewer > 0 Then

                    Else

                        CurrentViewer = MepDist.MepForm

                    End If

                    PushStr(CurrentViewer)

                Else

                    On Error GoTo 0

                    ' Reading with an empty argument returns the viewer once, then clears it to 0.
                    viewerArg = Me(CurrentViewer)

                    On Error Resume Next

                    PushObject(viewerArg)
                    CurrentViewer = 0

                End If

            Case "viewing"

                ' Pops run in reverse of the script's push order, so the button is pushed first
                ' and the location last.
                ViewerLoc = PopObject()
                LastLoc.MouY = PopLong()
                LastLoc.MouX = PopLong()
                LastLoc.MouTag = PopObject()
                LastLoc.MouShift = PopLong()
                LastLoc.MouSel = PopInt()
                LastLoc.MouOwner = PopObject()
                LastLoc.MouBut = PopLong()

            Case "wide"

                string3 = PopObject()
                string1 = PopObject()

                workint = 0
                long2 = FreeFile()

                FileOpen(long2, string3, OpenMode.Binary)

                ' FilePut of an Integer writes 4 little-endian bytes per character, so "AB"
                ' becomes 41 00 00 00 42 00 00 00. Binary mode does not truncate, so bytes past
                ' the written part of an existing file remain.
                For long1 = 1 To Len(string1)

                    workint = Asc(Mid(string1, long1, 1))
                    FilePut(long2, CInt(workint))

                Next long1

                FileClose(long2)

            Case "with"

                MepDist.Mep = PopObject()

            Case Else

                ' With a pipe set, an unknown verb is redirected to PipeMethod.verb from position
                ' 0 and counts as handled. Without one, DoBase returns False.
                If Len(verbroot) > 0 Then

                    If Len(PipeMethod) > 0 Then

                        PushCurrent()

                        Verb = PipeMethod & "." & verbroot
                        Position = 0

                    Else

                        DoBase = False

                    End If

                Else

                    DoBase = False

                End If

        End Select

        On Error GoTo 0

        Exit Function

DoErr:

        ' If Erring returns False, the function ends with DoBase still True, since it was set
        ' before the Select.
        If Erring(Err.Number, Err.Source & "/Base Support/" & verbroot, Err.Description) Then

            Resume Next

        End If

    End Function

    Private Sub SubSeen(ByVal subf As Long)

        Shower(subf, PopLogic())

    End Sub

    Private Sub SubDim(ByVal subf As Long)

        ' Pops are in reverse, so the script pushes left, top, width, height.
        long4 = PopLong()
        long3 = PopLong()
        long2 = PopLong()
        long1 = PopLong()

        FormOf(subf).SetBounds(long1, long2, long3, long4)

    End Sub

    Public Sub Aux(ByVal auxtmr As Integer, ByVal Acting As String, ByVal interv As Integer, ByVal syncer As Boolean)

        Select Case auxtmr

            Case 1

                ' The timer is stopped before its handler and interval change, so no tick runs
                ' with a half-set state. A false syncer only stops the timer and leaves the
                ' handler registration as it was. Numbers outside 1 to 5 do nothing.
                tmrAux1.Enabled = False

                If syncer Then MepEvSet("Aux1|^Tick|" & Acting)

                ' Timer.Interval rejects values below 1 even while the timer is stopped.
                tmrAux1.Interval = interv
                tmrAux1.Enabled = syncer

            Case 2

                tmrAux2.Enabled = False

                If syncer Then MepEvSet("Aux2|^Tick|" & Acting)

                tmrAux2.Interval = interv
                tmrAux2.Enabled = syncer

            Case 3

                tmrAux3.Enabled = False

                If syncer Then MepEvSet("Aux3|^Tick|" & Acting)

                tmrAux3.Interval = interv
                tmrAux3.Enabled = syncer

            Case 4

                tmrAux4.Enabled = False

                If syncer Then MepEvSet("Aux4|^Tick|" & Acting)

                tmrAux4.Interval = interv
                tmrAux4.Enabled = syncer

            Case 5

                tmrAux5.Enabled = False

                If syncer Then MepEvSet("Aux5|^Tick|" & Acting)

                tmrAux5.Interval = interv
                tmrAux5.Enabled = syncer

        End Select

    End Sub

    Private Sub CorePumper()

        Dim corestr As String = ""

        Dim evArgs As String
        Dim causer As String
        ' Each queued event is three entries: formId, causer and evArgs, popped in that order with
        ' the whole stack rolled before each pop. The Count > 0 test assumes entries are always
        ' stored as full triplets.
        Dim famer As Long
        Dim formId As Integer

        ' While a script is interpreting or frozen, no queued event is taken, so Run is never
        ' re-entered from this pump.
        If (Interpreting Or ActingValve) Then

            If Monitored Then corestr = corestr & "Busy" & vbCrLf

        Else

            If Monitored Then

                tmrcount = tmrcount + 1
                corestr = corestr & "Core: " & tmrcount & vbCrLf

            End If

            If MepDist.MepStack.Count > 0 Then

                ' The lock covers only the stack edits and is released before Run, so a
                ' long-running handler never holds it.
                MepDist.Lockd.VaClaimer()

                MepDist.MepStack.Roll(-1, MepDist.MepStack.Count)
                formId = MepDist.MepStack.Pop()

                MepDist.MepStack.Roll(-1, MepDist.MepStack.Count)
                causer = MepDist.MepStack.Pop()

                MepDist.MepStack.Roll(-1, MepDist.MepStack.Count)
                evArgs = MepDist.MepStack.Pop()

                MepDist.Lockd.VaUnclaimer()

                famer = GetMep(causer)

                If famer > 0 Then

                    TickCtr += 1

                    If Run(formId & " !App.EvMep " & evArgs & MepActs(famer)) Then

                    Else

                        DispError()

                    End If

                Else

                    If Monitored Then txtDoing.Text = "NoMep:" & causer

                End If

            End If

        End If

        If Monitored Then txtCore.Text = corestr

    End Sub

    Public Sub DispError()

        lblRunning.Visible = False
        lblError.Visible = True

        Me.Show()
        ' The form is moved to the screen origin at a fixed 900 by 850 so the error label is
        ' visible.
        Me.SetBounds(0, 0, 900, 850)

    End Sub

    Public Function SetRkey(keyer As String, keydat As String) As Integer

        ' These keys live under HKEY_LOCAL_MACHINE. An error opening or creating them is not
        ' caught here, so only a SetValue failure comes back as the return code (0 on success).
        Dim robotKey As RegistryKey = Registry.LocalMachine.CreateSubKey("SOFTWARE\Robot")
        Dim sectionKey As RegistryKey = robotKey.CreateSubKey("Working")

        On Error Resume Next
        sectionKey.SetValue(keyer, keydat)
        SetRkey = Err.Number
        On Error GoTo 0
        sectionKey.Close()
        robotKey.Close()

    End Function

    Public Function SetNkey(keysect As String, keyer As String, keydat As String) As Integer

        Dim robotKey As RegistryKey = Registry.LocalMachine.CreateSubKey("SOFTWARE\Robot")
        Dim sectionKey As RegistryKey = robotKey.CreateSubKey(keysect)
        On Error Resume Next
        sectionKey.SetValue(keyer, keydat)
        SetNkey = Err.Number
        On Error GoTo 0
        sectionKey.Close()
        robotKey.Close()

    End Function

    Public Function GetRkey(keyer As String) As String

        GetRkey = ""

        ' CreateSubKey also creates the key when only reading. A missing value yields Nothing
        ' rather than "".
        Dim robotKey As RegistryKey = Registry.LocalMachine.CreateSubKey("SOFTWARE\Robot")
        Dim sectionKey As RegistryKey = robotKey.CreateSubKey("Working")

        On Error Resume Next
        GetRkey = sectionKey.GetValue(keyer)
        On Error GoTo 0
        sectionKey.Close()
        robotKey.Close()

    End Function

    Public Function GetNkey(keysect As String, keyer As String) As String

        GetNkey = ""

        Dim robotKey As RegistryKey = Registry.LocalMachine.CreateSubKey("SOFTWARE\Robot")
        Dim sectionKey As RegistryKey = robotKey.CreateSubKey(keysect)
        On Error Resume Next
        GetNkey = sectionKey.GetValue(keyer)
        On Error GoTo 0
        sectionKey.Close()
        robotKey.Close()

    End Function

    Private Sub MepEnds()

        Dim famer As Long

        famer = NumOf(MepDist.MepFamily)

        ' Only a positive family number is closed.
        If famer > 0 Then MepClose(famer)

    End Sub

End Class
