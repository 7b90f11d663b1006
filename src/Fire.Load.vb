' Runs this form's file verbs, script loading, visibility hub, startup and shutdown. SupFilex pops
' its arguments from the shared object stack and pushes results back, keeping open directory
' listings in FileTock under handles counted up from SockCounter. Fire_Load must run first: it
' reads the working folders from the registry, builds the stacks, FileTock and both pools, picks
' the startup script from the command line and starts Timer2. Exiting releases the same stacks,
' pools and collections, then closes the form.
Option Compare Text
Option Strict Off
Option Explicit On

Imports Microsoft.Win32
Imports System.IO
Imports Robot.File
Imports Robot.BasisB
Imports Robot.Data
Imports Robot.ErrorManager
Imports Robot.MepDist
Imports Robot.Deploy

Partial Public Class Fire
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Returns True for verbs handled here, otherwise whatever File.SupFile returns. Arguments come
    ''' off the stack in reverse of push order. Errors outside the Resume Next blocks go to
    ''' GlobalError, which decides whether to continue after the failing line.
    ''' </summary>
    Private Function SupFilex(ByVal verbsuf As String) As Boolean
        Dim tmpFile As New Filing
        SupFilex = True
        On Error GoTo Errors
        Select Case verbsuf
            Case "List"
                ' The pattern is popped before the folder, so FileList gets them back in the order
                ' they were pushed.
                string2 = PopObject
                string1 = PopObject
                PushObject(FileList(string1, string2))
            Case "DirClose"
                ' An unknown handle raises an error here, which is passed to GlobalError.
                long3 = PopLong
                FileTock.Remove(Socker(long3))
            Case "DirNext"
                long1 = PopLong
                string1 = ""
                ' Ordinal is the 1-based position of the last name returned. With 3 matches and
                ' Ordinal 3, long2 becomes 4, which is greater than 3, so an empty string is
                ' pushed and Ordinal stays 3.
                long2 = FileSoct(long1).Ordinal + 1
                If long2 <= FileSoct(long1).Files.Length Then
                    string1 = FileSoct(long1).Files(long2 - 1)
                    FileTock(Socker(long1)).Ordinal = long2
                End If
                PushObject(string1)
            Case "DirOpen"
                string1 = PopObject
                ' The counter advances even when nothing matches, so a handle number is never
                ' given out twice.
                long3 = SockCounter + 1
                SockCounter = long3
                string2 = ""
                ' The folder is everything up to and including the last backslash. "C:\a\*.txt"
                ' gives "C:\a\" and the pattern "*.txt". A bare "*.txt" has no backslash and is
                ' searched in the current directory.
                long1 = string1.LastIndexOf("\")
                If long1 < 0 Then
                Else
                    string2 = Strings.Left(string1, long1 + 1)
                End If
                If Len(string2) = 0 Then
                    string2 = Directory.GetCurrentDirectory
                Else

                End If
                If My.Computer.FileSystem.DirectoryExists(string2) Then
                    string3 = My.Computer.FileSystem.GetName(string1)
                    If Len(string3) > 0 Then
                        ' Only the top level is searched. The matches are sorted with TxLinear so
                        ' DirOpen and DirNext return them in that order.
                        tmpColl = My.Computer.FileSystem.GetFiles(string2, FileIO.SearchOption.SearchTopLevelOnly, New String() {string3}).ToArray
                        If tmpColl.Length > 0 Then
                            TxSort = New TxLinear
                            Array.Sort(tmpColl, TxSort)
                            ' Ordinal starts at 1 because DirOpen pushes the first match itself,
                            ' so the first DirNext returns the second.
                            tmpFile.Ordinal = 1
                            tmpFile.Files = tmpColl
                            FileTock.Add(tmpFile, Socker(long3), Nothing)
                        End If
                    End If
                End If
                If tmpFile.Files Is Nothing Then long3 = 0 'nothing matched: only the handle 0 is pushed
                If long3 > 0 Then
                    PushObject(FileSoct(long3).Files(FileSoct(long3).Ordinal - 1))
                Else

                End If
                ' The handle is pushed last so it sits above the first name; the caller pops the
                ' handle, then the name.
                PushObject(long3)
            Case "_Entire"
                string4 = PopObject
                On Error Resume Next
                string5 = ""
                ' A failed read leaves string5 empty, so a missing file and an empty file push the
                ' same result.
                string5 = FileIO.FileSystem.ReadAllText(string4, Ansi())
                On Error GoTo Errors
                PushObject(string5)
            Case "!Entire"
                string4 = PopObject
                ' Pops the path, then the text. Append is False, so the file is overwritten. Write
                ' failures are ignored and nothing is pushed.
                string5 = PopObject
                On Error Resume Next
                FileIO.FileSystem.WriteAllText(string4, string5, False, Ansi())
                On Error GoTo Errors

            Case "FileAppend"
                string4 = PopObject
                ' FreeFile takes an unused channel number. Open errors are not suppressed; if
                ' GlobalError lets the code continue, the channel number is still pushed.
                long1 = FreeFile()
                FileOpen(long1, string4, OpenMode.Append, OpenAccess.ReadWrite)
                PushObject(long1)
            Case "FileAtEnd"
                long1 = PopLong
                On Error Resume Next
                logic1 = True
                ' If EOF fails, logic1 stays True, so a bad channel reads as finished and a read
                ' loop stops.
                logic1 = EOF(long1)
                On Error GoTo Errors
                PushLogical(logic1)
            Case "FileClose"
                long1 = PopLong
                On Error Resume Next
                FileClose(long1)
                On Error GoTo Errors
            Case "FileInput"
                string4 = PopObject
                long1 = FreeFile()
                FileOpen(long1, string4, OpenMode.Input, OpenAccess.Read)
                PushObject(long1)
            Case "FileLength"
                long1 = PopLong
                On Error Resume Next
                ' -1 is pushed when LOF fails, so callers can tell a failure from a zero-length
                ' file.
                long2 = -1
                long2 = LOF(long1)
                On Error GoTo Errors
                PushObject(long2)
            Case "FileOutput"
                string4 = PopObject
                long1 = FreeFile()
                FileOpen(long1, string4, OpenMode.Output, OpenAccess.Write)
                PushObject(long1)
            Case "FileRead"
                long2 = PopLong                                     'Channel number
                long1 = PopLong                                     'Seek, character
                string5 = ""
                On Error Resume Next
                ' If the read fails, an empty string is pushed.
                FileGet(long2, string5, long1)
                On Error GoTo Errors
                PushObject(string5)
            Case "FileSeek"
                long3 = PopLong                                     'Channel number
                long2 = PopLong                                     'Seek, character
                On Error Resume Next
                ' Seek errors are ignored and nothing is pushed.
                Seek(long3, long2)
                On Error GoTo Errors
            Case "FileTell"
                long1 = PopLong                                     'Channel number
                On Error Resume Next
                long2 = -1
                long2 = Loc(long1)
                On Error GoTo Errors
                PushObject(long2)

            Case "FileBrite"                                        'Channel number, seek, len, char, chars
                ' Pops the channel, the start position, then the text, and writes one byte per
                ' character from that position.
                long2 = PopLong
                long1 = PopLong
                string4 = PopObject
                On Error Resume Next
                Seek(long2, long1)
                For long3 = 1 To Len(string4)
                    long4 = AscW(Mid(string4, long3, 1))
                    ' IIf evaluates both branches. A character with any bit of 65280 set is
                    ' written as HIGH_PRIORITY_CLASS Or its low seven bits; any other character
                    ' keeps its low byte, so AscW 65 writes 65.
                    tmpByte = IIf(long4 And 65280, HIGH_PRIORITY_CLASS Or (long4 And 127), long4 And 255)       'could be 128 to 255, or -1 to -128
                    FilePut(long2, tmpByte)
                Next long3
                On Error GoTo Errors

            Case "FileWrite"
                long2 = PopLong                                     'Channel number
                long1 = PopLong                                     'Seek, character
                string4 = PopObject
                On Error Resume Next
                Seek(long2, long1)
                ' Write puts quotation marks around the string, unlike the raw bytes that
                ' FileBrite writes.
                Write(long2, string4)
                On Error GoTo Errors

            Case Else
                ' Verbs not handled here are passed on, and their result becomes this function's
                ' result.
                SupFilex = File.SupFile(verbsuf)
        End Select
        On Error GoTo 0
        Exit Function

Errors:
        If GlobalError(Err.Number, Err.Source & "/Filex Support/" & verbsuf, Err.Description) Then
            Resume Next
        End If
    End Function

    ''' <summary>
    ''' Clears the values, runs the named script wrapped in @ marks and saves the rebuilt pool as
    ''' _valsB.tlt in ActBin. Errors are suppressed, so DrawOn still runs after a failed step.
    ''' </summary>
    Private Sub ValuesIn(ByVal valsin As String)
        On Error Resume Next
        ClearVals()
        DrawOff()
        Run("@" & valsin & "@")
        valPool.SaveData(ActBin & "_valsB.tlt")
        DrawOn()
        On Error GoTo 0
    End Sub

    Private Sub cmdVals_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdVals.Click
        ' Reads the _values.txt script from the active folder.
        ValuesIn(ActBin & "_values.txt")
    End Sub

    ''' <summary>
    ''' Works the same way for methods, saving the pool as _methB.tlt.
    ''' </summary>
    Private Sub MethodsIn(ByVal methin As String)
        On Error Resume Next
        ClearMeth()
        DrawOff()
        Run("@" & methin & "@")
        methPool.SaveData(ActBin & "_methB.tlt")
        DrawOn()
        On Error GoTo 0
    End Sub

    Private Sub cmdMeth_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdMeth.Click
        MethodsIn(ActBin & "_methods.txt")
    End Sub

    ''' <summary>
    ''' Only VisibleF is handled, under Get and Set. Any other mode or verb returns False.
    ''' LocalValve is set back to False only when GlobalError declines to continue.
    ''' </summary>
    Public Function Hub(ByVal moder As String, ByVal verber As String, ByVal param As String) As Boolean
        LocalValve = True
        Hub = True
        On Error GoTo Errors
        Select Case moder
            Case "Get"
                Select Case verber
                    Case "VisibleF"
                        PushLogical(Me.Visible)
                    Case Else
                        Hub = False
                End Select
            Case "Set"
                Select Case verber
                    Case "VisibleF"
                        ' A True value shows the form and False hides it. Nothing is pushed back.
                        logic1 = PopLogic()
                        If logic1 Then
                            Me.Show()
                        Else
                            Me.Hide()
                        End If
                    Case Else
                        Hub = False
                End Select

            Case Else
                Select Case verber
                    Case Else
                        Hub = False
                End Select
        End Select
        On Error GoTo 0
        Exit Function


