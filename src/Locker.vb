Option Strict Off
Option Explicit On
''' <summary>
''' The guard of the Mep event queue (MepDist.Lockd): EvInto writes under VbClaimer, CorePumper
''' reads under VaClaimer. A claimer waits, letting messages through, while the other one holds it.
''' </summary>
Public Class Locker

    Private Owner As Byte
    Private Const Writer As Byte = 1
    Private Const Reader As Byte = 2

    Public Sub VbClaimer()
        Claim(Writer)
    End Sub

    Public Sub VbUnclaimer()
        Unclaim(Writer)
    End Sub

    Public Sub VaClaimer()
        Claim(Reader)
    End Sub

    Public Sub VaUnclaimer()
        Unclaim(Reader)
    End Sub

    Private Sub Claim(ByVal claimer As Byte)
        Do Until Owner = 0 Or Owner = claimer
            System.Windows.Forms.Application.DoEvents()
        Loop
        Owner = claimer
    End Sub

    Private Sub Unclaim(ByVal claimer As Byte)
        If Owner = claimer Then Owner = 0
    End Sub

End Class
