' Stand-in for the LEAD imaging ActiveX controls (namespaces AxLEADLib and AxLEADImgListLib) that
' StdVis hosts as VU, VUALT (image views) and VLST, VLSTALT (image lists). It is not the maker's
' controls: it is a small replacement written from StdVis's calls and event handlers, drawing with
' Windows Forms and System.Drawing.
'
' AxLEAD shows its image: a bitmap the size of the control, blank (the back colour) until drawn on,
' kept when the control grows or shrinks. It raises ClickEvent, DblClick, MouseDownEvent,
' MouseMoveEvent, MouseUpEvent, PaintEvent and ResizeEvent from its own click, double-click, mouse,
' paint and resize. Save writes the image to a file. RGBfromHSV and HSV_HfromRGB / HSV_SfromRGB /
' HSV_VfromRGB convert colours with these ranges: hue 0 to 359 degrees (0 red, 120 green, 240
' blue; RGBfromHSV takes any hue and wraps it), saturation and value 0 to 255 (like a colour
' byte). An OLE colour holds red in the low byte, then green, then blue.
' AxLEADImgList shows the images of Items, one square cell each down the control, with a scroll
' bar; a click on an item selects it (ItemUnSelected for the one selected before, then
' ItemSelected; indexes count from 0), and the bar's moves raise Scroll.
' Mouse events give button 1 left, 2 right, 4 middle, shift 1 Shift, 2 Ctrl, 4 Alt (sums when
' several), x and y in pixels of the control.
' Events that stand for work no member here does (scanner pages and files, animation, zooming,
' pan window, progress, ready state, paint notification, regions, rubber band, the view's own
' scrolling) are declared and raised by nothing. No unlock key is asked for or needed.

