Option Strict Off
Imports System.Reflection

''' <summary>
''' The view window (StdVis, opened as "StdLook") and the StdWeb window, opened by scripts.
''' </summary>
Public Class ViewTests

    ''' <summary>
    ''' The Open prefix creates a mep named Look from the StdLook template, and its trailing space
    ''' lets test scripts be appended directly.
    ''' </summary>
    Private Const Open As String = "-1 Mep.!Mep 'Look' with 'StdLook' Mep.Start "

    Private Shared Function Look() As Robot.StdVis
        ' MepFormed is read on the UI thread, and the cast throws if the Look form is not a
        ' StdVis.
        Return OnUi(Function() CType(Program.Fire.MepFormed("Look"), Robot.StdVis))
    End Function

    ''' <summary>A click on the view, as the control gets it from the mouse.</summary>
    Private Shared Sub Click(ByVal view As Control)
        ' OnClick is protected, so reflection raises the click with no real mouse event; handlers
        ' still read Cursor.Position for the place of the click.
        GetType(Control).GetMethod("OnClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(view, {EventArgs.Empty})
    End Sub

    <Fact>
    Public Sub LookReportsMaskedClicksOnItsViewThroughThePump()
        Dim f As Robot.Fire = Program.Fire
        ' Traced: this sizes and shows the form, names its view control pic, sets a click mask,
        ' clears Clicked, and makes Decode route a Click on pic to a script that stores into
        ' Clicked.
        Results(Open & "100 50 300 280 Vid.DimForm true Mep.Seen 'pic' Vu.IdControl 1 0 Vu.Mask '' !Clicked 'pic|^Click|_App.EvMep !Clicked' Mep.Decode")
        Dim v As Robot.StdVis = Look()
        ' Mep.Seen shows the form, but the view control stays hidden until Vid.Show.
        Assert.False(OnUi(Function() v.VU.Visible))
        Results("true Vid.Show")
        Assert.True(OnUi(Function() v.Visible And v.VU.Visible))

        ' The click and the cursor point are taken in one UI call, so the expected coordinates
        ' match those the handler saw.
        Dim at As Drawing.Point = OnUi(Function()
                                            Click(v.VU)
                                            Return v.PointToClient(Cursor.Position)
                                        End Function)
        ' The click reaches the engine through the pump rather than during OnClick, so the value
        ' appears only after waiting.
        Assert.True(WaitFor(Function() f.GetValue("Clicked") <> ""))
        Assert.Equal(CStr(v.MepId), f.GetValue("Clicked"))
        Dim loc As Robot.StdVis.MouReport = Robot.Deploy.LastLoc
        Assert.Equal({"Click", "pic", "0", "0", "0", CStr(at.X), CStr(at.Y), ""},
                     {loc.MouOwner, loc.MouTag, CStr(loc.MouBut), CStr(loc.MouSel), CStr(loc.MouShift), CStr(loc.MouX), CStr(loc.MouY), Robot.Deploy.ViewerLoc})

        ' With the mask cleared, a click must queue nothing for the engine.
        Results("0 0 Vu.Mask '' !Clicked")
        Assert.Equal(0, OnUi(Function()
                                 Click(v.VU)
                                 Return Robot.MepDist.MepStack.Count
                             End Function))

        ' A move over the image list queues its button for the engine.
        Results("2097152 0 Vu.Mask")
        ' The newest queued entry sits at index Count, and a left-button move over VLST queues it
        ' as 1 'Move'.
        Assert.StartsWith("1 'Move' ", OnUi(Function()
                                                GetType(Control).GetMethod("OnMouseMove", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(v.VLST, {New MouseEventArgs(MouseButtons.Left, 0, 4, 4, 0)})
                                                Return CStr(Robot.MepDist.MepStack.Idx(Robot.MepDist.MepStack.Count))
                                            End Function))
        ' The queue is drained before closing so that later tests start with nothing pending.
        Assert.True(MepTests.Drained())
        Results("'Look' Mep.End 'pic' Mep./")
        Assert.True(OnUi(Function() v.IsDisposed))
    End Sub

    <Fact>
    Public Sub LookHubConvertsColoursKeepsErrorsPlaysKeysAndSavesPages()
        Dim dir As String = Folder()
        Results(Open)
        Dim v As Robot.StdVis = Look()
        Try
            ' Colours pack as red + 256 × green + 65536 × blue, so 1 2 3 gives 1 + 512 + 196608 =
            ' 197121, and unpacking gives 1 2 3 again.
            Assert.Equal({"1", "2", "3", "197121"}, Results("197121 Vu.ColorRgb 1 2 3 Vu.RgbColor"))
            ' Hue 30 at full saturation and value is red 255, green 128 and blue 0, and 255 + 128
            ' × 256 = 33023; converting 33023 back gives 30 255 255.
            Assert.Equal({"33023", "30", "255", "255"}, Results("30 255 255 Vid.HsvRgb 33023 Vid.RgbHsv"))

            Assert.Equal({"-13"}, Results("Vid.Fault Vid.Result"))
            ' A failed verb keeps its number for every Result read, but its error text is given
            ' only once; later reads give * and Result gives 0.
            Assert.Equal({"-13", "-13, Stack is empty <Stacker> ...", "*", "0"}, Results("Vu.TwainNext Vid.Result Vid.Error Vid.Error Vid.Result"))
            ' With Vid.Fault set to true, the same failure stops the run instead of being kept for
            ' Result.
            Assert.False(Runs("true Vid.Fault Vu.TwainNext"))
            Assert.Equal({"*"}, Results("false Vid.Fault Vid.Error"))

            Results("'Look' viewer")
            Results("'001|002|' Vu.Keys")
            ' Vu.Keys plays the keys on TwainTimer at 100 ms; once they are played the timer stops
            ' and its interval returns to 200.
            Assert.Equal(100, OnUi(Function() v.TwainTimer.Interval))
            Assert.True(WaitFor(Function() Not v.TwainTimer.Enabled))
            Assert.Equal(200, OnUi(Function() v.TwainTimer.Interval))

            ' TwainRoot sets the file name prefix and TwainNext the next page number, so the two
            ' parses save Page4 and then Page5 as bitmaps, which begin with BM.
            Results("'" & dir & "Page' Vu.TwainRoot 4 Vu.TwainNext")
            OnUi(Sub() v.TwainPageParse())
            OnUi(Sub() v.TwainPageParse())
            Assert.Equal("BM", IO.File.ReadAllText(dir & "Page4.bmp").Substring(0, 2))
            Assert.True(IO.File.Exists(dir & "Page5.bmp"))
        Finally
            ' Clearing the viewer and closing Look in Finally keeps a failed check from leaving
            ' the window open for later tests.
            Results("'' viewer 'Look' Mep.End")
        End Try
    End Sub

    <Fact>
    Public Sub WebOpensShowsHidesAndCloses()
        ' Web._VisibleF is false before Mep.Seen and true after it, and setting Web.!VisibleF
        ' hides or shows the window in turn.
        Assert.Equal({"False", "True", "False", "True"}, Results("-1 Mep.!Mep 'Web' with 'StdWeb' Mep.Start Web._VisibleF true Mep.Seen Web._VisibleF false Web.!VisibleF Web._VisibleF true Web.!VisibleF Web._VisibleF"))
        Dim w As Form = OnUi(Function() Program.Fire.MepFormed("Web"))
        Results("'Web' Mep.End")
        Assert.True(OnUi(Function() w.IsDisposed))
        ' After Mep.End, the Web verbs have no window to act on, so the run fails.
        Assert.False(Runs("Web._VisibleF"))
    End Sub

End Class
