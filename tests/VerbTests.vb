Option Strict Off

''' <summary>
''' The undotted verbs of SupProc and DoBase and the Stack., App. and System. families.
''' </summary>
Public Class VerbTests

    <Fact>
    Public Sub TextVerbsConvert()
        ' Worked through: 255 in base 16 is FF; a negative base parses, so 'FF' gives 255; 'AB'
        ' hexstr gives 4142, the hex codes of A and B, and strhex reverses it; escape turns the
        ' space into %20 and the & into %26; UrlDec reads + as a space and %21 as !; drive keeps
        ' only the C: of the path.
        Assert.Equal({"FF", "255", "4142", "AB", "a%20b%26c", "a b&c", "a b!", "a" & vbNullChar, "C:", "040101"},
                     Results("255 16 base 'FF' -16 base 'AB' hexstr '4142' strhex 'a b&c' escape 'a%20b%26c' unescape 'a+b%21' System.UrlDec 'a%' System.UrlDec 'C:\dir\a.txt' drive version"))
        ' G is not a hex digit, so parsing it in base 16 fails the run.
        Assert.False(Runs("'G' -16 base"))
    End Sub

    <Fact>
    Public Sub FieldsAndValuesWorkOnThePool()
        ' fields splits both strings on '|' and stores each value under the prefix plus its field
        ' name; a field with no matching value reads as empty.
        Assert.Equal({"1", ""}, Results("'1' 'a|b' 'p.' fields _p.a _p.b"))
        Assert.Equal({"1", "2", ""}, Results("'1|2' 'a|b|c' 'q.' fields _q.a _q.b _q.c"))
        Dim found As String() = Results("'vx' !w.one 'vy' !w.two 'w.' 1 0 'y' values")
        Assert.Equal({"vy", "1"}, found)
        Assert.Equal({"2"}, Results("'w.' 0 0 '' values"))
    End Sub

    <Fact>
    Public Sub StackFamilyWorksOnTheStackItSelects()
        ' Traced: the three pushes give a count of 3, saved in n; rolling the top three by -1
        ' makes the pops yield a, c, b; 1000 Stack.Set selects the starting stack, which by then
        ' holds the popped values, n and x, so the count is 5.
        Assert.Equal({"a", "c", "b", "3", "x", "5"},
                     Results("Stack.Start !sk 'a' Stack.Push 'b' Stack.Push 'c' Stack.Push Stack.Count !n 3 -1 Stack.Roll Stack.Pop Stack.Pop Stack.Pop _n 1000 Stack.Set 'x' Stack.Count"))
        ' Stack.@Index copies the item at depth 2, b, to the top and leaves the others in place.
        Assert.Equal({"a", "b", "c", "b"}, Results("'a' 'b' 'c' 2 Stack.@Index"))
        Assert.Equal({"a", "1"}, Results("'a' 'b' 'c' 1 Stack.Index Stack.Count"))
        ' Once the selected stack is ended, Stack.Count has no stack to read and the run fails.
        Assert.False(Runs("_sk Stack.Set Stack.End Stack.Count"))
        ' This selects the starting stack again so that later tests do not run on an ended one.
        Results("1000 Stack.Set")
    End Sub

    <Fact>
    Public Sub EventAndResumeAndStop()
        Assert.Equal({"0", "ev1", "False"}, Results("'ev1' 0 event 1 event 3 event 2 event"))
        ' resume runs the quoted text, which stores 5 in rv for the following read.
        Assert.Equal({"5"}, Results("'5 !rv' 1 resume _rv"))
        Assert.False(Runs("stop"))
        Assert.Equal("-991", Robot.ErrorManager.GlobalReporter)
    End Sub

    <Fact>
    Public Sub FreezeStopsTheRunAndTimer1ResumesTheRest()
        Dim f As Robot.Fire = Program.Fire
        ' The freeze halts the run before 'b' !fb, so fb stays empty and ActingValve stays set
        ' until the timer resumes the remaining text.
        Results("'' !fb 100 freeze 'b' !fb")
        Assert.True(Robot.Deploy.ActingValve)
        Assert.Equal("", OnUi(Function() f.GetValue("fb")))
        Assert.True(WaitFor(Function() f.GetValue("fb") = "b"))
        Assert.False(Robot.Deploy.ActingValve)
        ' A freeze that ends a called block goes on with the caller's text.
        Results("'' !fa {100 freeze} 1 )( 'a' !fa")
        Assert.True(WaitFor(Function() f.GetValue("fa") = "a"))
    End Sub

    <Fact>
    Public Sub AppAndSystemFamilies()
        Assert.Equal({Robot.Deploy.ActBin, "Robot", Robot.Deploy.ApplicPath, "a", "4", "0"},
                     Results("App.Bin System.Name System.Repository 'a' System.Objects System.Calls"))
        Dim dir As String = Folder()
        ' Curdir reports the folder without its trailing separator.
        Assert.Equal({dir.TrimEnd(IO.Path.DirectorySeparatorChar)}, Results("'" & dir & "' System.Chdir System.Curdir"))
        ' 64 and 32 are the Windows priority class values for Idle and Normal, which the process
        ' checks below confirm.
        Results("'" & Robot.Deploy.ApplicPath & "' System.Chdir 64 System.PriSelf")
        Assert.Equal(ProcessPriorityClass.Idle, Process.GetCurrentProcess().PriorityClass)
        Results("0 App._Sub 32 System.Priority")
        Assert.Equal(ProcessPriorityClass.Normal, Process.GetCurrentProcess().PriorityClass)
        ' The file exists right after the verb returns, so the verb waits for the command before
        ' returning 0.
        Assert.Equal({"0"}, Results("'touch " & dir & "sh.txt' 0 true 5000 System.Shell"))
        Assert.True(IO.File.Exists(dir & "sh.txt"))
        ' DimForm sets left, top, width and height, and App._Rect with 0 reads the same four back.
        Assert.Equal({"10", "20", "300", "200"}, Results("10 20 300 200 App.DimForm 0 App._Rect"))
    End Sub

    <Fact>
    Public Sub WindowVerbs()
        Dim f As Robot.Fire = Program.Fire
        ' false current hides the Fire window; true current shows it again, and true monitor then
        ' fills txtCore with a line starting "Core: ".
        Results("false current")
        Assert.False(OnUi(Function() f.Visible))
        Results("true current true monitor")
        Assert.True(WaitFor(Function() f.Visible And f.txtCore.Text.StartsWith("Core: ")))
        Assert.Equal({"1", "1", CStr(Screen.PrimaryScreen.Bounds.Width), CStr(Screen.PrimaryScreen.Bounds.Height)}, Results("false monitor dims"))
        ' viewing stores its arguments in LastLoc; the checks read x 10 and y 20 along with owner,
        ' tag and button 1, while 2 and 3 are not checked.
        Results("1 'own' 2 3 'tag' 10 20 'loc' viewing")
        Assert.Equal({"10", "20", "own", "tag", "1"}, {CStr(Robot.Deploy.LastLoc.MouX), CStr(Robot.Deploy.LastLoc.MouY), Robot.Deploy.LastLoc.MouOwner, Robot.Deploy.LastLoc.MouTag, CStr(Robot.Deploy.LastLoc.MouBut)})
    End Sub

End Class
