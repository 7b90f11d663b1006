Option Strict On
Option Explicit On

Namespace My

    ' The start: the program runs on Fire as its main form. Fire's default instance (My.Forms.Fire)
    ' is the one made here, so Fire.Erring in StdVis and MepF's My.Forms.Fire reach the running
    ' main form.
    Partial Friend Class MyApplication

        Public Sub New()
            MyBase.New(Global.Microsoft.VisualBasic.ApplicationServices.AuthenticationMode.Windows)
            Me.IsSingleInstance = False
            Me.EnableVisualStyles = True
            Me.ShutdownStyle = Global.Microsoft.VisualBasic.ApplicationServices.ShutdownMode.AfterMainFormCloses
        End Sub

        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = Global.Robot.Fire
        End Sub
    End Class

End Namespace
