' Runs a form that takes text commands as a mode and a verb, with arguments and results passed
' through the Push and Pop calls rather than as parameters. Hub routes each command to form
' visibility, to SupVu for colour, focus and mouse queries, or to SupVudeo for sizing of the form
' and the VU control, and unknown verbs fall through to ActVu or ActVid. Events from the form, the
' keyboard and the VU and VUALT controls become text messages sent through MepDist.Performer,
' gated by bit masks. QueOwnerA and QueOwnerB form a two-part ownership lock, and a timer replays
' queued keystrokes. Option Compare Text makes every Select Case string match ignore case, so
' "vid" and "Vid" pick the same branch.
Option Compare Text
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Partial Public Class StdVis
	Inherits System.Windows.Forms.Form
	'Standard Visual Message Processor
	'supports Controls that can be shared in front and behind windows
	Public Function Hub(ByVal moder As String, ByVal verber As String, ByVal param As String) As Boolean
		' Starts True so that only the Case Else branches report an unknown verb; if Fire.Erring
		' declines to resume after an error, the function still returns whatever Hub held when the
		' error struck.
		Hub = True
		On Error GoTo Oops
		
		Select Case moder
			Case "Get"
				Select Case verber
					Case "VisibleF"
						PushLogical(Visible)
					Case Else
						Hub = False
				End Select
			Case "Set"
				Select Case verber
					Case "VisibleF"
						If PopLogic Then Show() Else Hide()
					Case Else
						Hub = False
				End Select
			' "Vid" and "Vu" pass the verb on as a suffix for the helper to match, and the
			' helper's Boolean becomes Hub's result.
			Case "Vid"
				Hub = SupVudeo(verber)
			Case "Vu"
				Hub = SupVu(verber)
			' Any mode other than Get, Set, Vid or Vu is taken as a parent command, where only
			' Hide and Show are understood.
			Case Else 'parent
				Select Case verber
					Case "Hide"
						Hide()
					Case "Show"
						Show()
					Case Else
						Hub = False
				End Select
		End Select
		
		On Error GoTo 0
		Exit Function
Oops: 
		If Fire.Erring(Err.Number, Err.Source & "/StdDrop Hub/" & moder & "/" & verber, Err.Description) Then Resume Next
	End Function
	Private Function SupVu(ByVal verbsuf As String) As Boolean
		
		SupVu = True
		On Error GoTo Oops
		
		' Cleared before every command, so a nonzero value afterwards can only come from this
		' call.
		vuresult = 0
		Select Case verbsuf
			Case "Begin" 'understands context if necessary
				Startup()
			Case "ColorRgb"
				' Splits one colour value into bytes and pushes the low byte first: 33023 (&H80FF)
				' pushes 255, then 128, then 0.
				lefter = PopInt
				PushStr(lefter And &HFF)
				PushStr(Fix(lefter \ 256) And &HFF)
				PushStr(Fix(lefter \ 65536) And &HFF)
				
			Case "End" 'might need to know leaving context
				
			Case "_Focus"
				PushLogical(VuFocus)
			Case "Focus"
				VuFocus = PopLogic
				PushStr(VuFocus)
				' The pushed focus state is left for ActVu("Focus") to consume, and "Swap" below
				' goes through the same path after flipping the flag.
				ActVu(verbsuf)
				
			Case "_FormHwnd"
				PushStr(Handle.ToInt32)
			Case "IdControl"
				VU.Tag = PopObject()
			Case "ControlId"
				PushObject(VU.Tag)
				
			' Reports the last mouse report that passed its event mask, in the fixed order X, Y,
			' owner, tag, button, shift, selector.
			Case "MouseDid"
				PushStr(LastLoc.MouX)
				PushStr(LastLoc.MouY)
				PushObject(LastLoc.MouOwner)
				PushObject(LastLoc.MouTag)
				PushStr(LastLoc.MouBut)
				PushStr(LastLoc.MouShift)
				PushStr(LastLoc.MouSel)
			Case "RgbColor"
				' The first value popped becomes RGB's blue argument and the third its red one, so
				' a caller supplies red, green and blue in the reverse of this pop order.
				lefter = PopInt
				topper = PopInt
				flagger = PopInt
				PushStr(RGB(flagger, topper, lefter))
			Case "Show"
				If PopLogic Then Show() Else Hide()
			Case "Swap" 'used during mouse exlusion sequences
				VuFocus = Not VuFocus
				PushStr(VuFocus)
				ActVu("Focus")
				
			Case Else
				SupVu = ActVu(verbsuf)
				
		End Select
		
		On Error GoTo 0
		Exit Function
