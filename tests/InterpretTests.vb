Option Strict Off

''' <summary>
''' The script language, case by case, with the worked examples of Fire.Interpret.vb's comments.
''' </summary>
Public Class InterpretTests

    <Fact>
    Public Sub ValuesAreAssignedAndRead()
        ' "'v' 'y' !" stores v under the name taken from the stack, and "'y' _" reads it back.
        ' "/name" pushes the word itself.
        Assert.Equal({"5", "v", "name"}, Results("5 !x _x 'v' 'y' ! 'y' _ /name"))
    End Sub

    <Fact>
    Public Sub PlusAndMinusForms()
        ' +n raises n to 5 and pushes it. A bare + or - adds or takes one from the top value, so 5
        ' gives 6 and 4 gives 3. "-3" is a literal.
        Assert.Equal({"5", "5", "6", "-3", "3"}, Results("'4' !n +n _n 5 + -3 4 -"))
        Results("'4' !n +:n")
        ' Values outlast a run. The form +:n in the run above left n at 5, and -n lowers it to 4
        ' and pushes that.
        Assert.Equal({"5", "4"}, Results("_n -n"))
        Assert.Equal({"+5".Substring(1)}, Results("+5"))
    End Sub

    <Fact>
    Public Sub CommaLiteralsAndNumbers()
        ' A leading comma starts comma-separated literals that keep their spaces, so ",," gives
        ' two empty texts.
        Assert.Equal({"abc", "x y"}, Results(",abc,x y"))
        Assert.Equal({"", ""}, Results(",,"))
        Assert.Equal({"31", "31", "1.5"}, Results("0x1F &H1F 1.5"))
    End Sub

    <Fact>
    Public Sub SemicolonAssignsOrRevertsAndEqualsCountsDown()
        ' With false, ;v does not assign. It leaves 'b' and pushes v's current value a. With true,
        ' it stores the top value, as the next two lines show.
        Assert.Equal({"b", "a", "a"}, Results("'a' !v 'b' false ;v _v"))
        Assert.Equal({"b"}, Results("'a' !v 'b' true ;v _v"))
        Assert.Equal({"c"}, Results("'c' true 'v' ; _v"))
        ' From 1, the first =c gives False and the second gives True, leaving c at -1.
        Assert.Equal({"False", "True", "-1"}, Results("'1' !c =c =c _c"))
    End Sub

    <Fact>
    Public Sub BlocksAreCallsThatRunOrTurnToText()
        Assert.Equal({"ab"}, Results("{ab} *"))
        ' The block runs where )( stands, so its 'y' lands above 'x'.
        Assert.Equal({"x", "y"}, Results("{'y'} 'x' 1 )("))
        Assert.Equal({"'q'"}, Results(")'q'( *"))
        Assert.Equal({"in", "out"}, Results("{ 'in' } 1 )( 'out'"))
    End Sub

    <Fact>
    Public Sub LookBlocksPickTheAlternativeThatMatches()
        Assert.Equal({"2", "True"}, Results("'yes' < |no 1 |yes 2 >"))
        Assert.Equal({"False"}, Results("'maybe' < |no 1 |yes 2 >"))
        ' ~ lets the run fall through into the next alternative, so both 2 and 3 are pushed.
        Assert.Equal({"2", "3", "True"}, Results("'no' < |yes 1 |no 2 ~ |other 3 >"))
        ' With ^, the alternatives' names are pushed followed by their count.
        Assert.Equal({"a", "b", "c", "3"}, Results("'' ^ < |a |b |c >"))
        Assert.Equal({"in", "True", "out", "True"}, Results("'a' < |a 'b' [ |b 'in' ] 'out' >"))
        Assert.Equal({"a""", "in", "True", "out", "True"}, Results("'a""' < | true | 'b' [ |b 'in' ] 'out' >"))
    End Sub

    <Fact>
    Public Sub QuestionMarkLeavesTheRunningText()
        ' ? with true leaves only the block it is in, so 'b' is skipped and 'c' after the call
        ' still runs.
        Assert.Equal({"a", "c"}, Results("{'a' true ? 'b'} 1 )( 'c'"))
        Assert.Equal({"a", "b"}, Results("'a' false ? 'b' % 'not run'"))
    End Sub

    <Fact>
    Public Sub IncludedFilesRun()
        Dim dir As String = Folder()
        IO.File.WriteAllText(dir & "inc.txt", "'from' !Inc" & vbCrLf & "_Inc")
        Assert.Equal({"from", "after"}, Results("@" & dir & "inc.txt@ 'after'"))
        ' A missing include is passed over without failing the script.
        Assert.Equal({"after"}, Results("@" & dir & "missing.txt@ 'after'"))
        ' Saved in the ANSI code page: curly quotes and an en dash.
        IO.File.WriteAllText(dir & "curly.txt", ChrW(&H2018) & "from" & ChrW(&H2019) & " " & ChrW(&H2013) & "3", Text.Encoding.GetEncoding(1252))
        ' The included file's curly quotes work as string quotes, and the en dash works as a minus
        ' sign.
        Assert.Equal({"from", "-3"}, Results("@" & dir & "curly.txt@"))
    End Sub

    <Fact>
    Public Sub UnknownWordShowsTheErrorViewAndTheNextRunStartsClean()
        Dim f As Robot.Fire = Program.Fire
        ' The unknown word stops the run inside the block, so 'y' and 'z' never run.
        Assert.False(Runs("{ 'x' nosuchword 'y' } 1 )( 'z'"))
        Assert.Equal("-11", OnUi(Function() f.txtErrNumX.Text))
        Assert.Equal("Could not interpret", OnUi(Function() f.txtErrDescX.Text))
        Assert.True(OnUi(Function() f.lblError.Visible))
        Assert.Equal(1, OnUi(Function() f.listSeekX.Items.Count))
        Assert.Equal({"next"}, Results("'next'"))
        ' The failed run leaves nothing behind, so the next run succeeds and RecordCountC is back
        ' at 0.
        Assert.Equal(0, Robot.BasisB.RecordCountC)
    End Sub

    <Fact>
    Public Sub PipeTakesUnknownWords()
        Assert.Equal({"False"}, Results("-1 Mep.!Mep 'Web' with 'StdWeb' Mep.Start 'Get' pipe VisibleF '' pipe 'Web' Mep.End"))
    End Sub

End Class
