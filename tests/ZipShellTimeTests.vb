Option Strict Off

''' <summary>
''' The Zip. verbs on the zip control (with its ZipFileInformation handler), the Shell. shortcut
''' verbs and the Time. verbs.
''' </summary>
Public Class ZipShellTimeTests

    <Fact>
    Public Sub ZipPacksAFolderListsItAndUnpacksItElsewhere()
        Dim dir As String = Folder()
        IO.Directory.CreateDirectory(dir & "in")
        IO.File.WriteAllText(dir & "in/a.txt", "123456789")
        IO.File.WriteAllText(dir & "in/b.txt", "abc")
        ' Fixed write times make the dates in the archive listing predictable.
        IO.File.SetLastWriteTime(dir & "in/a.txt", New Date(2024, 3, 5, 14, 7, 8))
        IO.File.SetLastWriteTime(dir & "in/b.txt", New Date(2023, 11, 20, 9, 30, 0))
        Dim zip As String = "'" & dir & "pack.zip' "
        ' Zip.Compress takes the source folder, the file mask, the archive path and two empty
        ' arguments, and a Result of 0 means success.
        Assert.Equal({"0"}, Results("'" & dir & "in' '*.txt' " & zip & "'' '' Zip.Compress Zip.Result"))

        Dim info As String() = Results(zip & "Zip.Info Zip.Contents")
        ' The order of the entries is not fixed, so the two file lines are sorted before
        ' comparing; the file count is 2, the total size is 9 + 3 = 12, and the last item is not
        ' checked.
        Array.Sort(info, 0, 2)
        ' Each entry is the quoted name, two spaces, a quoted date with unpadded fields, a quoted
        ' number and the size in bytes.
        Assert.Equal({"""a.txt""  ""3/5/2024 14:7:8"" ""3421780262"" 9", """b.txt""  ""11/20/2023 9:30:0"" ""891568578"" 3",
                      "2", "12", info(4)}, info)

        ' Decompress creates the out folder and restores both files with their contents.
        Assert.Equal({"0"}, Results(zip & "'' '" & dir & "out' '' Zip.Decompress Zip.Result"))
        Assert.Equal("123456789", IO.File.ReadAllText(dir & "out/a.txt"))
        Assert.Equal("abc", IO.File.ReadAllText(dir & "out/b.txt"))

        ' A failing verb leaves its error number for Result and its text for Error, read once.
        Dim failed As String() = Results("'" & dir & "none.zip' Zip.Info Zip.Result Zip.Error Zip.Error")
        Assert.Equal({"53", failed(1), "*"}, failed)
        Assert.StartsWith("53, ", failed(1))
        Assert.Contains(dir & "none.zip", failed(1))
    End Sub

    <Fact>
    Public Sub ShellWritesAShortcutWhoseTargetReadsBack()
        Dim dir As String = Folder()
        ' The shortcut is started with true Shell.Shortcut, given its target and saved, and
        ' Shell._Name reads back its path before the shortcut and shell are closed.
        Assert.Equal({dir & "go.lnk"}, Results("Shell.On '" & dir & "go.lnk' true Shell.Shortcut '" & dir & "target.txt' Shell.!Target " &
                                               "Shell.SaveShort Shell._Name false Shell.Shortcut Shell.Off"))
        ' The saved shortcut is read back through WScript.Shell, apart from the verbs under test.
        Assert.Equal(dir & "target.txt", CreateObject("WScript.Shell").CreateShortcut(dir & "go.lnk").TargetPath)
    End Sub

    <Fact>
    Public Sub TimeFormatsCountsSplitsAndStampsFiles()
        ' Worked through: 5 March 2024 is day 31 + 29 + 5 = 65 of a leap year, in quarter 1,
        ' weekday 3; adding one month to 31 January clamps to 29 February; 1 January to 1 March is
        ' 31 + 29 = 60 days; Datels gives year, month, day and weekday, Timels gives hour, minute
        ' and second, and 'nodate' gives three empty values.
        Assert.Equal({"2024-03-05 14:07:09 65 1 3", "2024-02-29", "60", "2024", "3", "5", "3", "14", "7", "9", "", "", ""},
                     Results("'2024-03-05 14:07:09' !t _t 'yyyy-mm-dd hh:mm:ss y q w' Time.Format " &
                             "'2024-01-31' 1 'm' Time.Add 'yyyy-mm-dd' Time.Format '2024-01-01' '2024-03-01' 'd' Time.Diff " &
                             "_t Time.Datels _t Time.Timels 'nodate' Time.Timels"))

        Dim file As String = Folder() & "f.txt"
        IO.File.WriteAllText(file, "x")
        ' Time.File takes two times and a path; the second time becomes the file's last write
        ' time.
        Results("'2020-01-02 03:04:06' '2021-05-06 07:08:10' '" & file & "' Time.File")
        Assert.Equal(New Date(2021, 5, 6, 7, 8, 10), IO.File.GetLastWriteTime(file))
    End Sub

End Class
