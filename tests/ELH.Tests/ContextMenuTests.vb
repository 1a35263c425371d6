Imports System.Drawing

' The chart's context menu, Options > Add and the dialogs they open, driven through the menu
' items and the dialogs' own controls.
Public Class ContextMenuTests
    Implements IDisposable

    ''' <summary>
    ''' historicLimits as it stood after Start. Dispose assigns it back to historicLimits, so axis
    ''' limits set by one test are not what the next test starts from.
    ''' </summary>
    Private ReadOnly limits As graphLimits

    Public Sub New()
        ' Start does its setup only on its first call, so every test class shares one window and
        ' one settings file.
        Start()
        limits = historicLimits
    End Sub

    ' No choice of variables is left behind: the next log opened shows its first twelve.
    Public Sub Dispose() Implements IDisposable.Dispose
        historicLimits = limits
        For i As Integer = 0 To Variabile.Length - 1
            Variabile(i).Used = False
        Next
        dataReaded.varName = Nothing
        fHIS.selectedVar = -1
    End Sub

    <Fact> Public Sub AddShowsTheChosenVariablesInTheirStylesAlsoAfterReopening()
        ' WriteLog's defaults give Oven = 100 + i, Water = i / 4 and Pump = i Mod 2 at sample i,
        ' with samples ten seconds apart.
        Dim file As String = WriteLog("add.csv", 30)
        OpenLog(file)
        ' Water goes back to the list of those available, Pump gets another colour and width
        WhenShown(Of frmTrendOpt)(Sub(f)
                                      ' Nodes(0) holds the variables in use: Oven, Water, Pump.
                                      ' Its child 1 is Water.
                                      f.twParamsAdded.SelectedNode = f.twParamsAdded.Nodes(0).Nodes(1)
                                      f.btRemove.PerformClick()
                                      ' With Water removed the list reads Oven, Pump, so the same
                                      ' index now selects Pump.
                                      f.twParamsAdded.SelectedNode = f.twParamsAdded.Nodes(0).Nodes(1)
                                      f.btModifica.PerformClick()
                                      f.lblEs.BackColor = Color.Orange
                                      ' Index 2 gives the width 3 asserted below. The Modify test
                                      ' pairs index 1 with width 2.
                                      f.cbThick.SelectedIndex = 2
                                      f.btOk_02.PerformClick()
                                      f.btOk.PerformClick()
                                  End Sub)
        ' The handler set up above runs on a timer tick while the dialog opened by this click is
        ' modal. The click therefore returns only after the dialog has been driven and closed.
        fHIS.mnuStoricoAdd.PerformClick()

        ' The second pass reopens the file. The chosen variables and their styles must come back
        ' from what was stored, not from the chart the first pass left.
        For Each reopen As Boolean In {False, True}
            If reopen Then OpenLog(file)
            Assert.Equal(2, fHIS.grG1.Vars.Count)
            Assert.Equal("Oven", fHIS.lblLeg00.Text)
            Assert.Equal("Pump", fHIS.lblLeg01.Text)
            ' Colours are compared by ToArgb because Color equality also checks whether a colour
            ' was built from a name, and a colour read back need not keep that.
            Assert.Equal(Color.Orange.ToArgb, fHIS.grG1.Vars(1).LineColor.ToArgb)
            Assert.Equal(Color.Orange.ToArgb, fHIS.lblLeg01.ForeColor.ToArgb)
            Assert.Equal(3, fHIS.grG1.Vars(1).LineWidth)
            ' Pump's own values (0 and 1) are drawn, not Water's
            Assert.Equal(1.0, fHIS.grG1.Vars(1).StatMax)
        Next
    End Sub

    <Fact> Public Sub ModifyRestylesTheSelectedVariable()
        OpenLog(WriteLog("modify.csv", 20))
        ' A right-button MouseDown on the third legend label selects variable 2, Pump, which the
        ' Modify item then restyles.
        CallPrivate(fHIS, "lblLeg_MouseDown", fHIS.lblLeg02, New MouseEventArgs(MouseButtons.Right, 1, 1, 1, 0))
        WhenShown(Of frmTrendOpt)(Sub(f)
                                      f.lblEs.BackColor = Color.Teal
                                      f.cbThick.SelectedIndex = 1
                                      f.btOk_01.PerformClick()
                                  End Sub)
        fHIS.mnuModify.PerformClick()

        Assert.Equal(Color.Teal.ToArgb, fHIS.grG1.Vars(2).LineColor.ToArgb)
        Assert.Equal(2, fHIS.grG1.Vars(2).LineWidth)
        Assert.Equal(Color.Teal.ToArgb, fHIS.lblLeg02.ForeColor.ToArgb)
        ' Reloading the settings file shows that the colour was written there, by name, under the
        ' key for variable 02.
        CNF.ApriFile("")
        Assert.Equal("Teal", CNF.LeggiNodo("Trend", "LineColor_02", ""))
    End Sub

    <Fact> Public Sub AxisYAppliesTheDialogOnOkOnly()
        OpenLog(WriteLog("axis-y.csv", 40))
        ' Variable 0 is Oven. Its largest value over 40 samples is 100 + 39 = 139, which lblMax
        ' must show in the new format.
        fHIS.selectedVar = 0
        WhenShown(Of frmGraphSetting)(Sub(f)
                                          f.cbFormatY.SelectedItem = "0.0"
                                          f.txtMaxY.Text = "50"
                                          ' LostFocus is raised by hand because the form never
                                          ' gets focus. It is the handler that takes in the typed
                                          ' value.
                                          CallPrivate(f, "txt_Y_LostFocus", f.txtMaxY, EventArgs.Empty)
                                          f.txtMinY.Text = "0"
                                          CallPrivate(f, "txt_Y_LostFocus", f.txtMinY, EventArgs.Empty)
                                          f.btOk.PerformClick()
                                      End Sub)
        fHIS.mnuTrendAxisY.PerformClick()
        Assert.Equal(50.0, fHIS.g01trk01scale01.DisplayMax)
        Assert.Equal(0.0, fHIS.g01trk01scale01.DisplayMin)
        Assert.Equal("0.0", fHIS.g01trk01scale01.LabelFormat)
        Assert.Equal(Format(139, "0.0"), fHIS.lblMax.Text)

        WhenShown(Of frmGraphSetting)(Sub(f)
                                          f.txtMaxY.Text = "20"
                                          CallPrivate(f, "txt_Y_LostFocus", f.txtMaxY, EventArgs.Empty)
                                          ' Cancel after editing the maximum to 20 must leave both
                                          ' the axis and historicLimits at the 50 set by the first
                                          ' dialog.
                                          f.btCancel.PerformClick()
                                      End Sub)
        fHIS.mnuTrendAxisY.PerformClick()
        Assert.Equal(50.0, fHIS.g01trk01scale01.DisplayMax)
        Assert.Equal(50.0, historicLimits.graphMaxVisY)
    End Sub

    ' Limits: a maximum is taken unless it is below the minimum, and cut to what the format can
    ' show. Format: more decimals narrow that range.
    <Theory>
    <InlineData("50", "0", 50.0)>
    <InlineData("-5", "0", 100.0)>
    <InlineData("12000", "0", 9999.0)>
    <InlineData("", "0.00", 99.99)>
    Public Sub GraphSettingKeepsTheMaximumInRange(ByVal max As String, ByVal format As String, ByVal expected As Double)
        ' Every row starts from format "0" and the range 0 to 100, so each expected value follows
        ' from the row alone.
        With historicLimits
            .graphFormatY = "0"
            .graphMaxY = 100 : .graphMaxVisY = 100
            .graphMinY = 0 : .graphMinVisY = 0
        End With
        Dim f As New frmGraphSetting
        f.Show()
        f.cbFormatY.SelectedItem = format
        ' With no maximum typed, the 100 already there is cut only by the format. With "0.00" it
        ' becomes 99.99.
        If max <> "" Then
            ' "-5" is below the minimum 0, so the box keeps 100. "12000" is more than format "0"
            ' allows here, so it becomes 9999.
            f.txtMaxY.Text = max
            CallPrivate(f, "txt_Y_LostFocus", f.txtMaxY, EventArgs.Empty)
        End If
        ' Format(expected, format) is the text the box must hold, for example "99.99" in the last
        ' row.
        Assert.Equal(Microsoft.VisualBasic.Format(expected, format), f.txtMaxY.Text)
        f.btOk.PerformClick()
        Assert.Equal(expected, historicLimits.graphMaxVisY)
        Assert.Equal(expected, historicLimits.graphMaxY)
        Assert.Equal(format, historicLimits.graphFormatY)
    End Sub

    ' The minimum and the maximum being edited are checked against each other.
    <Fact> Public Sub GraphSettingKeepsTheMinimumBelowTheMaximum()
        With historicLimits
            .graphFormatY = "0"
            .graphMaxY = 100 : .graphMaxVisY = 100
            .graphMinY = 0 : .graphMinVisY = 0
        End With
        Using f As New frmGraphSetting
            f.Show()
            Dim enter = Sub(box As TextBox, value As String)
                            box.Text = value
                            CallPrivate(f, "txt_Y_LostFocus", box, EventArgs.Empty)
                        End Sub
            ' The minimum 60 is accepted. A maximum of 50 would fall below it, so the box goes
            ' back to 100.
            enter(f.txtMinY, "60")
            enter(f.txtMaxY, "50")
            Assert.Equal("100", f.txtMaxY.Text)
            enter(f.txtMaxY, "70")
            ' Against a maximum of 70, a minimum of 80 is refused and 60 stays.
            enter(f.txtMinY, "80")
            Assert.Equal("60", f.txtMinY.Text)
        End Using
    End Sub

    ' With only discrete variables the band window has no variable to list, and still follows
    ' the cursor.
    <Fact> Public Sub BandOpensWithOnlyDiscreteVariables()
        OpenLog(WriteLog("band-d.csv", 20, names:="Door;Fan;Valve", types:="D;D;D"))
        fHIS.mnuXBand.PerformClick()
        ' The band window is reached only through the private field fBAND.
        Dim band As frmBand = CType(GetPrivate(fHIS, "fBAND"), frmBand)
        Assert.True(band.Visible)
        MoveCursor(3)
        MoveCursor(8)
        ' Sample 8 lies 80 s after dateFirst, shown in the chart's X label format.
        Assert.Equal(Format(dataReaded.dateFirst.AddSeconds(80), fHIS.grG1.XLabelFormat), band.lblStopTime.Text)
        fHIS.mnuXBand.PerformClick()
    End Sub

    ' Water is made discrete, so the band window's combo lists Oven and Pump.
    <Fact> Public Sub BandMeasuresBetweenTheCursorPositions()
        Dim file As String = WriteLog("band.csv", 40)
        Dim lines() As String = IO.File.ReadAllLines(file)
        ' Lines(2) is the Type line, after the version line and the names line. It makes Water
        ' discrete and leaves Pump analog.
        lines(2) = "Type;;A;D;A"
        IO.File.WriteAllLines(file, lines)
        OpenLog(file)
        historicLimits.graphFormatY = "0.00"

        fHIS.mnuXBand.PerformClick()
        Dim band As frmBand = CType(GetPrivate(fHIS, "fBAND"), frmBand)
        Assert.True(fHIS.mnuXBand.Checked)
        Assert.True(band.Visible)

        ' The first move creates the band with no width yet
        MoveCursor(3)
        ' Oven at sample 3 is 100 + 3 = 103.
        Assert.Equal(Format(103, "0.00"), band.lblStartBand.Text)
        Assert.Equal("---", band.lblDifferenceTime.Text)
        Assert.Equal("---", band.lblGradient.Text)

        MoveCursor(8)
        ' At sample 8 Oven is 108. The difference is 108 - 103 = 5 over 50 s, which is 50 / 86400
        ' of a day as an OA date. The gradient is 5 / 50 = 0.1 per second.
        Assert.Equal(Format(108, "0.00"), band.lblStopBand.Text)
        Assert.Equal(Format(5, "0.00"), band.lblDifference.Text)
        Assert.Equal(Format(Date.FromOADate(50 / 86400), Formats.f_TimeLong), band.lblDifferenceTime.Text)
        Assert.Equal(Format(0.1, "0.00"), band.lblGradient.Text)
        Assert.True(fHIS.g01bi01.StartValue < fHIS.g01bi01.StopValue)

        ' The combo lists only Oven and Pump, so index 1 is Pump.
        band.cbParameters.SelectedIndex = 1
        Assert.Equal("Pump", band.cbParameters.Text)
        ' Pump is 3 Mod 2 = 1 at sample 3 and 8 Mod 2 = 0 at sample 8. That gives a difference of
        ' -1 and a gradient of -1 / 50 = -0.02.
        Assert.Equal(Format(1, "0.00"), band.lblStartBand.Text)
        Assert.Equal(Format(-1, "0.00"), band.lblDifference.Text)
        Assert.Equal(Format(-0.02, "0.00"), band.lblGradient.Text)
        band.btCopy.PerformClick()
        Assert.Contains("Pump:", Clipboard.GetText())
        Assert.Contains(band.lblGradient.Text, Clipboard.GetText())

        ' Turning the band off must also reset bandAction and take g01bi01 off the chart.
        fHIS.mnuXBand.PerformClick()
        Assert.False(fHIS.mnuXBand.Checked)
        Assert.False(band.Visible)
        Assert.Equal(0, CInt(GetPrivate(fHIS, "bandAction")))
        Assert.DoesNotContain(fHIS.g01bi01, fHIS.grG1.XBands)
    End Sub

    <Fact> Public Sub VisibleStatisticAndGridActOnTheChart()
        OpenLog(WriteLog("vsg.csv", 40))
        ' Variable 1 is Water. Over 40 samples its largest value is 39 / 4 = 9.75, shown with
        ' format "0".
        fHIS.selectedVar = 1
        fHIS.CancellaStatistiche()
        fHIS.mnuStatistic.PerformClick()
        Assert.Equal(Format(39 / 4, "0"), fHIS.lblMax.Text)

        fHIS.mnuVisible.PerformClick()
        ' mnuCont_Popup sets the items' check marks from the chart, as opening the menu would.
        CallPrivate(fHIS, "mnuCont_Popup", fHIS.mnuCont, EventArgs.Empty)
        Assert.False(fHIS.grG1.Vars(1).Visible)
        Assert.False(fHIS.mnuVisible.Checked)
        fHIS.mnuVisible.PerformClick()
        Assert.True(fHIS.grG1.Vars(1).Visible)
        Assert.True(fHIS.mnuVisible.Checked)

        fHIS.mnuGrid.PerformClick()
        Assert.True(fHIS.grG1.GridVisible)
        Assert.True(fHIS.mnuGrid.Checked)
        fHIS.mnuGrid.PerformClick()
        Assert.False(fHIS.grG1.GridVisible)
        Assert.False(fHIS.mnuGrid.Checked)
    End Sub

    <Theory>
    <InlineData("mnuVisible")>
    <InlineData("mnuStatistic")>
    <InlineData("mnuModify")>
    Public Sub ItemsForAVariableDoNothingWithoutOne(ByVal item As String)
        OpenLog(WriteLog("none.csv", 20))
        ' Oven's statistics are shown first: lblMax holds 100 + 19 = 119 for 20 samples, and it
        ' must still hold that after the click.
        fHIS.DisplayStatistic(0)
        Dim menu As MenuItem = fHIS.mnuModify
        If item = "mnuVisible" Then menu = fHIS.mnuVisible
        If item = "mnuStatistic" Then menu = fHIS.mnuStatistic
        Dim opened As Boolean
        ' Leaving the Using block disposes the timer, so it cannot drive a dialog that a later
        ' test opens.
        Using WhenShown(Of frmTrendOpt)(Sub(f) opened = True)
            menu.PerformClick()
        End Using

        Assert.False(opened)
        Assert.Equal("119", fHIS.lblMax.Text)
        Assert.True(fHIS.grG1.Vars.TrueForAll(Function(v) v.Visible))
        CallPrivate(fHIS, "mnuCont_Popup", fHIS.mnuCont, EventArgs.Empty)
        Assert.False(fHIS.mnuVisible.Checked)
    End Sub
End Class
