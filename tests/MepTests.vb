Option Strict Off
Imports System.Reflection

''' <summary>
''' The Mep event system: a form opened by a script, its Hub reached through Family.verb, its user
''' events run by the pump, aux timers and stored actions.
''' </summary>
Public Class MepTests

    ''' <summary>Opens a shown StdPres window of family Pres; its Hub answers X.verb.</summary>
    Friend Const OpenPres As String = "-1 Mep.!Mep 'Pres' with 'StdPres' Mep.Start true Mep.Seen "

    Friend Shared Function PresForm() As Robot.StdPres
        Return OnUi(Function() CType(Program.Fire.MepFormed("Pres"), Robot.StdPres))
    End Function

    ''' <summary>The mouse on the line of top-level item n of the window's tree (down and up, or a double click).</summary>
    Friend Shared Sub Mouse(ByVal frm As Robot.StdPres, ByVal n As Integer, ParamArray ByVal handlers As String())
        OnUi(Sub()
                 Dim ctl As Control = frm.trNodes
                 Dim e As New MouseEventArgs(MouseButtons.Left, 1, 60, n * (ctl.Font.Height + 2) + 3, 0)
                 For Each name As String In handlers
                     ctl.GetType().GetMethod(name, BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(ctl, {e})
                 Next
             End Sub)
    End Sub

    Friend Shared Sub Click(ByVal frm As Robot.StdPres, ByVal n As Integer)
        Mouse(frm, n, "OnMouseDown", "OnMouseUp")
    End Sub

    ''' <summary>Waits until the pump has run every queued event.</summary>
    Friend Shared Function Pumped(ByVal name As String, ByVal value As String) As Boolean
        Return WaitFor(Function() Robot.MepDist.MepStack.Count = 0 AndAlso Not Robot.ErrorManager.Interpreting AndAlso Program.Fire.GetValue(name) = value)
    End Function

    ''' <summary>Waits until the pump has run every queued event, so that a later test meets none of them.</summary>
    Friend Shared Function Drained() As Boolean
        Return WaitFor(Function() Robot.MepDist.MepStack.Count = 0)
    End Function

    <Fact>
    Public Sub ScriptOpensPresUsesItsHubAndThePumpRunsItsEventsInOrder()
        Assert.Equal({"0", "1", "two", "uno", "2"}, Results(OpenPres &
            "'one' -1 X.Add X._New 'two' -1 X.Add X._New 'uno' 0 X.!Text 1 X._Text 0 X._Text X._Listed " &
            "0 !seq 'Pres|^NodeClick|_App.EvMep !Who X._Current !At +seq !Click' Mep.Decode " &
            "'Pres|^NodeDclick|+seq !Dclick' Mep.Decode 'Pres|^DblClick|+seq !Dbl' Mep.Decode"))
        Dim frm As Robot.StdPres = PresForm()
        Assert.True(OnUi(Function() frm.Visible))
        Assert.Equal("Pres", OnUi(Function() Program.Fire.[NameOf](frm.MepId)))
        Mouse(frm, 1, "OnMouseDown", "OnMouseUp", "OnMouseDoubleClick")
        Assert.True(Pumped("seq", "3"))
        Assert.Equal({CStr(frm.MepId), "1", "1", "2", "3"}, Results("_Who _At _Click _Dclick _Dbl"))
        ' A "^" verb through the family runs the action stored for it.
        Assert.Equal({"3"}, Results("'Pres|^Hello|_seq !Hello' Mep.Decode X.^Hello _Hello"))
        Results("'Pres' Mep.End '' with")
        Assert.True(frm.IsDisposed)
        Assert.False(Robot.MepDist.MepFrms.Contains("Frm" & frm.MepId))
        Assert.True(OnUi(Function() Program.Fire.GetMep("Pres|^NodeClick") < 1))
    End Sub

    <Fact>
    Public Sub AuxTimerRunsItsActionOncePerEnable()
        Results("0 !ticks '+ticks !t' 20 true 1 aux")
        Assert.True(Pumped("ticks", "1"))
        Threading.Thread.Sleep(300)
        Assert.Equal({"1"}, Results("_ticks '+ticks !t' 20 true 1 aux"))
        Assert.True(Pumped("ticks", "2"))
        Results("'' 20 false 1 aux")
        Threading.Thread.Sleep(300)
        Assert.Equal({"2"}, Results("_ticks"))
    End Sub

    <Fact>
    Public Sub StoredActionsRunWithTheirContentFirstAndClearOnlyTheirFamily()
        Assert.Equal({"1", "2", "3", "4"}, Results(
            "'Keep|^Go|!Kept' Mep.Decode 'Job|^Go|!Out' Mep.Decode " &
            "'Job|^Go|1' Mep.Perform _Out 'Job|^Go|2' Mep.Action _Out 'Job|^Go|3' App.Event _Out " &
            "'Job' Mep./ 'Keep|^Go|4' Mep.Perform _Kept"))
        Assert.True(OnUi(Function() Program.Fire.GetMep("Job|^Go") < 1))
        Results("'Keep' Mep./")
    End Sub

    <Fact>
    Public Sub AFamilyWhoseNameBeginsAnotherKeepsItsOwnForm()
        Results("-1 Mep.!Mep 'Side2' with 'StdPres' Mep.Start -1 Mep.!Mep 'Side' with 'StdPres' Mep.Start")
        Dim other As Form = OnUi(Function() Program.Fire.MepFormed("Side2"))
        Dim side As Form = OnUi(Function() Program.Fire.MepFormed("Side"))
        Assert.NotSame(other, side)
        Results("'Side2' Mep.End '' with")
        Assert.True(other.IsDisposed)
        Assert.False(side.IsDisposed)
        Results("'Side' Mep.End")
    End Sub

    <Fact>
    Public Sub VerbsOfAFamilyWithoutAFormAreErrors()
        Assert.False(Runs("'Nohub|_Listed' Mep.Action"))
        Assert.Equal("-995", Robot.ErrorManager.GlobalReporter)
        Assert.Contains("No Mep Hub", Robot.ErrorManager.GlobalTexter)
        Assert.False(Runs("'Nohub' with X._Listed"))
        Assert.Equal("-11", Robot.ErrorManager.GlobalReporter)
        Results("'' with")
    End Sub

End Class
