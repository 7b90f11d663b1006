' Stand-in for the LEAD imaging ActiveX controls (namespaces AxLEADLib and AxLEADImgListLib) that
' StdVis hosts as VU, VUALT (image views) and VLST, VLSTALT (image lists). It is not the maker's
' controls: it is a small replacement written from StdVis's calls and event handlers, drawing with
' Windows Forms and System.Drawing.
'
' AxLEAD shows its back colour. It raises ClickEvent, DblClick, MouseDownEvent, MouseMoveEvent,
' MouseUpEvent, PaintEvent and ResizeEvent from its own click, double-click, mouse, paint and
' resize. Save writes what it shows to a bitmap file. RGBfromHSV and HSV_HfromRGB / HSV_SfromRGB /
' HSV_VfromRGB convert colours with these ranges: hue 0 to 359 degrees (0 red, 120 green, 240
' blue; RGBfromHSV takes any hue and wraps it), saturation and value 0 to 255 (like a colour
' byte). An OLE colour holds red in the low byte, then green, then blue.
' AxLEADImgList raises ClickEvent, DblClick and the mouse events from its own; the program puts no
' images into it, so ItemSelected, ItemUnSelected and Scroll are declared and raised by nothing.
' Mouse events give button 1 left, 2 right, 4 middle, shift 1 Shift, 2 Ctrl, 4 Alt (sums when
' several), x and y in pixels of the control.
' Events that stand for work no member here does (scanner pages and files, animation, zooming,
' pan window, progress, ready state, paint notification, regions, rubber band, the view's own
' scrolling) are declared and raised by nothing. No unlock key is asked for or needed.

Imports System.IO

