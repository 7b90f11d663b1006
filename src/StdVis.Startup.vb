Option Strict Off
Option Explicit On
Partial Public Class StdVis
	Inherits System.Windows.Forms.Form
	''' <summary>
	''' Field order and sizes follow the Win32 bitmap header layout, so reordering or resizing any
	''' field breaks that layout.
	''' </summary>
	Private Structure BITMAPINFOHEADER
		Dim biSize As Integer
		Dim biWidth As Integer
		Dim biHeight As Integer
		Dim biPlanes As Short
		Dim biBitCount As Short
		Dim biCompression As Integer
		Dim biSizeImage As Integer
		Dim biXPelsPerMeter As Integer
		Dim biYPelsPerMeter As Integer
		Dim biClrUsed As Integer
		Dim biClrImportant As Integer
	End Structure
	Public Structure MouReport
		Dim MouOwner As String
		Dim MouTag As String
		Dim MouX As Double
		Dim MouY As Double
		Dim MouShift As Integer
		Dim MouBut As Integer
		Dim MouSel As Integer
	End Structure
	''' <summary>
	''' Holds one 64-bit time value as two 32-bit halves, low half first; keep this order.
	''' </summary>
	Private Structure REFERENCE_TIME
		Dim lowpart As Integer
		Dim highpart As Integer
	End Structure
	Public Sub Startup() ';;M VIS;;STARTUP;;
		'SYNTAX:STARTUP
		'This executes at recording startup to initialize things
		'You can change the error check message to something personal - very optional
		VuError = "*"
		LastVu = 0
	End Sub
	Private Sub StdVis_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
		EvBypass = False
	End Sub


End Class
