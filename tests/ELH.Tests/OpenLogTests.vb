''' <summary>
''' Opens logs written by WriteLog and checks what frmStorico derives from them: counts, types,
''' legend, tracks, axis scales, statistics over the whole log and over the shown span, the data
''' cursor text, scrolling, printing and exit. Most tests go through OpenLog, which copies and
''' converts the file and then redraws at Zoom 100%. One test goes through File &gt; Open and its
''' own dialog. All tests share the window and settings file set up once by Start, so the test that
''' closes the window creates a new one. Expected numbers are worked from Oven = 100 + i, Water = i
''' / 4 and Pump = i Mod 2 at sample i.
''' </summary>
Public Class OpenLogTests

    <Fact> Public Sub OpeningALogDrawsItAndGivesItsStatistics()
        OpenLog(WriteLog("three.csv", 40))

        Assert.Equal(3, dataReaded.varsCount)
        Assert.Equal(40, dataReaded.dateCount)
        Assert.Equal("AAD", dataReaded.varType)
        ' dateStep is in days, so 10 s is 10 / 86400.
        Assert.Equal(10.0 / 86400, dataReaded.dateStep, 9)
        Assert.Equal(VariableType.Discrete, Variabile(2).Type)
        ' The log has only three variables, so the fourth entry stays unused.
        Assert.False(Variabile(3).Used)
        Assert.Equal("Water", fHIS.lblLeg01.Text)
        Assert.Equal(3, fHIS.grG1.Vars.Count)
        ' There are two tracks: the analog variables go on one, and the discrete Pump goes on the
        ' other.
        Assert.Equal(2, fHIS.grG1.Tracks.Count)
        Assert.Equal(139.0, fHIS.grG1.Vars(0).StatMax)
        ' Automatic scale: 10% margin around all the variables
        Assert.Equal(Math.Round(139 + 13.9), fHIS.g01trk01scale01.DisplayMax)
        Assert.Equal(dataReaded.dateLast.ToOADate, fHIS.grG1.XDisplayMax, 9)
        Assert.Equal(dataReaded.dateFirst.ToOADate, fHIS.grG1.XDisplayMin, 9)

        fHIS.DisplayStatistic(0)
        Assert.Equal("139", fHIS.lblMax.Text)
        Assert.Equal("100", fHIS.lblMin.Text)
        ' Oven's mean over 100 to 139 is (100 + 139) / 2 = 119.5.
        Assert.Equal(Format(119.5, "0"), fHIS.lblAvrg.Text)
        Assert.Equal("139", fHIS.lblMaxVisible.Text)
    End Sub

    ' File > Open puts a margin around a log whose values are all one value.
    <Fact> Public Sub OpeningAConstantLogStillGivesTheYAxisAHeight()
        Dim file As String = WriteLog("constant.csv", 20, names:="T1;T2;T3", types:="A;A;A")
        Dim lines() As String = IO.File.ReadAllLines(file)
        For i As Integer = 3 To lines.Length - 1
            ' Keeps the date and time fields and sets all three values to 5.
            lines(i) = String.Join(";", lines(i).Split(";"c), 0, 2) & ";5;5;5"
        Next
        IO.File.WriteAllLines(file, lines)
        OpenThroughTheMenu(file)
        ' The axis runs from 5 - 1 to 5 + 1 instead of collapsing onto 5.
        Assert.Equal(6.0, fHIS.g01trk01scale01.DisplayMax)
        Assert.Equal(4.0, fHIS.g01trk01scale01.DisplayMin)
    End Sub

    ' Logic and bar variables are drawn on the on/off track, which is made for them also when
    ' no variable is discrete.
    <Fact> Public Sub LogicVariablesGetTheOnOffTrackWithoutADiscreteOne()
        OpenLog(WriteLog("logic.csv", 20, names:="Oven;Water;Valve", types:="A;A;L"))
        Assert.Equal(2, fHIS.grG1.Tracks.Count)
        ' TrackID 1 is the second of the two tracks, so Valve is not drawn with the analog
        ' variables.
        Assert.Equal(1, fHIS.grG1.Vars(2).TrackID)
    End Sub

    <Fact> Public Sub StatisticsOfTheShownSpanFollowTheTimeAxis()
        OpenLog(WriteLog("span.csv", 40))
        Dim first As Double = dataReaded.dateFirst.ToOADate
        ' Shows samples 0 to 9, which is nine steps after the first.
        fHIS.grG1.cstSetXDisplay(first, first + 9 * dataReaded.dateStep)

        fHIS.DisplayStatistic(0)
        ' The visible labels cover Oven's 100 to 109, while lblMax keeps the whole log's 139.
        Assert.Equal("109", fHIS.lblMaxVisible.Text)
        Assert.Equal("100", fHIS.lblMinVisible.Text)
        Assert.Equal("139", fHIS.lblMax.Text)

        ' -1 selects no variable, which empties both the whole-log labels and the visible-span
        ' labels.
        fHIS.DisplayStatistic(-1)
        Assert.Equal(String.Empty, fHIS.lblMax.Text)
        Assert.Equal(String.Empty, fHIS.lblAvrgVisible.Text)
    End Sub

    <Fact> Public Sub ClickingALegendLabelSelectsItsVariable()
        OpenLog(WriteLog("legend.csv", 20))
        ' A left click on the second legend label selects Water, whose largest value over 20
        ' samples is 19 / 4.
        CallPrivate(fHIS, "lblLeg_MouseDown", fHIS.lblLeg01, New MouseEventArgs(MouseButtons.Left, 1, 1, 1, 0))
        Assert.Equal(1, fHIS.selectedVar)
        Assert.Equal(Format(19 / 4, "0"), fHIS.lblMax.Text)
    End Sub

    <Theory>
    <InlineData("Version;2.10", 1, "a single sample has no interval")>
    <InlineData("Version;9.99", 20, "a newer layout")>
    <InlineData("Versione", 20, "no version")>
    <InlineData("", 20, "bad type letter")>
    <InlineData("", 20, "short data line")>
    <InlineData("", 20, "value that is not a number")>
    <InlineData("", 20, "time going back")>
    <InlineData("", 0, "missing file")>
    Public Sub FileConvertRefusesWhatItCannotRead(ByVal header As String, ByVal samples As Integer, ByVal fault As String)
        ' A 7-sample log is opened first. Its Oven maximum, 100 + 6 = 106, shows below that the
        ' refused file left it in place.
        OpenLog(WriteLog("good.csv", 7))
        Dim file As String = WriteLog("bad.csv", samples, If(header = "", "Version;2.10", header))
        Dim lines As List(Of String) = IO.File.ReadAllLines(file).ToList()
        Select Case fault
            Case "bad type letter" : lines(2) = "Type;;A;X;D"
            ' Drops the last field of sample 5's line.
            Case "short data line" : lines(8) = lines(8).Substring(0, lines(8).LastIndexOf(";"))
            Case "value that is not a number" : lines(8) = lines(8) & "x"
            ' Sample 1 gets sample 0's date and time, so the time does not advance.
            Case "time going back" : lines(4) = lines(3)
            Case "missing file" : IO.File.Delete(file)
        End Select
        ' The missing-file row is not written back, so there is no file to read.
        If IO.File.Exists(file) Then IO.File.WriteAllLines(file, lines)
        Assert.False(fHIS.FileConvert(file), fault)
        Assert.False(IO.File.Exists(Path.GetTempPath & "~tmpELdata.tmp.new"), fault)
        ' The log already open stays as it was
        Assert.Equal(7, dataReaded.dateCount)
        fHIS.DisplayStatistic(0)
        Assert.Equal("106", fHIS.lblMax.Text)
    End Sub

    <Fact> Public Sub LegendAndStatisticsPanelsAreKeptInTheSettings()
        Start()
        ' One click hides the legend panel and also leaves the data item unchecked. Both states
        ' are saved under Menu.
        fHIS.mnuStoricoLegenda.PerformClick()
        Assert.False(fHIS.pnlLegenda.Visible)
        Assert.False(fHIS.mnuStoricoData.Checked)
        CNF.ApriFile("")
        Assert.Equal("False", CNF.LeggiNodo("Menu", "mnuStoricoLegenda.Checked", ""))
        Assert.Equal("False", CNF.LeggiNodo("Menu", "mnuStoricoData.Checked", ""))

        fHIS.mnuStoricoLegenda.PerformClick()
        fHIS.mnuStoricoData.PerformClick()
        Assert.True(fHIS.pnlLegenda.Visible)
        CNF.ApriFile("")
        Assert.Equal("True", CNF.LeggiNodo("Menu", "mnuStoricoData.Checked", ""))
        ' EasyLogHis_Open is "True" while the window is open. The exit test sees it become "False"
        ' after closing.
        Assert.Equal("True", CNF.LeggiNodo("Generale", "EasyLogHis_Open", ""))
    End Sub

    <Fact> Public Sub EditingTheYAxisEndChangesTheScale()
        OpenLog(WriteLog("axis.csv", 20))
        fHIS.txtYMax.Text = "500"
        CallPrivate(fHIS, "txtMaxMin_LostFocus", fHIS.txtYMax, EventArgs.Empty)
        Assert.Equal(500.0, fHIS.g01trk01scale01.DisplayMax)

        ' A maximum below the minimum is ignored
        fHIS.txtYMax.Text = "-1000"
        CallPrivate(fHIS, "txtMaxMin_LostFocus", fHIS.txtYMax, EventArgs.Empty)
        ' LostFocus is raised twice, as for txtXMin below, so that one of the pair acts on -1000.
        CallPrivate(fHIS, "txtMaxMin_LostFocus", fHIS.txtYMax, EventArgs.Empty)
        Assert.Equal(500.0, fHIS.g01trk01scale01.DisplayMax)
    End Sub

    <Fact> Public Sub TheDataCursorShowsTheValuesAtItsTime()
        OpenLog(WriteLog("cursor.csv", 20))
        ' At sample 7 Oven is 107, Water is 7 / 4 = 1.75 and Pump is 7 Mod 2 = 1, shown as ON.
        MoveCursor(7)
        Dim t As Date = dataReaded.dateFirst.AddSeconds(70)
        Assert.Equal(gR.GetString("FTRD.strTime", ci) & " " & Format(t, Formats.f_DateShort & " " & Formats.f_TimeLong) & vbLf &
                     Format(107, historicLimits.graphFormatY) & " = Oven" & vbLf &
                     Format(1.75, historicLimits.graphFormatY) & " = Water" & vbLf & "ON = Pump", fHIS.grG1.DataCursorWindowtext)
        ' At sample 6 Pump is 0, shown as OFF.
        MoveCursor(6)
        Assert.EndsWith(vbLf & "OFF = Pump", fHIS.grG1.DataCursorWindowtext)
    End Sub

    <Fact> Public Sub ScrollingLoadsTheIntervalOfTheScrollBar()
        OpenLog(WriteLog("scroll.csv", 40))
        ' at(n) is the OA date of sample n.
        Dim at As Func(Of Integer, Double) = Function(n) dataReaded.dateFirst.AddSeconds(10 * n).ToOADate
        ' Of each pair of LostFocus calls one acts
        fHIS.txtXMin.Text = Format(Date.FromOADate(at(30)), Formats.f_DateShort & " " & Formats.f_TimeLong)
        CallPrivate(fHIS, "txtMaxMin_LostFocus", fHIS.txtXMin, EventArgs.Empty)
        CallPrivate(fHIS, "txtMaxMin_LostFocus", fHIS.txtXMin, EventArgs.Empty)
        Assert.Equal(at(30), fHIS.grG1.XDisplayMin, 9)

        Dim bar As HScrollBar = CType(fHIS.pnlGraph.Controls("sbTime"), HScrollBar)
        bar.Value = 10
        ' Value 10 moves the window start to sample 10, so Oven's statistics cover only 110 to
        ' 119.
        CallPrivate(fHIS, "sbTime_Scroll", bar, New ScrollEventArgs(ScrollEventType.EndScroll, 10))
        Assert.Equal(at(10), fHIS.grG1.XDisplayMin, 9)
        Assert.Equal(at(19), fHIS.grG1.XDisplayMax, 9)
        Assert.Equal(110.0, fHIS.grG1.Vars(0).StatMin)
        Assert.Equal(119.0, fHIS.grG1.Vars(0).StatMax)
    End Sub

    <Fact> Public Sub PrintingDrawsTheTitleTheChartAndTheLegendOnOnePage()
        OpenLog(WriteLog("print.csv", 20))
        ' Landscape A4 at 72 dots per inch, as the PDF printer's page
        Using page As New Drawing.Bitmap(842, 595)
            page.SetResolution(72, 72)
            Using g As Drawing.Graphics = Drawing.Graphics.FromImage(page)
                g.Clear(Drawing.Color.White)
                ' Page bounds are in hundredths of an inch. 1169 × 827 is A4 landscape, 11.69 by
                ' 8.27 inches, which at 72 dpi matches the 842 × 595 bitmap.
                Dim e As New Drawing.Printing.PrintPageEventArgs(g, New Drawing.Rectangle(0, 0, 1169, 827), New Drawing.Rectangle(0, 0, 1169, 827), Nothing)
                ' Set to True first, so the assertion shows the handler cleared it for a one-page
                ' print.
                e.HasMorePages = True
                CallPrivate(fHIS, "pd_PrintPage", fHIS, e)
                Assert.False(e.HasMorePages)
                Assert.False(e.Cancel)
            End Using
            ' Returns True at the first pixel in the rectangle that is not white.
            Dim inked = Function(x0 As Integer, y0 As Integer, w As Integer, h As Integer)
                            For x As Integer = x0 To x0 + w - 1
                                For y As Integer = y0 To y0 + h - 1
                                    If page.GetPixel(x, y).ToArgb <> Drawing.Color.White.ToArgb Then Return True
                                Next
                            Next
                            Return False
                        End Function
            Assert.True(inked(300, 25, 250, 30), "title")
            Assert.True(inked(80, 250, 560, 130), "chart")
            Assert.True(inked(720, 305, 40, 45), "legend names")
        End Using
    End Sub

    <Fact> Public Sub ExitAsksFirstThenClearsTheOpenFlagAndTheTempFiles()
        OpenLog(WriteLog("exit.csv", 20))
        ' "No" must keep the window, its temp file and the open flag. "Yes" must dispose the
        ' window and delete the file.
        For Each answer As String In {"No", "Yes"}
            WhenShown(Of Form)(Sub(box)
                                   For Each c As Control In box.Controls
                                       ' The message box's buttons are matched by their text, with
                                       ' the access-key "&" removed.
                                       If TypeOf c Is Button AndAlso c.Text.Replace("&", "") = answer Then CType(c, Button).PerformClick()
                                   Next
                               End Sub)
            fHIS.Close()
            Assert.Equal(answer = "Yes", fHIS.IsDisposed)
            Assert.Equal(answer = "No", IO.File.Exists(fHIS_TempName()))
            CNF.ApriFile("")
            ' CStr of a Boolean gives "True" or "False", the same text the settings store.
            Assert.Equal(CStr(answer = "No"), CNF.LeggiNodo("Generale", "EasyLogHis_Open", ""))
        Next
        Assert.False(IO.File.Exists(Path.GetTempPath & "~tmpELdata.tmp"))
        ' A new window for the other tests, as Main starts it
        fHIS = New frmStorico
        fHIS.Show()
    End Sub
End Class