Imports System.Collections.ObjectModel
Imports System.Collections.Specialized
Imports System.ComponentModel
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

        Private mImage As Bitmap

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
        ''' The shown image, remade at the control's size when that changed: the old image is kept
        ''' at the top left, new room gets the back colour. Nothing while the control has no area.
        ''' </summary>
        Private Function Shown() As Bitmap
            If ClientSize.Width < 1 Or ClientSize.Height < 1 Then Return Nothing
            If mImage Is Nothing OrElse mImage.Size <> ClientSize Then
                Dim fresh As New Bitmap(ClientSize.Width, ClientSize.Height)
                Using g As Graphics = Graphics.FromImage(fresh)
                    g.Clear(BackColor)
                    If mImage IsNot Nothing Then g.DrawImageUnscaled(mImage, 0, 0)
                End Using
                If mImage IsNot Nothing Then mImage.Dispose()
                mImage = fresh
            End If
            Return mImage
        End Function

        ''' <summary>
        ''' Writes the shown image to file. format 6 is a Windows bitmap (.bmp), the one format
        ''' asked for; bits 24 writes full colour, bits 8 256 colours (3 bits red, 3 green, 2 blue,
        ''' each colour to the nearest). quality and multipage mean nothing for a one-page bitmap.
        ''' </summary>
        Public Sub Save(ByVal file As String, ByVal format As Integer, ByVal bits As Integer, ByVal quality As Integer, ByVal multipage As Integer)
            If format <> 6 Then Throw New ArgumentException("File format " & format & " is not supported", "format")
            If bits <> 8 And bits <> 24 Then Throw New ArgumentException(bits & " bits per pixel are not supported", "bits")
            Dim img As Bitmap = Shown()
            If img Is Nothing Then Throw New InvalidOperationException("The view has no image")

            Dim w As Integer = img.Width
            Dim h As Integer = img.Height
            Dim stride As Integer = ((w * bits + 31) \ 32) * 4
            Dim colours As Integer = If(bits = 8, 256, 0)
            Dim offset As Integer = 14 + 40 + colours * 4

            Using out As New BinaryWriter(System.IO.File.Create(file))
                ' File header, then the 40-byte info header; rows are stored bottom-up.
                out.Write(CByte(66))
                out.Write(CByte(77))
                out.Write(offset + stride * h)
                out.Write(0)
                out.Write(offset)
                out.Write(40)
                out.Write(w)
                out.Write(h)
                out.Write(CShort(1))
                out.Write(CShort(bits))
                out.Write(0)
                out.Write(stride * h)
                out.Write(2835)
                out.Write(2835)
                out.Write(colours)
                out.Write(0)
                For i As Integer = 0 To colours - 1
                    out.Write(CByte(((i And 3) * 255) \ 3))
                    out.Write(CByte((((i >> 2) And 7) * 255) \ 7))
                    out.Write(CByte((((i >> 5) And 7) * 255) \ 7))
                    out.Write(CByte(0))
                Next i
                Dim row(stride - 1) As Byte
                For y As Integer = h - 1 To 0 Step -1
                    For x As Integer = 0 To w - 1
                        Dim c As Color = img.GetPixel(x, y)
                        If bits = 8 Then
                            row(x) = CByte((((c.R * 7 + 127) \ 255) << 5) Or (((c.G * 7 + 127) \ 255) << 2) Or ((c.B * 3 + 127) \ 255))
                        Else
                            row(x * 3) = c.B
                            row(x * 3 + 1) = c.G
                            row(x * 3 + 2) = c.R
                        End If
                    Next x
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
            Dim img As Bitmap = Shown()
            If img IsNot Nothing Then e.Graphics.DrawImageUnscaled(img, 0, 0)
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

        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            If disposing AndAlso mImage IsNot Nothing Then
                mImage.Dispose()
                mImage = Nothing
            End If
            MyBase.Dispose(disposing)
        End Sub

    End Class

End Namespace

Namespace AxLEADImgListLib

    Public Class _LEADImgListEvents_ItemSelectedEvent
        Inherits EventArgs
        Public nIndex As Integer

        Public Sub New(ByVal nIndex As Integer)
            Me.nIndex = nIndex
        End Sub
    End Class

    Public Class _LEADImgListEvents_ItemUnSelectedEvent
        Inherits EventArgs
        Public nIndex As Integer

        Public Sub New(ByVal nIndex As Integer)
            Me.nIndex = nIndex
        End Sub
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
        Public Event ItemSelected As _LEADImgListEvents_ItemSelectedEventHandler
        Public Event ItemUnSelected As _LEADImgListEvents_ItemUnSelectedEventHandler
        Public Event MouseDownEvent As _LEADImgListEvents_MouseDownEventHandler
        Public Event MouseMoveEvent As _LEADImgListEvents_MouseMoveEventHandler
        Public Event MouseUpEvent As _LEADImgListEvents_MouseUpEventHandler
        Public Event Scroll As EventHandler

        ''' <summary>The images listed, top to bottom.</summary>
        Public ReadOnly Items As New ObservableCollection(Of Image)

        Private WithEvents Bar As New VScrollBar
        Private mChosen As Integer = -1

        Public Sub New()
            SetStyle(ControlStyles.UserPaint Or ControlStyles.AllPaintingInWmPaint Or ControlStyles.OptimizedDoubleBuffer, True)
            BackColor = Color.White
            Bar.Dock = DockStyle.Right
            Bar.Enabled = False
            Controls.Add(Bar)
            AddHandler Items.CollectionChanged, AddressOf ItemsChanged
        End Sub


        ''' <summary>Side of an item's square cell: the width left of the scroll bar.</summary>
        Private Function Side() As Integer
            Return Math.Max(1, ClientSize.Width - Bar.Width)
        End Function

        ''' <summary>The bar scrolls only when the items are taller than the control.</summary>
        Private Sub Relayout()
            Dim total As Integer = Items.Count * Side()
            Dim view As Integer = Math.Max(1, ClientSize.Height)
            If total > view Then
                Bar.Maximum = total - 1
                Bar.LargeChange = view
                Bar.SmallChange = Side()
                If Bar.Value > total - view Then Bar.Value = total - view
                Bar.Enabled = True
            Else
                Bar.Value = 0
                Bar.Enabled = False
            End If
            Invalidate()
        End Sub

        Private Sub ItemsChanged(ByVal sender As Object, ByVal e As NotifyCollectionChangedEventArgs)
            If mChosen >= Items.Count Then mChosen = -1
            Relayout()
        End Sub

        Private Sub Bar_ValueChanged(ByVal sender As Object, ByVal e As EventArgs) Handles Bar.ValueChanged
            Invalidate()
            RaiseEvent Scroll(Me, EventArgs.Empty)
        End Sub

        Protected Overrides Sub OnResize(ByVal e As EventArgs)
            MyBase.OnResize(e)
            Relayout()
        End Sub

        ''' <summary>Each image fitted in its cell, keeping its shape; the selected cell framed.</summary>
        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            Dim cell As Integer = Side()
            For i As Integer = 0 To Items.Count - 1
                Dim top As Integer = i * cell - Bar.Value
                If top + cell > 0 And top < ClientSize.Height Then
                    Dim img As Image = Items(i)
                    If img IsNot Nothing AndAlso img.Width > 0 AndAlso img.Height > 0 Then
                        Dim room As Integer = Math.Max(1, cell - 6)
                        Dim scale As Double = Math.Min(room / img.Width, room / img.Height)
                        Dim w As Integer = Math.Max(1, CInt(img.Width * scale))
                        Dim h As Integer = Math.Max(1, CInt(img.Height * scale))
                        e.Graphics.DrawImage(img, (cell - w) \ 2, top + (cell - h) \ 2, w, h)
                    End If
                    If i = mChosen Then
                        Using pen As New Pen(SystemColors.Highlight, 2)
                            e.Graphics.DrawRectangle(pen, 1, top + 1, cell - 2, cell - 2)
                        End Using
                    End If
                End If
            Next i
            MyBase.OnPaint(e)
        End Sub

        ''' <summary>A click on an item other than the selected one selects it.</summary>
        Protected Overrides Sub OnMouseClick(ByVal e As MouseEventArgs)
            MyBase.OnMouseClick(e)
            Dim index As Integer = (e.Y + Bar.Value) \ Side()
            If e.Y < 0 Or index >= Items.Count Or index = mChosen Then Exit Sub
            Dim before As Integer = mChosen
            mChosen = index
            Invalidate()
            If before >= 0 Then RaiseEvent ItemUnSelected(Me, New _LEADImgListEvents_ItemUnSelectedEvent(before))
            RaiseEvent ItemSelected(Me, New _LEADImgListEvents_ItemSelectedEvent(index))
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
