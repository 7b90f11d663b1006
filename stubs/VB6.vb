' Stand-in for the Visual Basic 6 compatibility library (Microsoft.VisualBasic.Compatibility.VB6):
' a small replacement written from the program's callers, not the library itself. It gives
' Format, GetActiveControl, SendKeys and ImageToIPicture, handing the work to Visual Basic's
' runtime and Windows Forms. Format writes dates itself, with the VB6 meaning of the date and
' time letters (m/mm next to h or s and n/nn are minutes, h/hh is 24-hour unless an AM/PM part
' is there, y is the day of the year, w/ww weekday and week, q quarter), which .NET format
' strings read otherwise.

Imports System.Globalization
Imports System.Text

Namespace Microsoft.VisualBasic.Compatibility.VB6

    Public Module Support

        Private ReadOnly NamedDates() As String = {"General Date", "Long Date", "Medium Date", "Short Date", "Long Time", "Medium Time", "Short Time"}

        ''' <summary>The text of x formatted by style; with no style, the plain text of x.</summary>
        Public Function Format(ByVal x As Object, Optional ByVal style As String = "") As String
            If x Is Nothing OrElse TypeOf x Is DBNull Then Return ""
            If style Is Nothing OrElse style = "" Then Return Strings.Format(x)

            ' Text that reads as a number or a date is formatted as one, as VB6 does.
            If TypeOf x Is String Then
                If IsNumeric(x) Then
                    x = CDbl(x)
                ElseIf IsDate(x) Then
                    x = CDate(x)
                End If
            End If

            If TypeOf x Is Date Then
                For Each named As String In NamedDates
                    If String.Equals(style.Trim(), named, StringComparison.OrdinalIgnoreCase) Then Return Strings.Format(x, style)
                Next
                Return FormatDate(CDate(x), style)
            End If
            Return Strings.Format(x, style)
        End Function

        ''' <summary>Writes d following the VB6 date/time letters of style.</summary>
        Private Function FormatDate(ByVal d As Date, ByVal style As String) As String
            Dim info As DateTimeFormatInfo = CultureInfo.CurrentCulture.DateTimeFormat
            Dim twelve As Boolean = style.IndexOf("AM/PM", StringComparison.OrdinalIgnoreCase) >= 0 OrElse style.IndexOf("A/P", StringComparison.OrdinalIgnoreCase) >= 0 OrElse style.IndexOf("AMPM", StringComparison.OrdinalIgnoreCase) >= 0
            Dim out As New StringBuilder()
            Dim lastWasHour As Boolean = False
            Dim i As Integer = 0

            Do While i < style.Length
                Dim c As Char = style(i)
                Dim lc As Char = Char.ToLowerInvariant(c)
                Dim run As Integer = 1
                Do While i + run < style.Length AndAlso Char.ToLowerInvariant(style(i + run)) = lc
                    run += 1
                Loop
                Dim hour As Boolean = False

                Select Case lc
                    Case """"c
                        Dim closing As Integer = style.IndexOf(""""c, i + 1)
                        If closing < 0 Then closing = style.Length
                        out.Append(style, i + 1, closing - i - 1)
                        i = closing + 1
                        Continue Do
                    Case "\"c
                        If i + 1 < style.Length Then out.Append(style(i + 1))
                        i += 2
                        Continue Do
                    Case "a"c
                        If String.Compare(style, i, "AM/PM", 0, 5, StringComparison.OrdinalIgnoreCase) = 0 Then
                            Dim mark As String = If(d.Hour < 12, "AM", "PM")
                            out.Append(If(style(i) = "a"c, mark.ToLowerInvariant(), mark))
                            i += 5
                        ElseIf String.Compare(style, i, "A/P", 0, 3, StringComparison.OrdinalIgnoreCase) = 0 Then
                            Dim mark As String = If(d.Hour < 12, "A", "P")
                            out.Append(If(style(i) = "a"c, mark.ToLowerInvariant(), mark))
                            i += 3
                        ElseIf String.Compare(style, i, "AMPM", 0, 4, StringComparison.OrdinalIgnoreCase) = 0 Then
                            out.Append(If(d.Hour < 12, info.AMDesignator, info.PMDesignator))
                            i += 4
                        Else
                            out.Append(c)
                            i += 1
                        End If
                        lastWasHour = False
                        Continue Do
                    Case "c"c
                        run = 1
                        out.Append(Strings.Format(d, "General Date"))
                    Case "d"c
                        run = Math.Min(run, 6)
                        Select Case run
                            Case 1 : out.Append(d.Day)
                            Case 2 : out.Append(d.Day.ToString("00"))
                            Case 3 : out.Append(info.GetAbbreviatedDayName(d.DayOfWeek))
                            Case 4 : out.Append(info.GetDayName(d.DayOfWeek))
                            Case 5 : out.Append(Strings.Format(d, "Short Date"))
                            Case 6 : out.Append(Strings.Format(d, "Long Date"))
                        End Select
                    Case "w"c
                        run = Math.Min(run, 2)
                        If run = 1 Then
                            out.Append(Weekday(d))
                        Else
                            out.Append(DatePart(DateInterval.WeekOfYear, d))
                        End If
                    Case "m"c
                        run = Math.Min(run, 4)
                        If run <= 2 AndAlso (lastWasHour OrElse NextIsSecond(style, i + run)) Then
                            out.Append(If(run = 1, d.Minute.ToString(), d.Minute.ToString("00")))
                        Else
                            Select Case run
                                Case 1 : out.Append(d.Month)
                                Case 2 : out.Append(d.Month.ToString("00"))
                                Case 3 : out.Append(info.GetAbbreviatedMonthName(d.Month))
                                Case 4 : out.Append(info.GetMonthName(d.Month))
                            End Select
                        End If
                    Case "n"c
                        run = Math.Min(run, 2)
                        out.Append(If(run = 1, d.Minute.ToString(), d.Minute.ToString("00")))
                    Case "q"c
                        run = 1
                        out.Append((d.Month - 1) \ 3 + 1)
                    Case "y"c
                        If run >= 4 Then
                            run = 4
                            out.Append(d.Year.ToString("0000"))
                        ElseIf run >= 2 Then
                            run = 2
                            out.Append((d.Year Mod 100).ToString("00"))
                        Else
                            out.Append(d.DayOfYear)
                        End If
                    Case "h"c
                        run = Math.Min(run, 2)
                        Dim h As Integer = d.Hour
                        If twelve Then
                            h = h Mod 12
                            If h = 0 Then h = 12
                        End If
                        out.Append(If(run = 1, h.ToString(), h.ToString("00")))
                        hour = True
                    Case "s"c
                        run = Math.Min(run, 2)
                        out.Append(If(run = 1, d.Second.ToString(), d.Second.ToString("00")))
                    Case "t"c
                        If run >= 5 Then
                            run = 5
                            out.Append(Strings.Format(d, "Long Time"))
                        Else
                            out.Append(style, i, run)
                        End If
                    Case "/"c
                        run = 1
                        out.Append(info.DateSeparator)
                    Case ":"c
                        run = 1
                        out.Append(info.TimeSeparator)
                    Case Else
                        run = 1
                        out.Append(c)
                        ' Separators and spaces between h and m keep m a minute.
                        If lastWasHour Then hour = True
                End Select

                If lc <> "/"c AndAlso lc <> ":"c AndAlso lc <> " "c Then lastWasHour = hour
                i += run
            Loop
            Return out.ToString()
        End Function

        ''' <summary>True when the next letter after position at (past separators) is an s.</summary>
        Private Function NextIsSecond(ByVal style As String, ByVal at As Integer) As Boolean
            Do While at < style.Length AndAlso (style(at) = ":"c OrElse style(at) = " "c)
                at += 1
            Loop
            Return at < style.Length AndAlso Char.ToLowerInvariant(style(at)) = "s"c
        End Function

        ''' <summary>The control that has the focus on the active form.</summary>
        Public Function GetActiveControl() As Control
            Return Form.ActiveForm.ActiveControl
        End Function

        ''' <summary>Sends keystrokes to the active window; Wait waits until they are handled.</summary>
        Public Sub SendKeys(ByVal keys As String, Optional ByVal Wait As Boolean = False)
            If Wait Then
                System.Windows.Forms.SendKeys.SendWait(keys)
            Else
                System.Windows.Forms.SendKeys.Send(keys)
            End If
        End Sub

        ''' <summary>A picture object (stdole.StdPicture) holding the image.</summary>
        Public Function ImageToIPicture(ByVal image As Image) As Object
            If image Is Nothing Then Return Nothing
            Return New ImagePicture(image)
        End Function

    End Module

    ''' <summary>
    ''' The picture that ImageToIPicture returns: an stdole.StdPicture holding an Image. Width and
    ''' Height are in HIMETRIC units (hundredths of a millimetre), as the interface gives them.
    ''' </summary>
    Public Class ImagePicture
        Implements stdole.StdPicture

        Private ReadOnly mImage As Image
        Private mHandle As IntPtr
        Private mPal As Integer

        Public Sub New(ByVal image As Image)
            mImage = image
        End Sub

        ''' <summary>The image held.</summary>
        Public ReadOnly Property Image() As Image
            Get
                Return mImage
            End Get
        End Property

        ''' <summary>A bitmap handle (HBITMAP) of the image, made on first use.</summary>
        Public ReadOnly Property Handle() As Integer Implements stdole.StdPicture.Handle
            Get
                If mHandle = IntPtr.Zero Then mHandle = New Bitmap(mImage).GetHbitmap()
                Return mHandle.ToInt32()
            End Get
        End Property

        Public Property hPal() As Integer Implements stdole.StdPicture.hPal
            Get
                Return mPal
            End Get
            Set(ByVal value As Integer)
                mPal = value
            End Set
        End Property

        ''' <summary>1: a bitmap picture.</summary>
        Public ReadOnly Property Type() As Short Implements stdole.StdPicture.Type
            Get
                Return 1
            End Get
        End Property

        Public ReadOnly Property Width() As Integer Implements stdole.StdPicture.Width
            Get
                Return CInt(Math.Round(mImage.Width * 2540.0 / mImage.HorizontalResolution))
            End Get
        End Property

        Public ReadOnly Property Height() As Integer Implements stdole.StdPicture.Height
            Get
                Return CInt(Math.Round(mImage.Height * 2540.0 / mImage.VerticalResolution))
            End Get
        End Property

        ''' <summary>
        ''' Draws the part of the image given in HIMETRIC (xSrc, ySrc, cxSrc, cySrc) into the
        ''' rectangle x, y, cx, cy (pixels) of the device context hdc.
        ''' </summary>
        Public Sub Render(ByVal hdc As Integer, ByVal x As Integer, ByVal y As Integer, ByVal cx As Integer, ByVal cy As Integer, ByVal xSrc As Integer, ByVal ySrc As Integer, ByVal cxSrc As Integer, ByVal cySrc As Integer, ByVal prcWBounds As IntPtr) Implements stdole.StdPicture.Render
            Dim sx As Single = mImage.HorizontalResolution / 2540.0F
            Dim sy As Single = mImage.VerticalResolution / 2540.0F
            Using g As Graphics = Graphics.FromHdc(New IntPtr(hdc))
                g.DrawImage(mImage, New Rectangle(x, y, cx, cy), xSrc * sx, ySrc * sy, cxSrc * sx, cySrc * sy, GraphicsUnit.Pixel)
            End Using
        End Sub

    End Class

End Namespace