Namespace AxLEADLib

    ''' <summary>What the mouse events of both controls give: button, shift, x and y.</summary>
    Public Class MouseEvent
        Inherits EventArgs
        Public button As Short
        Public shift As Short
        Public x As Single
        Public y As Single

        Public Sub New(ByVal button As Short, ByVal shift As Short, ByVal x As Single, ByVal y As Single)
            Me.button = button
            Me.shift = shift
            Me.x = x
            Me.y = y
        End Sub
    End Class

    Public Class _DLeadEvents_MouseDownEvent
        Inherits AxLEADLib.MouseEvent

        Public Sub New(ByVal button As Short, ByVal shift As Short, ByVal x As Single, ByVal y As Single)
            MyBase.New(button, shift, x, y)
        End Sub
    End Class

    Public Class _DLeadEvents_MouseMoveEvent
        Inherits AxLEADLib.MouseEvent

        Public Sub New(ByVal button As Short, ByVal shift As Short, ByVal x As Single, ByVal y As Single)
            MyBase.New(button, shift, x, y)
        End Sub
    End Class

    Public Class _DLeadEvents_MouseUpEvent
        Inherits AxLEADLib.MouseEvent

        Public Sub New(ByVal button As Short, ByVal shift As Short, ByVal x As Single, ByVal y As Single)
            MyBase.New(button, shift, x, y)
        End Sub
    End Class

    Public Class _DLeadEvents_AnimateEvent
        Inherits EventArgs
        Public bEnable As Boolean
    End Class

    Public Class _DLeadEvents_PaintNotificationEvent
        Inherits EventArgs
        Public uPass As Integer
        Public uType As Integer
    End Class

    Public Class _DLeadEvents_PanWinEvent
        Inherits EventArgs
        Public hPanWin As Integer
        Public iFlag As Integer
    End Class

    Public Class _DLeadEvents_ProgressStatusEvent
        Inherits EventArgs
        Public iPercent As Integer
    End Class

    Public Class _DLeadEvents_ReadyStateChangeEvent
        Inherits EventArgs
        Public readyState As Integer
    End Class

    Public Class _DLeadEvents_TwainFileEvent
        Inherits EventArgs
        Public pszName As String
    End Class

    Public Class _DLeadEvents_ZoomInDoneEvent
        Inherits EventArgs
        Public x As Integer
        Public y As Integer
    End Class

    Public Delegate Sub _DLeadEvents_MouseDownEventHandler(ByVal sender As Object, ByVal e As _DLeadEvents_MouseDownEvent)
    Public Delegate Sub _DLeadEvents_MouseMoveEventHandler(ByVal sender As Object, ByVal e As _DLeadEvents_MouseMoveEvent)
    Public Delegate Sub _DLeadEvents_MouseUpEventHandler(ByVal sender As Object, ByVal e As _DLeadEvents_MouseUpEvent)
    Public Delegate Sub _DLeadEvents_AnimateEventHandler(ByVal sender As Object, ByVal e As _DLeadEvents_AnimateEvent)
    Public Delegate Sub _DLeadEvents_PaintNotificationEventHandler(ByVal sender As Object, ByVal e As _DLeadEvents_PaintNotificationEvent)
    Public Delegate Sub _DLeadEvents_PanWinEventHandler(ByVal sender As Object, ByVal e As _DLeadEvents_PanWinEvent)
    Public Delegate Sub _DLeadEvents_ProgressStatusEventHandler(ByVal sender As Object, ByVal e As _DLeadEvents_ProgressStatusEvent)
    Public Delegate Sub _DLeadEvents_ReadyStateChangeEventHandler(ByVal sender As Object, ByVal e As _DLeadEvents_ReadyStateChangeEvent)
    Public Delegate Sub _DLeadEvents_TwainFileEventHandler(ByVal sender As Object, ByVal e As _DLeadEvents_TwainFileEvent)
    Public Delegate Sub _DLeadEvents_ZoomInDoneEventHandler(ByVal sender As Object, ByVal e As _DLeadEvents_ZoomInDoneEvent)

    ''' <summary>Mouse button and shift state as the controls' mouse events give them.</summary>
    Friend Module MouseCodes
        ''' <summary>Left, Right, Middle (&amp;H100000, &amp;H200000, &amp;H400000) give 1, 2, 4.</summary>
        Friend Function ButtonOf(ByVal e As MouseEventArgs) As Short
            Return CShort(CInt(e.Button) \ &H100000)
        End Function

        ''' <summary>Shift, Control, Alt (&amp;H10000, &amp;H20000, &amp;H40000) give 1, 2, 4.</summary>
        Friend Function ShiftNow() As Short
            Return CShort(CInt(Control.ModifierKeys) \ &H10000)
        End Function
    End Module

    ''' <summary>The image view.</summary>
    Public Class AxLEAD
        Inherits AxStandIn

        Public Event ClickEvent As EventHandler
        Public Event DblClick As EventHandler
        Public Event MouseDownEvent As _DLeadEvents_MouseDownEventHandler
        Public Event MouseMoveEvent As _DLeadEvents_MouseMoveEventHandler
        Public Event MouseUpEvent As _DLeadEvents_MouseUpEventHandler
        Public Event PaintEvent As EventHandler
        Public Event ResizeEvent As EventHandler

        ' Raised by nothing: no member here does what they report.
        Public Event Animate As _DLeadEvents_AnimateEventHandler
        Public Event PaintNotification As _DLeadEvents_PaintNotificationEventHandler
        Public Event PanWin As _DLeadEvents_PanWinEventHandler
        Public Event ProgressStatus As _DLeadEvents_ProgressStatusEventHandler
        Public Event ReadyStateChange As _DLeadEvents_ReadyStateChangeEventHandler
        Public Event RgnChange As EventHandler
        Public Event RubberBand As EventHandler
        Public Event Scroll As EventHandler
        Public Event TwainFile As _DLeadEvents_TwainFileEventHandler
        Public Event TwainPage As EventHandler
        Public Event ZoomInDone As _DLeadEvents_ZoomInDoneEventHandler

        Public Sub New()
            SetStyle(ControlStyles.UserPaint Or ControlStyles.AllPaintingInWmPaint Or ControlStyles.OptimizedDoubleBuffer, True)
            BackColor = Color.White
        End Sub

        ''' <summary>The designer places the view without a size.</summary>
        Protected Overrides ReadOnly Property DefaultSize() As Size
            Get
                Return New Size(160, 75)
            End Get
        End Property

        ''' <summary>
        ''' Writes the view, all back colour, to file as StdVis asks: format 6, a Windows bitmap
        ''' (.bmp), of bits 8, 256 colours (3 bits red, 3 green, 2 blue, each to the nearest).
        ''' </summary>
        Public Sub Save(ByVal file As String, ByVal format As Integer, ByVal bits As Integer, ByVal quality As Integer, ByVal multipage As Integer)
            Dim w As Integer = Math.Max(1, ClientSize.Width)
            Dim h As Integer = Math.Max(1, ClientSize.Height)
            Dim stride As Integer = ((w + 3) \ 4) * 4
            Dim offset As Integer = 14 + 40 + 256 * 4
            Dim c As Color = BackColor

            Using out As New BinaryWriter(System.IO.File.Create(file))
                ' File header, then the 40-byte info header and the colour table.
                out.Write(CByte(66))
                out.Write(CByte(77))
                out.Write(offset + stride * h)
                out.Write(0)
                out.Write(offset)
                out.Write(40)
                out.Write(w)
                out.Write(h)
                out.Write(CShort(1))
                out.Write(CShort(8))
                out.Write(0)
                out.Write(stride * h)
                out.Write(2835)
                out.Write(2835)
                out.Write(256)
                out.Write(0)
                For i As Integer = 0 To 255
                    out.Write(CByte(((i And 3) * 255) \ 3))
                    out.Write(CByte((((i >> 2) And 7) * 255) \ 7))
                    out.Write(CByte((((i >> 5) And 7) * 255) \ 7))
                    out.Write(CByte(0))
                Next i
                Dim row(stride - 1) As Byte
                For x As Integer = 0 To w - 1
                    row(x) = CByte((((c.R * 7 + 127) \ 255) << 5) Or (((c.G * 7 + 127) \ 255) << 2) Or ((c.B * 3 + 127) \ 255))
                Next x
                For y As Integer = 1 To h
                    out.Write(row)
                Next y
            End Using
        End Sub

        ''' <summary>The colour of hue h (degrees, wrapped), saturation s and value v (0 to 255).</summary>
        Public Function RGBfromHSV(ByVal h As Short, ByVal s As Short, ByVal v As Short) As Color
            Dim hue As Double = ((CInt(h) Mod 360) + 360) Mod 360
            Dim chroma As Double = CDbl(v) * s / 255.0
            Dim second As Double = chroma * (1 - Math.Abs((hue / 60) Mod 2 - 1))
            Dim low As Double = v - chroma
            Dim r, g, b As Double
            Select Case CInt(Math.Floor(hue / 60))
                Case 0 : r = chroma : g = second : b = 0
                Case 1 : r = second : g = chroma : b = 0
                Case 2 : r = 0 : g = chroma : b = second
                Case 3 : r = 0 : g = second : b = chroma
                Case 4 : r = second : g = 0 : b = chroma
                Case Else : r = chroma : g = 0 : b = second
            End Select
            Return Color.FromArgb(Whole(r + low), Whole(g + low), Whole(b + low))
        End Function

        ''' <summary>Hue of an OLE colour, 0 to 359 degrees; 0 for a grey.</summary>
        Public Function HSV_HfromRGB(ByVal color As Integer) As Short
            Dim r As Integer = color And &HFF
            Dim g As Integer = (color >> 8) And &HFF
            Dim b As Integer = (color >> 16) And &HFF
            Dim top As Integer = Math.Max(r, Math.Max(g, b))
            Dim spread As Double = top - Math.Min(r, Math.Min(g, b))
            If spread = 0 Then Return 0
            Dim hue As Double
            If top = r Then
                hue = 60 * ((g - b) / spread)
            ElseIf top = g Then
                hue = 60 * ((b - r) / spread) + 120
            Else
                hue = 60 * ((r - g) / spread) + 240
            End If
            Return CShort((Whole(hue) + 360) Mod 360)
        End Function

        ''' <summary>Saturation of an OLE colour, 0 to 255.</summary>
        Public Function HSV_SfromRGB(ByVal color As Integer) As Short
            Dim r As Integer = color And &HFF
            Dim g As Integer = (color >> 8) And &HFF
            Dim b As Integer = (color >> 16) And &HFF
            Dim top As Integer = Math.Max(r, Math.Max(g, b))
            If top = 0 Then Return 0
            Return CShort(Whole((top - Math.Min(r, Math.Min(g, b))) * 255.0 / top))
        End Function

        ''' <summary>Value (brightness) of an OLE colour, 0 to 255.</summary>
        Public Function HSV_VfromRGB(ByVal color As Integer) As Short
            Return CShort(Math.Max(color And &HFF, Math.Max((color >> 8) And &HFF, (color >> 16) And &HFF)))
        End Function

        Private Shared Function Whole(ByVal d As Double) As Integer
            Return CInt(Math.Round(d, MidpointRounding.AwayFromZero))
        End Function

        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            MyBase.OnPaint(e)
            RaiseEvent PaintEvent(Me, EventArgs.Empty)
        End Sub

        Protected Overrides Sub OnResize(ByVal e As EventArgs)
            MyBase.OnResize(e)
            Invalidate()
            RaiseEvent ResizeEvent(Me, EventArgs.Empty)
        End Sub

        Protected Overrides Sub OnClick(ByVal e As EventArgs)
            MyBase.OnClick(e)
            RaiseEvent ClickEvent(Me, EventArgs.Empty)
        End Sub

        Protected Overrides Sub OnDoubleClick(ByVal e As EventArgs)
            MyBase.OnDoubleClick(e)
            RaiseEvent DblClick(Me, EventArgs.Empty)
        End Sub

        Protected Overrides Sub OnMouseDown(ByVal e As MouseEventArgs)
            MyBase.OnMouseDown(e)
            RaiseEvent MouseDownEvent(Me, New _DLeadEvents_MouseDownEvent(ButtonOf(e), ShiftNow(), e.X, e.Y))
        End Sub

        Protected Overrides Sub OnMouseMove(ByVal e As MouseEventArgs)
            MyBase.OnMouseMove(e)
            RaiseEvent MouseMoveEvent(Me, New _DLeadEvents_MouseMoveEvent(ButtonOf(e), ShiftNow(), e.X, e.Y))
        End Sub

        Protected Overrides Sub OnMouseUp(ByVal e As MouseEventArgs)
            MyBase.OnMouseUp(e)
            RaiseEvent MouseUpEvent(Me, New _DLeadEvents_MouseUpEvent(ButtonOf(e), ShiftNow(), e.X, e.Y))
        End Sub

    End Class

