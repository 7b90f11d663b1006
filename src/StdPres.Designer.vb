<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class StdPres
  Inherits System.Windows.Forms.Form

  'Form overrides dispose to clean up the component list.
  <System.Diagnostics.DebuggerNonUserCode()> _
  Protected Overrides Sub Dispose(ByVal disposing As Boolean)
    Try
      If disposing AndAlso components IsNot Nothing Then
        components.Dispose()
      End If
    Finally
      MyBase.Dispose(disposing)
    End Try
  End Sub

  'Required by the Windows Form Designer
  Private components As System.ComponentModel.IContainer

  'NOTE: The following procedure is required by the Windows Form Designer
  'It can be modified using the Windows Form Designer.  
  'Do not modify it using the code editor.
  <System.Diagnostics.DebuggerStepThrough()> _
  Private Sub InitializeComponent()
    Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(StdPres))
    Me.trNodes = New AxTListProLibCtl.AxTList
    CType(Me.trNodes, System.ComponentModel.ISupportInitialize).BeginInit()
    Me.SuspendLayout()
    '
    'trNodes
    '
    Me.trNodes.Location = New System.Drawing.Point(1, 4)
    Me.trNodes.Name = "trNodes"
    Me.trNodes.OcxState = CType(resources.GetObject("trNodes.OcxState"), System.Windows.Forms.AxHost.State)
    Me.trNodes.Size = New System.Drawing.Size(200, 200)
    Me.trNodes.TabIndex = 0
    '
    'StdPres
    '
    Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
    Me.ClientSize = New System.Drawing.Size(202, 206)
    Me.ControlBox = False
    Me.Controls.Add(Me.trNodes)
    Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
    Me.MaximizeBox = False
    Me.MinimizeBox = False
    Me.Name = "StdPres"
    Me.ShowIcon = False
    Me.ShowInTaskbar = False
    Me.Text = "StdPres"
    CType(Me.trNodes, System.ComponentModel.ISupportInitialize).EndInit()
    Me.ResumeLayout(False)

  End Sub
  Friend WithEvents trNodes As AxTListProLibCtl.AxTList
End Class
