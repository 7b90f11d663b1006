' Handles events on the Fire form from the zip control and five auxiliary timers. Each zip entry's
' details become one text line passed to PushObject. Each timer tick is reported to TimerEvents
' under that timer's name.
Option Strict Off
Option Explicit On
Imports Microsoft.VisualBasic.Compatibility
Partial Class Fire
	Inherits System.Windows.Forms.Form

	Private Sub MaqZip1_ZipFileInformation(ByVal eventSender As System.Object, ByVal eventArgs As AxBWZipCompress303.__MaqZip_ZipFileInformationEvent) Handles MaqZip1.ZipFileInformation
		' The line is the quoted file name, two spaces, quoted "month/day/year
		' hour:minute:second", the quoted CRC, then the unquoted size. The parts are not
		' zero-padded, so minute 7 prints as 7.
		PushObject("""" & eventArgs.filename & """  """ & VB6.Format(eventArgs.zipMonth) & "/" & VB6.Format(eventArgs.zipDay) & "/" & VB6.Format(eventArgs.zipYear) & " " & VB6.Format(eventArgs.zipHour) & ":" & VB6.Format(eventArgs.zipMinute) & ":" & VB6.Format(eventArgs.zipSecond) & """ """ & VB6.Format(eventArgs.zipCRC32) & """ " & VB6.Format(eventArgs.zipUncompressedSize))
	End Sub
	
	Private Sub tmrAux1_Tick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles tmrAux1.Tick
		' Turning the timer off first makes each tick fire once; it must be re-enabled before it
		' can tick again.
		tmrAux1.Enabled = False
		TimerEvents(0, "Aux1", "Tick")
	End Sub
	
	Private Sub tmrAux2_Tick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles tmrAux2.Tick
		tmrAux2.Enabled = False
		TimerEvents(0, "Aux2", "Tick")
	End Sub
	
	Private Sub tmrAux3_Tick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles tmrAux3.Tick
		tmrAux3.Enabled = False
		TimerEvents(0, "Aux3", "Tick")
	End Sub

    Private Sub tmrAux4_Tick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles tmrAux4.Tick
        tmrAux4.Enabled = False
        TimerEvents(0, "Aux4", "Tick")
    End Sub

    Private Sub tmrAux5_Tick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles tmrAux5.Tick
        tmrAux5.Enabled = False
        TimerEvents(0, "Aux5", "Tick")
    End Sub

End Class
