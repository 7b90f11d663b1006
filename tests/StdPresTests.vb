Option Strict Off

''' <summary>
''' The StdPres Hub rules scripts rest on, on a window opened by Mep.Start (family Pres, reached as
''' X.verb) and closed again by Mep.End.
''' </summary>
Public Class StdPresTests

    ''' <summary>
    ''' Ending the family closes the window, and "'' with" clears the family that X. verbs reach.
    ''' </summary>
    Private Const ClosePres As String = " 'Pres' Mep.End '' with"

    ''' <summary>Closes the window once the pump has run the events it raised.</summary>
    Private Shared Sub CloseAfterItsEvents()
        ' Drained is asserted, so a close that waited out its time fails the test instead of
        ' leaving queued events behind.
        Assert.True(MepTests.Drained())
        Results(ClosePres)
    End Sub

    <Fact>
    Public Sub FindValuesMembersAndRemoveShiftTheIndexes()
        ' a is 0, b (under a) is 1, and c is 2. Finding b from index 2 gives -1. Removing a also
        ' removes b, leaving one node, c, at index 0, where FindValue now finds red.
        Assert.Equal({"2", "1", "-1", "red", "2", "2", "1", "0", "1", "c", "0"}, Results(MepTests.OpenPres &
            "'a' -1 X.Add 'b' 0 X.Add 'c' -1 X.Add 'c' 0 -1 0 X.Find 'b' 0 -1 1 X.Find 'b' 2 -1 0 X.Find " &
            "'red' 'Color' 2 X.!ValueOf 'Color' 2 X._ValueOf 2 X._Values 'red' 0 -1 'Color' 0 X.FindValue " &
            "'b' 0 X.Member 'c' 0 X.Member 0 X.Remove X._Listed 0 X._Text 'red' 0 -1 'Color' 0 X.FindValue" & ClosePres))
    End Sub

    <Fact>
    Public Sub MatchBuildsTheMatchGroupAndCaptureTree()
        ' Node 0 gets nine nodes below it. Their texts give start and length: "<  0 4>" is the
        ' match "ab12", "(  2 2)" is its group "12", and "<  4 5>" is the second match "cd345".
        Assert.Equal({"9", "2", "<  0 4>", "{  0 4}", "(  0 4)", "(  2 2)", "12", "<  4 5>", "cd345", "([a-z]+)(\d+)"}, Results(MepTests.OpenPres &
            "'in' -1 X.Add 'ab12cd345' 0 '([a-z]+)(\d+)' X.Match 0 X._Below 1 X._Text 2 X._Text 3 X._Text 7 X._Text " &
            "'Value' 8 X._ValueOf 9 X._Text 'Value' 9 X._ValueOf 'Pattern' 0 X._ValueOf" & ClosePres))
    End Sub

    <Fact>
    Public Sub SaveThenLoadGivesTheTreeBack()
        Dim file As String = Folder() & "tree.tlt"
        ' After the load, the tree is as saved: three nodes, with b under a and its value "x y".
        ' Loading a missing file leaves the tree unchanged at 3.
        Assert.Equal({"3", "0", "1", "1", "b", "x y", "3"}, Results(MepTests.OpenPres &
            "'a' -1 X.Add 'b' 0 X.Add 'c' -1 X.Add 'x y' 'Note' 1 X.!ValueOf '" & file & "' X.Save X.Clear '" & file & "' X.Load " &
            "X._Listed 1 X._Above 0 X._Below 1 X._Text 'Note' 1 X._ValueOf '" & file & ".none' X.Load X._Listed" & ClosePres))
    End Sub

    <Fact>
    Public Sub CollapseSetsCurrentADropRecordsItsTargetAndLevelPopsItsIndex()
        Results(MepTests.OpenPres & "'a' -1 X.Add 'b' 0 X.Add 'c' -1 X.Add true 0 X.!Expanded 1 X.!DragMode")
        Dim frm As Robot.StdPres = MepTests.PresForm()
        MepTests.Click(frm, 2)
        ' A press on the box of a, which is open, closes it.
        OnUi(Sub() frm.trNodes.GetType().GetMethod("OnMouseDown", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(frm.trNodes, {New MouseEventArgs(MouseButtons.Left, 1, 5, 3, 0)}))
        Assert.Equal({"0"}, Results("X._Current"))
        ' a dragged onto c, the second line now.
        MepTests.Mouse(frm, 0, "OnMouseDown")
        MepTests.Mouse(frm, 1, "OnMouseMove", "OnMouseUp")
        Assert.Equal("2", Results("X._Drags")(1))
        ' Level leaves nothing on the stack. Instead it sets the form's Lever to level definition
        ' 2.
        Assert.Empty(Results("2 X.Level"))
        Assert.Same(OnUi(Function() frm.trNodes.LevelDefs.Item(2)), frm.Lever)
        CloseAfterItsEvents()
    End Sub

    <Fact>
    Public Sub ARenameThatOnlyChangesCaseIsAnEdit()
        Results(MepTests.OpenPres & "'a' -1 X.Add")
        Dim frm As Robot.StdPres = MepTests.PresForm()
        MepTests.Click(frm, 0)
        OnUi(Sub()
                 Dim list As Control = frm.trNodes
                 ' F2 opens the edit box, and Enter in it ends the edit. Changing only the case,
                 ' from a to A, still records an edit.
                 list.GetType().GetMethod("OnKeyDown", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(list, {New KeyEventArgs(Keys.F2)})
                 Dim box As TextBox = list.Controls.OfType(Of TextBox)().First()
                 box.Text = "A"
                 box.GetType().GetMethod("OnKeyPress", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(box, {New KeyPressEventArgs(ChrW(13))})
             End Sub)
        Assert.Equal({"A", "A"}, Results("X._Edits"))
        CloseAfterItsEvents()
    End Sub

    <Fact>
    Public Sub OffAndOnNestAndAClickWhileOffReachesNoHandler()
        Results(MepTests.OpenPres & "0 !clicks 'a' -1 X.Add 'Pres|^NodeClick|+clicks !z' Mep.Decode")
        Dim frm As Robot.StdPres = MepTests.PresForm()
        Dim bypass As Func(Of String, Boolean) = Function(script)
                                                     Results(script)
                                                     Return OnUi(Function() frm.EvBypass)
                                                 End Function
        ' Offs nest. Two Offs and one On leave the form bypassed, and an On is not saved up ahead
        ' of the Offs that follow it.
        Assert.True(bypass("X.Off X.Off X.On"))
        Assert.False(bypass("X.On"))
        Assert.True(bypass("X.On X.Off X.Off"))
        MepTests.Click(frm, 0)
        ' The click made while bypassed reached no handler. Reset clears the bypass, so only the
        ' second click counts, and clicks becomes 1.
        Assert.False(bypass("X.Reset"))
        MepTests.Click(frm, 0)
        Assert.True(MepTests.Pumped("clicks", "1"))
        Assert.False(bypass("X.Off X.On"))
        CloseAfterItsEvents()
    End Sub

End Class
