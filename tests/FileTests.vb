Option Strict Off

''' <summary>
''' The file and registry verbs: the File. family, SupProc's file verbs, DoBase's file verbs and
''' the keys of App. and Reg., on files under a folder of each test's own.
''' </summary>
Public Class FileTests

    ''' <summary>
    ''' Each instance gets a new empty folder from Folder(), so no test meets another's files. The
    ''' path ends in the separator, so names are appended to it directly.
    ''' </summary>
    Private ReadOnly Dir As String = Folder()

    ''' <summary>
    ''' The path of name in the test's folder, quoted for a script, with the "\" the verbs split on.
    ''' </summary>
    Private Function Q(ByVal name As String) As String
        ' The trailing space lets several Q results and verbs be joined into one script. For
        ' example, Dir "/tmp/robot-x/" and "a.txt" give "'\tmp\robot-x\a.txt' ".
        Return "'" & (Dir & name).Replace("/", "\") & "' "
    End Function

    <Fact>
    Public Sub ListAndDirOpenGiveTheFilesInOrder()
        ' The files are written in the order b, a, c, so the sorted results below cannot come from
        ' the order of creation.
        For Each n As String In {"b.txt", "a.txt", "c.txt"}
            IO.File.WriteAllText(Dir & n, n)
        Next
        Dim a As String = Dir & "a.txt", b As String = Dir & "b.txt", c As String = Dir & "c.txt"
        ' Three results are pushed. With option '' each match is quoted and ends in CRLF in
        ' ascending order. 'Reverse' gives the descending order. A pattern with no match gives an
        ' empty text.
        Assert.Equal({"""" & a & """" & vbCrLf & """" & b & """" & vbCrLf & """" & c & """" & vbCrLf,
                      """" & c & """" & vbCrLf & """" & b & """" & vbCrLf & """" & a & """" & vbCrLf, ""},
                     Results(Q("*.txt") & "'' File.List " & Q("*.txt") & "'Reverse' File.List " & Q("*.zzz") & "'' File.List"))
        ' DirOpen leaves the first match under its handle, so once !h takes the handle, a stays
        ' first on the stack. The three DirNext calls then give b, c and an empty text at the end.
        Assert.Equal({a, b, c, ""}, Results(Q("*.txt") & "File.DirOpen !h _h File.DirNext _h File.DirNext _h File.DirNext _h File.DirClose"))
        ' With no match, DirOpen leaves only 0.
        Assert.Equal({"0"}, Results(Q("*.zzz") & "File.DirOpen"))
        ' A pattern in the root looks in the root, not in the current folder.
        Assert.Equal({"0", ""}, Results("'" & Robot.Deploy.ApplicPath & "' System.Chdir '\Robot.exe' File.DirOpen '\Robot.exe' '' File.List"))
        ' After DirClose the handle no longer answers DirNext, so the script fails.
        Assert.False(Runs(Q("*.txt") & "File.DirOpen !h !first _h File.DirClose _h File.DirNext"))
        ' The families with no verbs of their own end on the "could not interpret" error.
        For Each unknown As String In {"Data.x", "Win.x", "File.x"}
            ' Runs is used instead of Results because Results would assert success. The loop
            ' checks both the failure and the text it leaves in GlobalTexter.
            Assert.False(Runs(unknown))
            Assert.Equal("Not Interpret", Robot.ErrorManager.GlobalTexter)
        Next
    End Sub

    <Fact>
    Public Sub EntireAndReadWriteAppendWithMissingFilesGivingEmpty()
        ' "!" writes the whole file and "_" reads it back with the "é" intact. A file that does
        ' not exist reads as an empty text rather than failing.
        Assert.Equal({"héllo", ""}, Results("'héllo' " & Q("e.txt") & "File.!Entire " & Q("e.txt") & "File._Entire " & Q("none.txt") & "File._Entire"))
        ' "àbc" written, then "def" appended, reads back as "àbcdef". A missing file again reads
        ' as empty.
        Assert.Equal({"àbcdef", ""}, Results("'àbc' " & Q("e.txt") & "write 'def' " & Q("e.txt") & "append " & Q("e.txt") & "read " & Q("none.txt") & "read"))
    End Sub

    <Fact>
    Public Sub FileOutputWritesWhatFileInputMeasures()
        ' FileWrite with count 1 writes the text quoted and followed by a comma.
        Assert.Equal({"""hello"","}, Results(Q("o.txt") & "File.FileOutput !c 'hello' 1 _c File.FileWrite _c File.FileClose " & Q("o.txt") & "read"))
        ' `"hello",` is exactly eight characters, so FileLength gives 8. The channel is not at its
        ' end right after opening, and after FileClose its length reads -1.
        Assert.Equal({"8", "False", "-1"}, Results(Q("o.txt") & "File.FileInput !c _c File.FileLength _c File.FileAtEnd _c File.FileClose _c File.FileLength"))
        IO.File.WriteAllText(Dir & "e.txt", "")
        Assert.Equal({"True"}, Results(Q("e.txt") & "File.FileInput !c _c File.FileAtEnd _c File.FileClose"))
        ' Unlike read and Entire, opening a missing file for input fails the script.
        Assert.False(Runs(Q("none.txt") & "File.FileInput"))
    End Sub

    <Fact>
    Public Sub FlexCallAndFilerLookUnderHere()
        Dim f As Robot.Fire = Program.Fire
        ' The shared program's "here" value is saved so the Finally can put it back for later
        ' tests.
        Dim was As String = OnUi(Function() f.GetValue("here"))
        IO.File.WriteAllText(Dir & "s1.txt", "'ran' 7")
        IO.File.WriteAllText(Dir & "s2.txt", "!b !a _b _a")
        ' "!here" stores the quoted test folder as the place flex, call and filer look for
        ' scripts.
        Dim here As String = Q("") & "!here "
        Try
            Assert.Equal({"ran", "7", "True", "after"}, Results(here & "'s1' 0 flex 'after'"))
            ' s2.txt stores y in b and x in a, then pushes b and a, so the arguments come back
            ' swapped. A name given with its extension works too.
            Assert.Equal({"y", "x", "True"}, Results(here & "'x' 'y' 's2.txt' 2 flex"))
            ' For a missing script flex still takes the name and both arguments, leaving only 0
            ' and False.
            Assert.Equal({"0", "False"}, Results(here & "0 1 2 'nosuch' 2 flex"))
            Assert.Equal({"ran", "7", "after"}, Results(here & "'s1' call 'after'"))
            ' call1 and call2 take one and two arguments beside the name, and call takes none.
            ' With missing scripts only 0 and w remain, and no failure flag is pushed.
            Assert.Equal({"0", "w"}, Results(here & "0 'x' 'nosuch' call1 'y' 'z' 'nosuch' call2 'w' 'nosuch' call"))
            Dim s1 As String = (Dir & "s1").Replace("/", "\")
            ' filer gives the full path with the extension and True for an existing script, but
            ' only False for a missing one. ofhere adds no extension.
            Assert.Equal({s1 & ".txt", "True", "False", s1}, Results(here & "'s1' 'txt' filer 'nosuch' 'txt' filer 's1' ofhere"))
        Finally
            OnUi(Sub() f.SetValue("here", was))
        End Try
    End Sub

    <Fact>
    Public Sub DoBaseFileVerbsCopyMoveRenameAndDelete()
        IO.File.WriteAllText(Dir & "a.txt", "a")
        ' Trace: the copy exists (True); after the rename c exists and b does not (True, False);
        ' after the move d exists and c does not (True, False); after del d is gone (False).
        ' Deleting a missing file does not stop the script, so 'after' is reached. The bare new
        ' name in rename stays in b's folder.
        Assert.Equal({"True", "True", "False", "True", "False", "False", "after"},
                     Results(Q("a.txt") & Q("b.txt") & "copyfile " & Q("b.txt") & "exists " &
                             Q("b.txt") & "'c.txt' rename " & Q("c.txt") & "exists " & Q("b.txt") & "exists " &
                             Q("c.txt") & Q("d.txt") & "move " & Q("d.txt") & "exists " & Q("c.txt") & "exists " &
                             Q("d.txt") & "del " & Q("d.txt") & "exists " & Q("none.txt") & "del 'after'"))
        ' The folder sub is made before a.txt is copied into it, so copydir and movedir are shown
        ' to carry its contents.
        Assert.Equal({"True", "True", "False", "True", "False"},
                     Results(Q("sub") & "mkdir " & Q("sub") & "direxists " & Q("a.txt") & Q("sub\a.txt") & "copyfile " &
                             Q("sub") & Q("cp") & "copydir " & Q("cp\a.txt") & "exists " &
                             Q("cp") & Q("mv") & "movedir " & Q("cp") & "direxists " & Q("mv\a.txt") & "exists " &
                             Q("mv") & "deldir " & Q("mv") & "direxists"))
        ' Unlike del, copying from a missing source fails the script.
        Assert.False(Runs(Q("none.txt") & Q("n.txt") & "copyfile"))
        Results("'AB' " & Q("w.bin") & "wide")
        ' Each character is written as four bytes, with the character code first and three zero
        ' bytes after it.
        Assert.Equal(New Byte() {65, 0, 0, 0, 66, 0, 0, 0}, IO.File.ReadAllBytes(Dir & "w.bin"))
    End Sub

    <Fact>
    Public Sub RegGetReadsWhatSetKeyWrote()
        Try
            ' SetKey leaves 0. Reg.Get finds the value under LocalMachine
            ' SOFTWARE\Robot\RobotTests, and a name that was never set reads as empty.
            Assert.Equal({"0", "v1", "", "v1"},
                         Results("'v1' 'RobotTests' 'n1' App.SetKey 'SOFTWARE\Robot' 'RobotTests' 'n1' Reg.Get " &
                                 "'SOFTWARE\Robot' 'RobotTests' 'n2' Reg.Get 'n1' 'RobotTests' App.GetKey"))
        Finally
            ' This runs even when an assert fails. False stops DeleteSubKeyTree from throwing when
            ' the key is absent.
            Microsoft.Win32.Registry.LocalMachine.DeleteSubKeyTree("SOFTWARE\Robot\RobotTests", False)
        End Try
    End Sub

End Class