Errors:
        If GlobalError(Err.Number, Err.Source & "/StdWeb Hub/" & moder & "/" & verber, Err.Description) Then
            Resume Next
        End If
        LocalValve = False
    End Function


    ''' <summary>
    ''' Passes timer events straight on to MepEvents.
    ''' </summary>
    Private Sub TimerEvents(ByVal mepfrm As Long, ByVal evmepname As String, ByVal evmepverb As String)
        MepEvents(mepfrm, evmepname, evmepverb)
    End Sub

    ''' <summary>
    ''' Returns what GlobalError returns, and calls DispError when that is False.
    ''' </summary>
    Public Function Erring(ByVal errnumx As Integer, ByVal errtextx As String, ByVal errdescx As String) As Boolean
        Erring = GlobalError(errnumx, errtextx, errdescx)
        If Erring = True Then
        Else
            DispError()
        End If
    End Function

    ''' <summary>
    ''' The registry steps run under Resume Next. Each failure prepends a tag and the error number
    ''' to txtOut2, then clears Err so the next check sees only its own step's error.
    ''' </summary>
    Private Sub Fire_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        Dim preg As RegistryKey
        Dim sreg As RegistryKey
        Dim tmpcountr As Long
        Dim verbsuf As String
        MepStr = "Main"
        MepId = 0
        TickCtr = 0
        CoreVersion = "040101"
        Dim tmpres As Integer
        tmpres = 0
        WorkingBin = ""
        HasBin = False
        HasVer = False
        On Error Resume Next
        ApplicPath = My.Application.Info.DirectoryPath & "\"
        ' Only the location is moved to 0,0; the size is left as it is.
        Me.SetBounds(0, 0, 0, 0, BoundsSpecified.Location)
        If Err.Number = 0 Then
        Else
            tmpres = Err.Number
            txtOut2.Text = " Size " & Err.Number & txtOut2.Text
            Err.Clear()
        End If
        ' If opening or creating this key fails, preg stays Nothing. The lines that follow then
        ' fail too and are logged the same way.
        preg = Registry.LocalMachine.CreateSubKey("SOFTWARE\Robot")
        If Err.Number = 0 Then
        Else
            tmpres = Err.Number
            txtOut2.Text = " Setloc " & Err.Number & txtOut2.Text
            Err.Clear()
        End If
        sreg = preg.CreateSubKey("Working")
        If Err.Number = 0 Then
        Else
            tmpres = Err.Number
            txtOut2.Text = " Setwork " & Err.Number & txtOut2.Text
            Err.Clear()
        End If
        WorkingBin = CheckNull(sreg.GetValue("Bin"))
        WorkingSerial = ""
        WorkingSerial = CheckNull(sreg.GetValue("Serial"))

        ' A trailing backslash is added first, so "D:\work" becomes "D:\work\" and VerBin becomes
        ' "D:\work\040101\". HasVer is set only when that subfolder exists.
        If Len(WorkingBin) > 0 Then
            If Strings.Right(WorkingBin, 1) = "\" Then
            Else
                WorkingBin = WorkingBin & "\"
            End If
            If My.Computer.FileSystem.DirectoryExists(WorkingBin) Then
                HasBin = True
                VerBin = WorkingBin & CoreVersion & "\"
                If My.Computer.FileSystem.DirectoryExists(VerBin) Then
                    HasVer = True
                Else
                End If
            Else
                ' A blank or missing registry folder falls back to Bin under the application
                ' folder, and HasBin stays False.
                WorkingBin = ApplicPath & "Bin\"
            End If
        Else
            WorkingBin = ApplicPath & "Bin\"
        End If
        On Error GoTo 0
        Timer1.Enabled = False
        Timer2.Enabled = False
        Timer3.Enabled = False
        ActingPulse = 100
        TimeRebase()
        Monitored = False
        PipeMethod = ""
        Me.Show()
        CmdLine = Command()
        ' A command line that is not blank and does not start with "*" counts as dropped items and
        ' runs the itemdrop script. For any other line, the arguments are parsed.
        DroppedItems = IIf(Len(Trim(CmdLine)) = 0 Or Strings.Left(Trim(CmdLine), 1) = "*", False, True)
        If DroppedItems = True Then
            ApplicLine = "@>itemdrop.txt@"
        Else
            ApplicLine = CmdLine
            NumArgs = GetCommandLine(ApplicLine, 1, ArgArray)
            If NumArgs >= 1 Then
                ' Removes the first argument and the one character after it from CmdLine. The form
                ' is hidden and the cmdliner script runs. With no arguments, the robot script runs
                ' instead.
                CmdLine = Strings.Mid(CmdLine, Len(ArgArray(1)) + 2)
                ApplicLine = "@>cmdliner.txt@"
                Me.Hide()
            Else
                ApplicLine = "@>robot.txt@"
            End If
        End If
        CurrentDB = New DAO.DBEngine
        Data.EngineStarted = False
        Stackr = New Collection

        FileTock = New Collection

        MepDist.Lockd = New Locker
        ' DefaultOrd keeps the number of the default data stack so Exiting can find it in Stackr
        ' again.
        SockCounter = 1000
        DefaultOrd = SockCounter
        Stacking(SockCounter)

        MepStack = Stackt(-1)
        MepStkid = SockCounter
        MepFrms = New Collection
        MepEmpty()
        ' The version folder is used when it exists, otherwise the working folder.
        ActBin = IIf(HasVer, VerBin, WorkingBin)
        Repository = ApplicPath
        MepCounter = 501
        Monitored = False
        On Error Resume Next
        DrawOff()
        InsureMeth()

        ' Load errors are suppressed, so a missing file leaves the pool as InsureMeth or
        ' InsureVals prepared it.
        methPool.LoadData(ActBin & "_meth.tlt")
        InsureVals()
        valPool.LoadData(ActBin & "_vals.tlt")
        LastVal = valPool.ListCount - 1
        LastMeth = methPool.ListCount - 1
        ' Node 0 is skipped. Only nodes with a non-empty _Verb, or _Name for values, go into the
        ' lookup indexes.
        For tmpcountr = 1 To methPool.ListCount - 1
            verbsuf = CStr(methPool.Node(tmpcountr).Values("_Verb").Value)
            If Len(verbsuf) > 0 Then
                MethIdx.Add(verbsuf, tmpcountr)
            End If
        Next tmpcountr

        For tmpcountr = 1 To valPool.ListCount - 1
            verbsuf = CStr(valPool.Node(tmpcountr).Values("_Name").Value)
            If Len(verbsuf) > 0 Then
                ValsIdx.Add(verbsuf, tmpcountr)
            End If
        Next tmpcountr
        DrawOn()
        On Error GoTo 0
        Interpreting = False
        InterpretCycle = False
        InterpretError = False
        XitFlag = False
        LookTriggered = False
        LookCount = 0
        LookSkip = False
        LookAnchor = ""
        FiError = "*"
        LastFi = 0
        ErrorValve = ""
        NoOp()
        LastC = 0
        FirstC = 0
        RecordCountC = 0
        ' Index bounds 0 to 2048 give 2049 slots.
        ReDim ObjectsC(2048)
        ' Builds the restart command: the quoted application folder, then !Imager, then the chosen
        ' startup line.
        Restarter = """" & ApplicPath & """ !Imager " & ApplicLine
        Timer2.Interval = 100
        ' Timer2 at 100 ms is the only timer left running at the end of startup.
        Timer2.Enabled = True
    End Sub

    ''' <summary>
    ''' Turns off all eight timers on the form.
    ''' </summary>
    Private Sub NoTimers()
        Me.Timer1.Enabled = False
        Me.Timer2.Enabled = False
        Me.Timer3.Enabled = False
        Me.tmrAux1.Enabled = False
        Me.tmrAux2.Enabled = False
        Me.tmrAux3.Enabled = False
        Me.tmrAux4.Enabled = False
        Me.tmrAux5.Enabled = False
    End Sub

    ''' <summary>
    ''' Every step runs under Resume Next, so a failure does not stop later cleanup. The default
    ''' data stack is fetched from Stackr and finalised before its entry is removed. Close comes
    ''' last.
    ''' </summary>
    Private Sub Exiting()
        On Error Resume Next

        ClearCalls()
        ReDim ObjectsC(0)

        valPool.Clear()
        methPool.Clear()
        NoForms()
        mepPool.Clear()

        MepFrms = Nothing
        MepStack.Final()
        MepStack = Nothing
        Stackr.Remove(Stker(MepStkid))
        DataStack = Stackr.Item(Stker(DefaultOrd))
        DataStack.Final()
        DataStack = Nothing
        Stackr.Remove(Stker(DefaultOrd))
        Lockd = Nothing
        FileTock = Nothing
        Stackr = Nothing
        EngineStarted = False
        CurrentDB = Nothing

        On Error GoTo 0

        Me.Close()


    End Sub

    ''' <summary>
    ''' Hides the other forms through AllShow, then shows this one and marks it as monitored.
    ''' </summary>
    Private Sub ShowCore()
        AllShow(False)
        Me.Show()
        Monitored = True
    End Sub

End Class
