Option Strict Off
Option Explicit On
Imports System.Windows.Forms
Imports Microsoft.VisualBasic.Compatibility
Imports VB = Microsoft.VisualBasic
Partial Public Class StdVis
	Inherits System.Windows.Forms.Form
	''' <summary>
	''' Each handler here forwards one control event through VirRaiseEvent with its view's mask and
	''' data word, the VUMASK bit for the kind of event, an event name, the control's Tag as text,
	''' and a number that differs from handler to handler. Then come button, shift, x and y, which
	''' are zero when the event carries none.
	''' </summary>
	Private Sub VUALT_RgnChange(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles VUALT.RgnChange
		VirRaiseEvent(ImaskAlt, IdataAlt, VUMASK_RGNCHANGE, "Region", CStr(VUALT.Tag), 126, 0, 0, 0, 0)
	End Sub
	Private Sub VU_RubberBand(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles VU.RubberBand
		VirRaiseEvent(ImaskVu, IdataVu, VUMASK_RUBBER, "Rubber", CStr(VU.Tag), 211, 0, 0, 0, 0)
	End Sub
	''' <summary>
	''' The VUALT twin passes the next number, 212 after VU's 211, and the Alt mask and data word. A
	''' script can therefore filter the two views apart, and can tell by the number which one
	''' rubber-banded even when both tags match.
	''' </summary>
	Private Sub VUALT_RubberBand(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles VUALT.RubberBand
		VirRaiseEvent(ImaskAlt, IdataAlt, VUMASK_RUBBER, "Rubber", CStr(VUALT.Tag), 212, 0, 0, 0, 0)
	End Sub
	Private Sub VU_Scroll(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles VU.Scroll
		VirRaiseEvent(ImaskVu, IdataVu, VUMASK_SCROLL, "Scroll", CStr(VU.Tag), 213, 0, 0, 0, 0)
	End Sub
	Private Sub VUALT_Scroll(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles VUALT.Scroll
		VirRaiseEvent(ImaskAlt, IdataAlt, VUMASK_SCROLL, "Scroll", CStr(VUALT.Tag), 214, 0, 0, 0, 0)
	End Sub
	''' <summary>
	''' A page event only saves an image; unlike the file event, it raises no notification of its
	''' own.
	''' </summary>
	Private Sub VU_TwainPage(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles VU.TwainPage
		TwainPageParse()
	End Sub
    Private Sub VU_TwainFile(ByVal eventSender As Object, ByVal eventArgs As AxLEADLib._DLeadEvents_TwainFileEvent) Handles VU.TwainFile
        ' The name is stored before the notification goes out. A later file from either view
        ' overwrites it.
        TwainFileName = eventArgs.pszName
        TwainFileParse()
    End Sub
    ''' <summary>
    ''' This handler matches the VU one line for line, and TwainFileParse reports with VU's tag and
    ''' the same number, so the notification does not say which view delivered the file.
    ''' </summary>
    Private Sub VUALT_TwainFile(ByVal eventSender As Object, ByVal eventArgs As AxLEADLib._DLeadEvents_TwainFileEvent) Handles VUALT.TwainFile
        TwainFileName = eventArgs.pszName
        TwainFileParse()
    End Sub
	Private Sub VUALT_TwainPage(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles VUALT.TwainPage
		TwainPageParse()
	End Sub
	Private Sub VU_ZoomInDone(ByVal eventSender As Object, ByVal eventArgs As AxLEADLib._DLeadEvents_ZoomInDoneEvent) Handles VU.ZoomInDone
		' ZoomX and ZoomY are shared by both views and hold only the most recent zoom.
		ZoomX = eventArgs.x
		ZoomY = eventArgs.y
		' The event is raised after ZoomX and ZoomY are stored, so they already hold this zoom's
		' point when the notification goes out.
		VirRaiseEvent(ImaskVu, IdataVu, VUMASK_ZOOM, "Zoom", CStr(VU.Tag), 215, 0, 0, 0, 0)
	End Sub
	Private Sub VUALT_ZoomInDone(ByVal eventSender As Object, ByVal eventArgs As AxLEADLib._DLeadEvents_ZoomInDoneEvent) Handles VUALT.ZoomInDone
		ZoomX = eventArgs.x
		ZoomY = eventArgs.y
		VirRaiseEvent(ImaskAlt, IdataAlt, VUMASK_ZOOM, "Zoom", CStr(VUALT.Tag), 216, 0, 0, 0, 0)
	End Sub
	''' <summary>
	''' The lists report through their view's mask and data word, VLST through VU's and VLSTALT
	''' through VUALT's, but with their own VUMASK list bits and their own Tag, so list events and
	''' view events stay distinguishable.
	''' </summary>
	Private Sub VLST_ClickEvent(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles VLST.ClickEvent
		VirRaiseEvent(ImaskVu, IdataVu, VUMASK_LCLICK, "Click", CStr(VLST.Tag), 217, 0, 0, 0, 0)
	End Sub
	Private Sub VLSTALT_ClickEvent(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles VLSTALT.ClickEvent
		VirRaiseEvent(ImaskAlt, IdataAlt, VUMASK_LCLICK, "Click", CStr(VLSTALT.Tag), 218, 0, 0, 0, 0)
	End Sub
	Private Sub VLST_DblClick(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles VLST.DblClick
		VirRaiseEvent(ImaskVu, IdataVu, VUMASK_LDBLCLICK, "DblClick", CStr(VLST.Tag), 219, 0, 0, 0, 0)
	End Sub
	Private Sub VLSTALT_DblClick(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles VLSTALT.DblClick
		VirRaiseEvent(ImaskAlt, IdataAlt, VUMASK_LDBLCLICK, "DblClick", CStr(VLSTALT.Tag), 220, 0, 0, 0, 0)
	End Sub
	Private Sub VLST_ItemSelected(ByVal eventSender As Object, ByVal eventArgs As AxLEADImgListLib._LEADImgListEvents_ItemSelectedEvent) Handles VLST.ItemSelected
		' The item index goes in the upper 16 bits and the low 16 bits stay zero, so index 3 is
		' passed as &H30000 (196608).
		VirRaiseEvent(ImaskVu, IdataVu, VUMASK_LITEM, "Chosen", CStr(VLST.Tag), 221, eventArgs.nIndex * &H10000, 0, 0, 0)
	End Sub
	''' <summary>
	''' Selection and unselection share the VUMASK_LITEM bit, so the mask turns both on or off
	''' together, and only the name ("Chosen" or "Ignore") and the number tell them apart. The index
	''' is shifted into the upper 16 bits here too.
	''' </summary>
	Private Sub VLST_ItemUnSelected(ByVal eventSender As Object, ByVal eventArgs As AxLEADImgListLib._LEADImgListEvents_ItemUnSelectedEvent) Handles VLST.ItemUnSelected
		VirRaiseEvent(ImaskVu, IdataVu, VUMASK_LITEM, "Ignore", CStr(VLST.Tag), 222, eventArgs.nIndex * &H10000, 0, 0, 0)
	End Sub
	Private Sub VLSTALT_ItemSelected(ByVal eventSender As Object, ByVal eventArgs As AxLEADImgListLib._LEADImgListEvents_ItemSelectedEvent) Handles VLSTALT.ItemSelected
		VirRaiseEvent(ImaskAlt, IdataAlt, VUMASK_LITEM, "Chosen", CStr(VLSTALT.Tag), 223, eventArgs.nIndex * &H10000, 0, 0, 0)
	End Sub
	Private Sub VLSTALT_ItemUnSelected(ByVal eventSender As Object, ByVal eventArgs As AxLEADImgListLib._LEADImgListEvents_ItemUnSelectedEvent) Handles VLSTALT.ItemUnSelected
		VirRaiseEvent(ImaskAlt, IdataAlt, VUMASK_LITEM, "Ignore", CStr(VLSTALT.Tag), 224, eventArgs.nIndex * &H10000, 0, 0, 0)
	End Sub
	''' <summary>
	''' The control's button, shift state and x, y position are passed through unchanged, in the
	''' same order that the move and up events use.
	''' </summary>
	Private Sub VLST_MouseDownEvent(ByVal eventSender As Object, ByVal eventArgs As AxLEADImgListLib._LEADImgListEvents_MouseDownEvent) Handles VLST.MouseDownEvent
		VirRaiseEvent(ImaskVu, IdataVu, VUMASK_LMDOWN, "Down", CStr(VLST.Tag), 225, eventArgs.button, eventArgs.shift, eventArgs.x, eventArgs.y)
	End Sub
	Private Sub VLSTALT_MouseDownEvent(ByVal eventSender As Object, ByVal eventArgs As AxLEADImgListLib._LEADImgListEvents_MouseDownEvent) Handles VLSTALT.MouseDownEvent
		VirRaiseEvent(ImaskAlt, IdataAlt, VUMASK_LMDOWN, "Down", CStr(VLSTALT.Tag), 226, eventArgs.button, eventArgs.shift, eventArgs.x, eventArgs.y)
	End Sub
	Private Sub VLST_MouseMoveEvent(ByVal eventSender As Object, ByVal eventArgs As AxLEADImgListLib._LEADImgListEvents_MouseMoveEvent) Handles VLST.MouseMoveEvent
		VirRaiseEvent(ImaskVu, IdataVu, VUMASK_LMMOVE, "Move", CStr(VLST.Tag), 227, eventArgs.button, eventArgs.shift, eventArgs.x, eventArgs.y)
	End Sub
	Private Sub VLSTALT_MouseMoveEvent(ByVal eventSender As Object, ByVal eventArgs As AxLEADImgListLib._LEADImgListEvents_MouseMoveEvent) Handles VLSTALT.MouseMoveEvent
		VirRaiseEvent(ImaskAlt, IdataAlt, VUMASK_LMMOVE, "Move", CStr(VLSTALT.Tag), 228, eventArgs.button, eventArgs.shift, eventArgs.x, eventArgs.y)
	End Sub
	Private Sub VLST_MouseUpEvent(ByVal eventSender As Object, ByVal eventArgs As AxLEADImgListLib._LEADImgListEvents_MouseUpEvent) Handles VLST.MouseUpEvent
		VirRaiseEvent(ImaskVu, IdataVu, VUMASK_LMUP, "Up", CStr(VLST.Tag), 229, eventArgs.button, eventArgs.shift, eventArgs.x, eventArgs.y)
	End Sub
	Private Sub VLSTALT_MouseUpEvent(ByVal eventSender As Object, ByVal eventArgs As AxLEADImgListLib._LEADImgListEvents_MouseUpEvent) Handles VLSTALT.MouseUpEvent
		VirRaiseEvent(ImaskAlt, IdataAlt, VUMASK_LMUP, "Up", CStr(VLSTALT.Tag), 230, eventArgs.button, eventArgs.shift, eventArgs.x, eventArgs.y)
	End Sub
	''' <summary>
	''' This event is named "Scroll" like the view's scroll event, but it is masked by
	''' VUMASK_LSCROLL, so list scrolls can be enabled without view scrolls. The number, 231 against
	''' 213, separates the two.
	''' </summary>
	Private Sub VLST_Scroll(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles VLST.Scroll
		VirRaiseEvent(ImaskVu, IdataVu, VUMASK_LSCROLL, "Scroll", CStr(VLST.Tag), 231, 0, 0, 0, 0)
	End Sub
	Private Sub VLSTALT_Scroll(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles VLSTALT.Scroll
		VirRaiseEvent(ImaskAlt, IdataAlt, VUMASK_LSCROLL, "Scroll", CStr(VLSTALT.Tag), 232, 0, 0, 0, 0)
	End Sub
	''' <summary>
	''' TwainNext is never reset here, so the numbering runs on across scans until ActVu's
	''' "TwainNext" verb sets it again.
	''' </summary>
	Sub TwainPageParse()
        ' Both views' page events land here, but the image saved is always VU's. The name is
        ' TwainRoot plus the counter in plain digits with no padding, so root "Page" and counter 4
        ' give "Page4.bmp", and "Page10.bmp" sorts before "Page2.bmp" by name.
        VU.Save(TwainRoot & VB6.Format(TwainNext) & ".bmp", 6, 8, 0, 0)
        ' The counter advances only after Save returns, so each saved page gets its own number and
        ' the next page never overwrites it.
        TwainNext = TwainNext + 1
	End Sub
	''' <summary>
	''' No file name goes into the call itself; the name is only in TwainFileName, which both
	''' callers set just before they call here.
	''' </summary>
	Sub TwainFileParse()
		' Both views' file events report through VU's mask, scratch value and tag, so VUALT's own
		' mask has no effect on this notification.
		VirRaiseEvent(ImaskVu, IdataVu, VUMASK_TWAINF, "Twain", CStr(VU.Tag), 83, 0, 0, 0, 0)
	End Sub
End Class
