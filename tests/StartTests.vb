Option Strict Off
Imports System.Reflection

''' <summary>
''' The start modes, on copies of the program started as its users start it.
''' </summary>
Public Class StartTests

    <Fact>
    Public Sub FireLoadsTheEngineAndRunsTheStartLine()
        Dim f As Robot.Fire = Program.Fire
        Assert.True(OnUi(Function() f.Visible))
        Assert.Equal(Robot.Deploy.ApplicPath & "Bin\", Robot.Deploy.ActBin)
        Assert.Equal(Robot.Deploy.ApplicPath, OnUi(Function() f.GetValue("Imager")))
        ' This is polled rather than read once, because the start proceeds through the program's
        ' timers.
        Assert.True(WaitFor(Function() f.Timer3.Enabled))
        ' The test host's own arguments make this the dropped-items start: itemdrop.txt ran.
        Assert.Equal("True", OnUi(Function() f.GetValue("Dropped")))
    End Sub

    <Fact>
    Public Sub AStartLineDueWhileAScriptRunsWaitsForIt()
        Dim f As Robot.Fire = Program.Fire
        OnUi(Sub()
                 ' With Interpreting held True during the tick, the start line is due while a
                 ' script runs. Restarted turning into "later" afterwards shows the line was kept
                 ' and run once Interpreting was cleared.
                 GetType(Robot.Fire).GetField("Restarter", BindingFlags.Instance Or BindingFlags.NonPublic).SetValue(f, "'later' !Restarted")
                 Robot.ErrorManager.Interpreting = True
                 GetType(Robot.Fire).GetMethod("Timer2_Tick", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(f, {f.Timer2, EventArgs.Empty})
                 Robot.ErrorManager.Interpreting = False
             End Sub)
        Assert.True(WaitFor(Function() f.GetValue("Restarted") = "later"))
    End Sub

    <Fact>
    Public Sub ButtonsSaveTablesThatTheNextStartLoadsBeforeRobotTxtRuns()
        Dim f As Robot.Fire = Program.Fire
        OnUi(Sub() f.cmdVals.PerformClick())
        OnUi(Sub() f.cmdMeth.PerformClick())
        ' The first node of each saved table holds the value named here and the method whose
        ' action stores 'Hello' in Greeting.
        Assert.Equal("here", OnUi(Function() f.valPool.Node(1).Values.Item("_Name").Value))
        Assert.Equal("'Hello' !Greeting", OnUi(Function() f.methPool.Node(1).Values.Item("_Action").Value))
        ' The saved tables are copied into the copy's Bin under the names a start loads. The
        ' replaced robot.txt calls hello and writes Greeting. "Hello" in the output therefore
        ' shows the tables were loaded before robot.txt ran.
        Dim copy As String = Started("", "robot.txt", "hello _Greeting '{out}' write System.Exit",
                                     Sub(bin)
                                         IO.File.Copy(Robot.Deploy.ActBin & "_methB.tlt", bin & "_meth.tlt")
                                         IO.File.Copy(Robot.Deploy.ActBin & "_valsB.tlt", bin & "_vals.tlt")
                                     End Sub)
        Assert.Equal("Hello", copy)
    End Sub

    <Fact>
    Public Sub StarArgumentRunsCmdlinerWithTheRestOfTheLine()
        ' With the copy's own cmdliner.txt, the rest of the line runs as script and writes hi.
        ' With cmdliner.txt replaced, cmds leaves "*go" under what !Rest stores.
        Assert.Equal("hi", Started("'*go' ""'hi'"" ""'{out}'"" write System.Exit", Nothing, Nothing, Nothing))
        Assert.Equal("*go", Started("*go", "cmdliner.txt", "cmds !Rest '{out}' write System.Exit", Nothing))
    End Sub

    <Fact>
    Public Sub PathArgumentsRunItemdropWithTheirList()
        Dim dropped As String = Started("a.txt ""b c.txt""", "itemdrop.txt", "drops !Dropped !Drops _Drops '{out}' write System.Exit", Nothing)
        ' The paths come back in reverse order, each in curly quotes followed by a space. "b
        ' c.txt" stays one path because it was quoted on the command line.
        Assert.Equal(ChrW(&H2018) & "b c.txt" & ChrW(&H2019) & " " & ChrW(&H2018) & "a.txt" & ChrW(&H2019) & " ", dropped)
    End Sub

    ''' <summary>
    ''' Starts a copy of the program with the arguments (its own folder as the working folder), one
    ''' script replaced and Bin prepared, and gives the text its script wrote to {out}.
    ''' </summary>
    Private Function Started(ByVal args As String, ByVal script As String, ByVal text As String, ByVal prepare As Action(Of String)) As String
        Dim dir As String = Folder()
        Dim out As String = dir & "out.txt"
        For Each made As String In IO.Directory.GetFiles(IO.Path.GetDirectoryName(GetType(Robot.Fire).Assembly.Location))
            ' The program's assemblies, configuration and scripts are copied so the copy starts
            ' from its own folder.
            If ".dll .exe .config .txt".Contains(IO.Path.GetExtension(made)) Then IO.File.Copy(made, dir & IO.Path.GetFileName(made))
        Next
        IO.Directory.CreateDirectory(dir & "Bin")
        ' Bin exists before prepare runs, so prepare can copy files into it.
        If prepare IsNot Nothing Then prepare(dir & "Bin" & IO.Path.DirectorySeparatorChar)
        ' {out} is replaced in both the script and the arguments, so whichever one writes targets
        ' this copy's out.txt.
        If script IsNot Nothing Then IO.File.WriteAllText(dir & script, text.Replace("{out}", out))
        Dim start As New ProcessStartInfo("mono", "Robot.exe " & args.Replace("{out}", out)) With {.WorkingDirectory = dir, .UseShellExecute = False}
        start.EnvironmentVariables("MONO_IOMAP") = "all"
        Using run As Process = Process.Start(start)
            ' A copy that never reaches System.Exit fails here after a minute.
            Assert.True(run.WaitForExit(60000), "the program did not end")
        End Using
        ' The output is read in code page 1252, the same page the copy's curly quotes are checked
        ' against.
        Return IO.File.ReadAllText(out, System.Text.Encoding.GetEncoding(1252))
    End Function

End Class
