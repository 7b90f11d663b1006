Option Strict Off

Public Class StartTests

    <Fact>
    Public Sub FireLoadsTheEngineAndRunsTheStartLine()
        Dim f As Robot.Fire = Program.Fire
        Assert.True(OnUi(Function() f.Visible))
        Assert.Equal(Robot.Deploy.ApplicPath & "Bin\", Robot.Deploy.ActBin)
        Assert.Equal(Robot.Deploy.ApplicPath, OnUi(Function() f.GetValue("Imager")))
        Assert.True(WaitFor(Function() f.Timer3.Enabled))
    End Sub

End Class
