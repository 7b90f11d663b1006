Option Compare Text
Option Strict Off
Option Explicit On
Partial Public Class StdVis
	Inherits System.Windows.Forms.Form
	Public Function ActVu(ByVal verbsuf As String) As Boolean
		
		'set the view's own state for the Vu verbs
		
		ActVu = True
		vuresult = 0
		Err.Clear()
		' With VuFaulting set no handler is installed here, so an error goes to the caller's
		' handler instead of into VuError.
		If Not VuFaulting Then On Error GoTo Oops
		
		Select Case verbsuf
			' Takes focus when VuFocus is set; when it is cleared, a view holding the focus hands
			' it back to the main window.
			Case "Focus"
				If VuFocus Then
					Activate()
				ElseIf ContainsFocus Then 
					Fire.Activate()
				End If
				
			' The event masks pick which events VirRaiseEvent reports: VU's and the lists' (and the
			' form's own) through Mask, VUALT's and VLSTALT's through AltMask. The caller pushes
			' the mask, then the data word.
			Case "Mask"
				IdataVu = PopInt
				ImaskVu = PopInt
			Case "AltMask"
				IdataAlt = PopInt
				ImaskAlt = PopInt
				
			' Replaces the key queue ("dddkeys|dddkeys|...", see TwainSendKeys) and starts playing
			' it.
			Case "Keys"
				TwainTimer.Enabled = False
				KeysDist = CheckNull(PopObject())
				TriggerTwain()
				
			' Scanned pages are saved as TwainRoot & TwainNext & ".bmp".
			Case "TwainRoot"
				TwainRoot = CheckNull(PopObject())
			Case "TwainNext"
				TwainNext = PopInt
				
			Case Else
				ActVu = False
				
		End Select
		
		LastVu = CShort(vuresult)
		On Error GoTo 0
		Exit Function
Oops: 
		
		' The text stays in VuError until read by "Error".
		VuError = Format(Err.Number) & ", " & Err.Description & " <" & Err.Source & "> ..."
		vuresult = Err.Number
		Resume Next
	End Function
End Class