End Namespace

Namespace AxLEADImgListLib

    Public Class _LEADImgListEvents_ItemSelectedEvent
        Inherits EventArgs
        Public nIndex As Integer
    End Class

    Public Class _LEADImgListEvents_ItemUnSelectedEvent
        Inherits EventArgs
        Public nIndex As Integer
    End Class

    Public Class _LEADImgListEvents_MouseDownEvent
        Inherits AxLEADLib.MouseEvent

        Public Sub New(ByVal button As Short, ByVal shift As Short, ByVal x As Single, ByVal y As Single)
            MyBase.New(button, shift, x, y)
        End Sub
    End Class

    Public Class _LEADImgListEvents_MouseMoveEvent
        Inherits AxLEADLib.MouseEvent

        Public Sub New(ByVal button As Short, ByVal shift As Short, ByVal x As Single, ByVal y As Single)
            MyBase.New(button, shift, x, y)
        End Sub
    End Class

    Public Class _LEADImgListEvents_MouseUpEvent
        Inherits AxLEADLib.MouseEvent

        Public Sub New(ByVal button As Short, ByVal shift As Short, ByVal x As Single, ByVal y As Single)
            MyBase.New(button, shift, x, y)
        End Sub
    End Class

    Public Delegate Sub _LEADImgListEvents_ItemSelectedEventHandler(ByVal sender As Object, ByVal e As _LEADImgListEvents_ItemSelectedEvent)
    Public Delegate Sub _LEADImgListEvents_ItemUnSelectedEventHandler(ByVal sender As Object, ByVal e As _LEADImgListEvents_ItemUnSelectedEvent)
    Public Delegate Sub _LEADImgListEvents_MouseDownEventHandler(ByVal sender As Object, ByVal e As _LEADImgListEvents_MouseDownEvent)
    Public Delegate Sub _LEADImgListEvents_MouseMoveEventHandler(ByVal sender As Object, ByVal e As _LEADImgListEvents_MouseMoveEvent)
    Public Delegate Sub _LEADImgListEvents_MouseUpEventHandler(ByVal sender As Object, ByVal e As _LEADImgListEvents_MouseUpEvent)

    ''' <summary>The image list.</summary>
    Public Class AxLEADImgList
        Inherits AxStandIn

        Public Event ClickEvent As EventHandler
        Public Event DblClick As EventHandler
        Public Event MouseDownEvent As _LEADImgListEvents_MouseDownEventHandler
        Public Event MouseMoveEvent As _LEADImgListEvents_MouseMoveEventHandler
        Public Event MouseUpEvent As _LEADImgListEvents_MouseUpEventHandler

        ' Raised by nothing: the list never holds an item to select or scroll to.
        Public Event ItemSelected As _LEADImgListEvents_ItemSelectedEventHandler
        Public Event ItemUnSelected As _LEADImgListEvents_ItemUnSelectedEventHandler
        Public Event Scroll As EventHandler

        Public Sub New()
            BackColor = Color.White
        End Sub

        Protected Overrides Sub OnClick(ByVal e As EventArgs)
            MyBase.OnClick(e)
            RaiseEvent ClickEvent(Me, EventArgs.Empty)
        End Sub

        Protected Overrides Sub OnDoubleClick(ByVal e As EventArgs)
            MyBase.OnDoubleClick(e)
            RaiseEvent DblClick(Me, EventArgs.Empty)
        End Sub

        Protected Overrides Sub OnMouseDown(ByVal e As MouseEventArgs)
            MyBase.OnMouseDown(e)
            RaiseEvent MouseDownEvent(Me, New _LEADImgListEvents_MouseDownEvent(AxLEADLib.ButtonOf(e), AxLEADLib.ShiftNow(), e.X, e.Y))
        End Sub

        Protected Overrides Sub OnMouseMove(ByVal e As MouseEventArgs)
            MyBase.OnMouseMove(e)
            RaiseEvent MouseMoveEvent(Me, New _LEADImgListEvents_MouseMoveEvent(AxLEADLib.ButtonOf(e), AxLEADLib.ShiftNow(), e.X, e.Y))
        End Sub

        Protected Overrides Sub OnMouseUp(ByVal e As MouseEventArgs)
            MyBase.OnMouseUp(e)
            RaiseEvent MouseUpEvent(Me, New _LEADImgListEvents_MouseUpEvent(AxLEADLib.ButtonOf(e), AxLEADLib.ShiftNow(), e.X, e.Y))
        End Sub

    End Class

End Namespace
