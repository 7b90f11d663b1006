' The part that the stand-ins of ActiveX controls here (stubs/TListPro.vb, MaqZip.vb, Lead.vb)
' share: the forms' designer code sets OcxState from the form's .resx and brackets the set-up with
' BeginInit and EndInit, which have nothing to do here.
Public Class AxStandIn
    Inherits System.Windows.Forms.Control
    Implements System.ComponentModel.ISupportInitialize

    ''' <summary>Saved design-time state; kept as given.</summary>
    Public Property OcxState As System.Windows.Forms.AxHost.State

    Public Sub BeginInit() Implements System.ComponentModel.ISupportInitialize.BeginInit
    End Sub

    Public Sub EndInit() Implements System.ComponentModel.ISupportInitialize.EndInit
    End Sub

End Class