Oops: 
		If Fire.Erring(Err.Number, Err.Source & "/Vu Support/" & verbsuf, Err.Description) Then Resume Next
	End Function
	''' <summary>
	''' Gets both halves of the lock for claimer 127 or neither: it takes what it can, and if it
	''' doesn't hold both it releases its part, lets pending messages run so another holder can
	''' finish, and tries again. The loop has no exit until both halves are free to 127.
	''' </summary>
	Private Sub VuClaimer()
		Do 
			ClaimVuA(127)
			ClaimVuB(127)
			If ClaimVuAB(127) Then Exit Do
			UnclaimVu(127)
			System.Windows.Forms.Application.DoEvents()
		Loop 
	End Sub
	Private Sub VuUnclaimer()
		UnclaimVu(127)
		System.Windows.Forms.Application.DoEvents()
	End Sub
	Private Function SupVudeo(ByVal verbsuf As String) As Boolean
		
		SupVudeo = True
		On Error GoTo Oops
		
		Select Case verbsuf
			Case "Backing"
				FormBacking(Me)
			Case "Control"
				' Pops height first and left last, so the caller supplies left, top, width and
				' height in the reverse of this pop order; DimForm reads the form's bounds the
				' same way.
				VU.Height = PopShort
				VU.Width = PopShort
				VU.Top = PopShort
				VU.Left = PopShort
			Case "DimForm"
				Height = PopLong
				Width = PopLong
				Top = PopLong
				Left = PopLong
			Case "Name"
				PushObject(Name)
			Case "Show"
				' Acts on the VU control only, while "Visible" below acts on the form.
				VU.Visible = CBool(PopObject)
			Case "Visible"
				Visible = PopLogic
			Case Else
				SupVudeo = ActVid(verbsuf)
		End Select
		
		On Error GoTo 0
		Exit Function
Oops: 
		If Fire.Erring(Err.Number, Err.Source & "/Vudeo Support/" & verbsuf, Err.Description) Then Resume Next
	End Function
	Private Sub StdLook_KeyPress(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyPressEventArgs) Handles Me.KeyPress
		Dim KeyAscii As Short = Asc(eventArgs.KeyChar)
		MepDist.Performer(MepId, MepStr & "|^Key", CStr(KeyAscii) & " ")
		eventArgs.KeyChar = Chr(KeyAscii)
		If KeyAscii = 0 Then eventArgs.Handled = True
	End Sub
	Private Sub Requesting(ByVal tagr As String, ByVal ownera As String, ByVal rqstr As String)
		MepDist.Performer(MepId, tagr & "|^" & ownera, rqstr & " ")
	End Sub
	Public Sub ClaimVuA(ByVal claimer As Byte)
		' A is taken only when both halves are free, or when this claimer already holds B, so
		' nobody can hold A while another claimer holds B.
		If QueOwnerA = 0 And QueOwnerB = 0 Then
			QueOwnerA = claimer
		ElseIf QueOwnerA = 0 And QueOwnerB = claimer Then 
			QueOwnerA = claimer
		End If
	End Sub
	Public Sub ClaimVuB(ByVal claimer As Byte)
		If QueOwnerA = 0 And QueOwnerB = 0 Then
			QueOwnerB = claimer
		ElseIf QueOwnerB = 0 And QueOwnerA = claimer Then 
			QueOwnerB = claimer
		End If
	End Sub
	Public Function ClaimVuAB(ByVal claimer As Byte) As Boolean
		' True only when this claimer holds both halves; because 0 means unowned, a claimer of 0
		' would get True whenever the lock is free, so claimers must be nonzero.
		ClaimVuAB = ((QueOwnerA = claimer) And (QueOwnerB = claimer))
	End Function
	Public Sub UnclaimVu(ByVal claimer As Byte)
		' Releases only the halves this claimer holds, leaving any half owned by another claimer
		' as it is.
		If QueOwnerA = claimer Then QueOwnerA = 0
		If QueOwnerB = claimer Then QueOwnerB = 0
	End Sub
	''' <summary>
	''' Same rule as ClaimVuB, and ClaimVvD below matches ClaimVuA; ClaimVv calls them in B-then-A
	''' order.
	''' </summary>
	Private Sub ClaimVvC(ByVal claimer As Byte)
		If QueOwnerB = 0 And QueOwnerA = 0 Then
			QueOwnerB = claimer
		ElseIf QueOwnerB = 0 And QueOwnerA = claimer Then 
			QueOwnerB = claimer
		End If
	End Sub
	Private Sub ClaimVvD(ByVal claimer As Byte)
		If QueOwnerB = 0 And QueOwnerA = 0 Then
			QueOwnerA = claimer
		ElseIf QueOwnerA = 0 And QueOwnerB = claimer Then 
			QueOwnerA = claimer
		End If
	End Sub
	''' <summary>
	''' Same both-or-nothing claim, but taking B before A. claimer is narrowed to a Byte, so it
	''' must be 0 to 255, and 0 is the value meaning unowned.
	''' </summary>
	Private Function ClaimVv(ByVal claimer As Integer) As Boolean
		ClaimVvC(claimer)
		ClaimVvD(claimer)
		ClaimVv = ClaimVvCD(claimer)
	End Function
	Private Function ClaimVvCD(ByVal claimer As Byte) As Boolean
		ClaimVvCD = ((QueOwnerB = claimer) And (QueOwnerA = claimer))
	End Function
	Private Sub UnclaimVv(ByVal claimer As Byte)
		If QueOwnerA = claimer Then QueOwnerA = 0
		If QueOwnerB = claimer Then QueOwnerB = 0
	End Sub
	Public Function ActVid(ByVal verbsuf As String) As Boolean
		
		'do the actual Vu command
		
		ActVid = True
		vuresult = 0
		Err.Clear()
		' When VuFaulting is True no handler is set up here, so an error reaches the caller's
		' handler (such as the one in SupVudeo or Hub) instead of being stored in VuError.
		If Not VuFaulting Then On Error GoTo Oops
		
		Select Case verbsuf
			Case "Error"
				' Reading the error text resets it to "*", so a second read without a new error
				' gives "*".
				PushObject(VuError)
				VuError = "*"
			Case "Fault"
				VuFaulting = PopLogic
				
			Case "HsvRgb"
				num3 = PopInt
				num2 = PopInt
				num1 = PopInt
				' The first value popped is the third HSV argument; the colour returned by
				' VU.RGBfromHSV is turned into an OLE colour integer and pushed as text.
				PushObject(System.Drawing.ColorTranslator.ToOle(VU.RGBfromHSV(CShort(num1), CShort(num2), CShort(num3))).ToString)
				
			Case "RgbHsv"
				num1 = PopInt
				PushStr(VU.HSV_HfromRGB(num1))
				PushStr(VU.HSV_SfromRGB(num1))
				PushStr(VU.HSV_VfromRGB(num1))
				
			' Pushes the low and high corners, then zeroes them, so each read returns only what
			' has built up since the previous read.
			Case "MouseRgn"
				PushStr(LowMouX)
				PushStr(LowMouY)
				PushStr(HiMouX)
				PushStr(HiMouY)
				LowMouX = 0
				HiMouX = 0
				LowMouY = 0
				HiMouY = 0
			Case "MouseWas"
				PushStr(LastLoc.MouX)
				PushStr(LastLoc.MouY)
				PushObject(LastLoc.MouOwner)
				PushObject(LastLoc.MouTag)
				PushStr(LastLoc.MouBut)
				PushStr(LastLoc.MouShift)
				PushStr(LastLoc.MouSel)
			Case "Result"
				' LastVu still holds the previous command's result here, since it is overwritten
				' only at the end of this call; "Result" therefore reports the error number of the
				' command before it.
				PushStr(LastVu)
				
			Case Else
				ActVid = False
				
		End Select
		
		LastVu = CShort(vuresult)
		On Error GoTo 0
		Exit Function
' Stores the error text and number, then resumes at the following statement, so the command
' carries on past the failing line and the caller sees the failure only through "Error" and
' "Result".
Oops: 
		
		VuError = Format(Err.Number) & ", " & Err.Description & " <" & Err.Source & "> ..."
		vuresult = Err.Number
		Resume Next
	End Function
	Private Sub VirRaiseEvent(ByRef imasker As Integer, ByRef idater As Integer, ByVal imasked As Integer, ByVal evtype As String, ByVal tagger As String, ByVal claimer As Byte, Optional ByVal Button As Object = Nothing, Optional ByVal Shift As Object = Nothing, Optional ByVal X As Single = 0, Optional ByVal Y As Single = 0)
		
		Dim mouseReport As MouReport
		Dim cursorPos As System.Drawing.Point
		
		GetCursorPos(cursorPos)
		
		'determine mouse data
		
		If IsNothing(Button) Then
			' With no button given, button and selector carry over from the last recorded report;
			' otherwise the low 16 bits give the button and the higher part the selector, so
			' 131073 gives button 1 and selector 2.
			mouseReport.MouBut = LastLoc.MouBut
			mouseReport.MouSel = LastLoc.MouSel
		Else
			mouseReport.MouBut = Button And 65535
			mouseReport.MouSel = Fix(Button / 65536)
		End If
		If IsNothing(Shift) Then
			mouseReport.MouShift = LastLoc.MouShift
		Else
			mouseReport.MouShift = Shift
		End If
		' The position always comes from the cursor, converted to this form's client coordinates,
		' so the X and Y arguments are never read and reports from the image controls are also
		' relative to the form.
		ScreenToClient(Handle.ToInt32, cursorPos)
		mouseReport.MouX = cursorPos.X
		mouseReport.MouY = cursorPos.Y
		
		mouseReport.MouOwner = evtype
		mouseReport.MouTag = tagger
		
		' Nothing is recorded or sent unless the event's bit is set in the mask passed in; a
		' masked-off event leaves LastLoc unchanged.
		If Not ((imasker And imasked) = 0) Then
			
			LastLoc.MouBut = mouseReport.MouBut
			LastLoc.MouOwner = mouseReport.MouOwner
			LastLoc.MouSel = mouseReport.MouSel
			LastLoc.MouShift = mouseReport.MouShift
			LastLoc.MouTag = mouseReport.MouTag
			LastLoc.MouX = mouseReport.MouX
			LastLoc.MouY = mouseReport.MouY
			
			'trigger events
			
			Dim raiser As String = mouseReport.MouBut & " '" & mouseReport.MouOwner & "' " & mouseReport.MouSel & " " & mouseReport.MouShift & " '" & mouseReport.MouTag & "' " & mouseReport.MouX & " " & mouseReport.MouY & " '" & Tag & "' viewing"
			Requesting(LastLoc.MouTag, LastLoc.MouOwner, raiser)
		End If
	End Sub
	Private Sub TwainTimer_Tick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles TwainTimer.Tick
		' The timer is one-shot: it turns itself off, and only TriggerTwain turns it back on.
		TwainTimer.Enabled = False
		TwainSendKeys()
	End Sub
	
	Private Sub TwainSendKeys()
		Dim mark As Integer
		' KeysDist holds keystrokes ending in "|", each batch after the first led by three digits
		' giving a delay in tenths of a second. With "abc|005def|", "abc" is sent, "005" sets a
		' 500 ms wait, "def" follows, and the empty remainder ends the chain.
		mark = InStr(1, KeysDist, "|")
		' Without a "|" nothing is sent and the chain stops, leaving KeysDist as it is.
		If mark = 0 Then Exit Sub
		System.Windows.Forms.SendKeys.Send(VB.Left(KeysDist, mark - 1))
		KeysDist = VB.Right(KeysDist, Len(KeysDist) - mark)
		TriggerTwain()
	End Sub
	
	Private Sub TriggerTwain()
		' More than three characters are needed, so a remainder of only a delay code does not
		' restart the timer; CInt fails if the three characters are not a number.
		If Len(KeysDist) > 3 Then
			TwainTimer.Interval = CInt(VB.Left(KeysDist, 3)) * 100
			KeysDist = VB.Right(KeysDist, Len(KeysDist) - 3)
			TwainTimer.Enabled = True
		End If
	End Sub
	Private Sub SeeView_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Click
		' Form clicks have their own mask bits, apart from the image control's VUMASK_CLICK and
		' VUMASK_DBLCLICK, so each can be enabled on its own.
		VirRaiseEvent(ImaskVu, IdataVu, VUMASK_UCLICK, "Click", CStr(Tag), 76)
	End Sub
	Private Sub SeeView_DoubleClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.DoubleClick
		VirRaiseEvent(ImaskVu, IdataVu, VUMASK_UDBLCLICK, "DblClick", CStr(Tag), 77)
	End Sub
	
	Private Sub SeeView_MouseDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseDown
		' Integer division maps MouseButtons to small codes: Left (&H100000) gives 1, Right gives
		' 2 and Middle gives 4; dividing ModifierKeys by &H10000 gives Shift 1, Control 2 and Alt
		' 4.
		Dim Button As Short = eventArgs.Button \ &H100000
		Dim Shift As Short = System.Windows.Forms.Control.ModifierKeys \ &H10000
		VirRaiseEvent(ImaskVu, IdataVu, VUMASK_UMDOWN, "Down", CStr(Tag), 71, Button, Shift, eventArgs.X, eventArgs.Y)
	End Sub
	Private Sub SeeView_MouseUp(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseUp
		Dim Button As Short = eventArgs.Button \ &H100000
		Dim Shift As Short = System.Windows.Forms.Control.ModifierKeys \ &H10000
		VirRaiseEvent(ImaskVu, IdataVu, VUMASK_UMUP, "Up", CStr(Tag), 73, Button, Shift, eventArgs.X, eventArgs.Y)
	End Sub
	Private Sub VU_Animate(ByVal eventSender As System.Object, ByVal eventArgs As AxLEADLib._DLeadEvents_AnimateEvent) Handles VU.Animate
		' The event data goes into fields shared by VU and VUALT, so the latest event from either
		' control overwrites the value; the same holds for NotifPass, PanWin, ProgPercent and
		' NotifReady below.
		AnimEnable = eventArgs.bEnable
		VirRaiseEvent(ImaskVu, IdataVu, VUMASK_ANIMATE, "Animate", CStr(VU.Tag), 101)
	End Sub
	''' <summary>
	''' Each VUALT handler uses ImaskAlt, while the matching VU handler uses ImaskVu, so the two
	''' controls' events are enabled apart.
	''' </summary>
	Private Sub VUALT_Animate(ByVal eventSender As System.Object, ByVal eventArgs As AxLEADLib._DLeadEvents_AnimateEvent) Handles VUALT.Animate
		AnimEnable = eventArgs.bEnable
		VirRaiseEvent(ImaskAlt, IdataAlt, VUMASK_ANIMATE, "Animate", CStr(VUALT.Tag), 102)
	End Sub
	Private Sub VU_ClickEvent(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles VU.ClickEvent
		VirRaiseEvent(ImaskVu, IdataVu, VUMASK_CLICK, "Click", CStr(VU.Tag), 103)
	End Sub
	Private Sub VUALT_ClickEvent(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles VUALT.ClickEvent
		VirRaiseEvent(ImaskAlt, IdataAlt, VUMASK_CLICK, "Click", CStr(VUALT.Tag), 104)
	End Sub
	Private Sub VU_DblClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles VU.DblClick
		VirRaiseEvent(ImaskVu, IdataVu, VUMASK_DBLCLICK, "DblClick", CStr(VU.Tag), 105)
	End Sub
	Private Sub VUALT_DblClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles VUALT.DblClick
		VirRaiseEvent(ImaskAlt, IdataAlt, VUMASK_DBLCLICK, "DblClick", CStr(VUALT.Tag), 106)
	End Sub
	Private Sub VU_MouseDownEvent(ByVal eventSender As System.Object, ByVal eventArgs As AxLEADLib._DLeadEvents_MouseDownEvent) Handles VU.MouseDownEvent
		' Button and shift from the control go through the same low and high bit split as the
		' other mouse events.
		VirRaiseEvent(ImaskVu, IdataVu, VUMASK_MDOWN, "Down", CStr(VU.Tag), 107, eventArgs.button, eventArgs.shift, eventArgs.x, eventArgs.y)
	End Sub
	Private Sub VUALT_MouseDownEvent(ByVal eventSender As System.Object, ByVal eventArgs As AxLEADLib._DLeadEvents_MouseDownEvent) Handles VUALT.MouseDownEvent
		VirRaiseEvent(ImaskAlt, IdataAlt, VUMASK_MDOWN, "Down", CStr(VUALT.Tag), 108, eventArgs.button, eventArgs.shift, eventArgs.x, eventArgs.y)
	End Sub
	Private Sub VU_MouseMoveEvent(ByVal eventSender As System.Object, ByVal eventArgs As AxLEADLib._DLeadEvents_MouseMoveEvent) Handles VU.MouseMoveEvent
		VirRaiseEvent(ImaskVu, IdataVu, VUMASK_MMOVE, "Move", CStr(VU.Tag), 109, eventArgs.button, eventArgs.shift, eventArgs.x, eventArgs.y)
	End Sub
	Private Sub VUALT_MouseMoveEvent(ByVal eventSender As System.Object, ByVal eventArgs As AxLEADLib._DLeadEvents_MouseMoveEvent) Handles VUALT.MouseMoveEvent
		VirRaiseEvent(ImaskAlt, IdataAlt, VUMASK_MMOVE, "Move", CStr(VUALT.Tag), 110, eventArgs.button, eventArgs.shift, eventArgs.x, eventArgs.y)
	End Sub
	Private Sub VU_MouseUpEvent(ByVal eventSender As System.Object, ByVal eventArgs As AxLEADLib._DLeadEvents_MouseUpEvent) Handles VU.MouseUpEvent
		VirRaiseEvent(ImaskVu, IdataVu, VUMASK_MUP, "Up", CStr(VU.Tag), 111, eventArgs.button, eventArgs.shift, eventArgs.x, eventArgs.y)
	End Sub
	Private Sub VUALT_MouseUpEvent(ByVal eventSender As System.Object, ByVal eventArgs As AxLEADLib._DLeadEvents_MouseUpEvent) Handles VUALT.MouseUpEvent
		VirRaiseEvent(ImaskAlt, IdataAlt, VUMASK_MUP, "Up", CStr(VUALT.Tag), 112, eventArgs.button, eventArgs.shift, eventArgs.x, eventArgs.y)
	End Sub
	Private Sub VU_PaintEvent(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles VU.PaintEvent
		VirRaiseEvent(ImaskVu, IdataVu, VUMASK_PAINT, "Paint", CStr(VU.Tag), 113)
	End Sub
	Private Sub VUALT_PaintEvent(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles VUALT.PaintEvent
		VirRaiseEvent(ImaskAlt, IdataAlt, VUMASK_PAINT, "Paint", CStr(VUALT.Tag), 114)
	End Sub
	Private Sub VU_PaintNotification(ByVal eventSender As System.Object, ByVal eventArgs As AxLEADLib._DLeadEvents_PaintNotificationEvent) Handles VU.PaintNotification
		NotifPass = eventArgs.uPass
		NotifType = eventArgs.uType
		VirRaiseEvent(ImaskVu, IdataVu, VUMASK_PNOTIF, "Notify", CStr(VU.Tag), 115)
	End Sub
	Private Sub VUALT_PaintNotification(ByVal eventSender As System.Object, ByVal eventArgs As AxLEADLib._DLeadEvents_PaintNotificationEvent) Handles VUALT.PaintNotification
		NotifPass = eventArgs.uPass
		NotifType = eventArgs.uType
		VirRaiseEvent(ImaskAlt, IdataAlt, VUMASK_PNOTIF, "Notify", CStr(VUALT.Tag), 116)
	End Sub
	Private Sub VU_PanWin(ByVal eventSender As System.Object, ByVal eventArgs As AxLEADLib._DLeadEvents_PanWinEvent) Handles VU.PanWin
		PanWin = eventArgs.hPanWin
		PanFlag = eventArgs.iFlag
		VirRaiseEvent(ImaskVu, IdataVu, VUMASK_PANWIN, "PanWin", CStr(VU.Tag), 117)
	End Sub
	Private Sub VUALT_PanWin(ByVal eventSender As System.Object, ByVal eventArgs As AxLEADLib._DLeadEvents_PanWinEvent) Handles VUALT.PanWin
		PanWin = eventArgs.hPanWin
		PanFlag = eventArgs.iFlag
		VirRaiseEvent(ImaskAlt, IdataAlt, VUMASK_PANWIN, "PanWin", CStr(VUALT.Tag), 118)
	End Sub
	Private Sub VU_ProgressStatus(ByVal eventSender As System.Object, ByVal eventArgs As AxLEADLib._DLeadEvents_ProgressStatusEvent) Handles VU.ProgressStatus
		ProgPercent = eventArgs.iPercent
		VirRaiseEvent(ImaskVu, IdataVu, VUMASK_PROGRESS, "Progress", CStr(VU.Tag), 119)
	End Sub
	Private Sub VUALT_ProgressStatus(ByVal eventSender As System.Object, ByVal eventArgs As AxLEADLib._DLeadEvents_ProgressStatusEvent) Handles VUALT.ProgressStatus
		ProgPercent = eventArgs.iPercent
		VirRaiseEvent(ImaskAlt, IdataAlt, VUMASK_PROGRESS, "Progress", CStr(VUALT.Tag), 120)
	End Sub
	Private Sub VU_ReadyStateChange(ByVal eventSender As System.Object, ByVal eventArgs As AxLEADLib._DLeadEvents_ReadyStateChangeEvent) Handles VU.ReadyStateChange
		NotifReady = eventArgs.readyState
		VirRaiseEvent(ImaskVu, IdataVu, VUMASK_READY, "Ready", CStr(VU.Tag), 121)
	End Sub
	Private Sub VUALT_ReadyStateChange(ByVal eventSender As System.Object, ByVal eventArgs As AxLEADLib._DLeadEvents_ReadyStateChangeEvent) Handles VUALT.ReadyStateChange
		NotifReady = eventArgs.readyState
		VirRaiseEvent(ImaskAlt, IdataAlt, VUMASK_READY, "Ready", CStr(VUALT.Tag), 122)
	End Sub
	Private Sub VU_ResizeEvent(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles VU.ResizeEvent
		VirRaiseEvent(ImaskVu, IdataVu, VUMASK_RESIZE, "Resize", CStr(VU.Tag), 123)
	End Sub
	Private Sub VUALT_ResizeEvent(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles VUALT.ResizeEvent
		VirRaiseEvent(ImaskAlt, IdataAlt, VUMASK_RESIZE, "Resize", CStr(VUALT.Tag), 124)
	End Sub
	''' <summary>
	''' Region changes are handled only for VU here, through the VU mask.
	''' </summary>
	Private Sub VU_RgnChange(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles VU.RgnChange
		VirRaiseEvent(ImaskVu, IdataVu, VUMASK_RGNCHANGE, "Region", CStr(VU.Tag), 125)
	End Sub
End Class
