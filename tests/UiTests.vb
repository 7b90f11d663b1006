Option Strict Off

''' <summary>
''' The Fire window's buttons and debug views.
''' </summary>
Public Class UiTests

    <Fact>
    Public Sub DoRunsTheEventBoxAndAFailureShowsTheErrorState()
        Dim f As Robot.Fire = Program.Fire
        OnUi(Sub()
                 ' The event box holds a script that pushes 'done' and stores it in DoneBy, so
                 ' GetValue reads the value the click produced.
                 f.txtEvent.Text = "'done' !DoneBy"
                 f.cmdDo.PerformClick()
             End Sub)
        Assert.Equal("done", OnUi(Function() f.GetValue("DoneBy")))
        OnUi(Sub()
                 ' The error label is hidden first so that the later check can only pass if this
                 ' click showed it.
                 f.lblError.Visible = False
                 f.txtEvent.Text = "missingword"
                 f.cmdDo.PerformClick()
             End Sub)
        ' An unknown word must leave the error label showing and the running label hidden once the
        ' click returns.
        Assert.True(OnUi(Function() f.lblError.Visible And Not f.lblRunning.Visible))
        Assert.Equal(New Drawing.Rectangle(0, 0, 900, 850), OnUi(Function() f.Bounds))
    End Sub

    <Fact>
    Public Sub DebugViewsPlaceTheCaret()
        Dim f As Robot.Fire = Program.Fire
        Results("'evX' 0 event")
        ' The script fails inside the block called by )(, so the debug views have a call list and
        ' a stopping position to show.
        Assert.False(Runs("'a' !x { nosuch } 1 )( 'after'"))
        OnUi(Sub()
                 f.cmdWhereX.PerformClick()
                 f.listSeekX.Items(0).Focused = True
                 ' OnClick is protected, so reflection raises the list's click as a mouse click
                 ' would, with item 0 focused as the selected call.
                 f.listSeekX.GetType().GetMethod("OnClick", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(f.listSeekX, {EventArgs.Empty})
                 f.cmdDoing.PerformClick()
             End Sub)
        Assert.Equal(OnUi(Function() CInt(f.txtPosX.Text)), OnUi(Function() f.txtVerbX.SelectionStart))
        Assert.Equal("'a' !x { nosuch } 1 )( 'after'", OnUi(Function() f.txtCallX.Text))
        ' The call view's caret lands at the position recorded for the second call object.
        Assert.Equal(Robot.BasisB.ObjectsC(1).Position, OnUi(Function() f.txtCallX.SelectionStart))
        Assert.Equal("0 evX" & vbNewLine, OnUi(Function() f.txtDoing.Text))
    End Sub

    <Fact>
    Public Sub ExitClosesTheWindowAndLetsTheEngineGo()
        Dim f As Robot.Fire = Program.Fire
        OnUi(Sub() f.cmdExit.PerformClick())
        Assert.True(WaitFor(Function() f.IsDisposed))
        ' Exit must clear the engine's stack, yet scripts still run afterwards.
        Assert.Null(Robot.BasisB.Stackr)
        Assert.Equal({"again"}, Results("'again'"))
    End Sub

End Class
