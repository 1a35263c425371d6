' Shows a measurement band between two cursor positions on the historic chart of fHIS. For the
' variable chosen in the combo, it displays the value at the start mark and the stop mark, their
' difference, the elapsed time and the change per second. DataUpdating is the entry point: the
' startBand and stopBand cases copy every variable's cursor value into one row of Values and the x
' position into Times, so changing the combo only re-reads stored rows. Load must size Values
' before any capture, and the combo lists only non-discrete variables, which SelectedColumn maps
' back to columns of Values.
Imports ELH.Main

Public Class frmBand

    ''' <summary>
    ''' Tells DataUpdating whether to reset the display, capture the start or stop mark, or just
    ''' redisplay stored values after a new combo choice.
    ''' </summary>
    Public Enum BandLimits As Byte
        noBand
        startBand
        stopBand
        noLimits
    End Enum

    Public openFlag As Boolean = True
    ''' <summary>
    ''' Row 0 holds the values at the start mark and row 1 those at the stop mark, one column per
    ''' chart variable.
    ''' </summary>
    Dim Values(,) As Double
    ''' <summary>
    ''' X positions of the start and stop marks as OLE Automation dates, counted in days.
    ''' </summary>
    Dim Times(1) As Double
    ''' <summary>
    ''' One second as a fraction of a day (1/86400), used to turn the day difference into seconds
    ''' for the gradient.
    ''' </summary>
    Const ONE_SECOND As Double = 1 / (24 * 60 * 60)

    Private Sub frmBand_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        ' While openFlag is True, which is its initial value, each activation hands focus straight
        ' back to fHIS.
        If openFlag = False Then Exit Sub
        fHIS.Focus()

    End Sub
    Private Sub frmBand_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        Main.fHIS.CloseXBand()
    End Sub

    Private Sub frmBand_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Sized here, before the DataUpdating call below reads it, to two rows by one column per
        ' chart variable.
        ReDim Values(1, Main.fHIS.grG1.Vars.Count - 1)
        Me.Text = gR.GetString("FBAND.Me", ci)
        lbl01.Text = gR.GetString("FBAND.lbl01", ci)
        lbl02.Text = gR.GetString("FBAND.lbl02", ci)
        lbl03.Text = gR.GetString("FBAND.lbl03", ci)
        lbl04.Text = gR.GetString("FBAND.lbl04", ci)
        lbl05.Text = gR.GetString("FBAND.lbl05", ci)
        lbl06.Text = gR.GetString("FBAND.lbl06", ci)

        lbl02T.Text = gR.GetString("FBAND.lbl02T", ci)
        lbl03T.Text = gR.GetString("FBAND.lbl03T", ci)
        lbl04T.Text = gR.GetString("FBAND.lbl04T", ci)
        btCopy.Text = gR.GetString("FBAND.btCopy", ci)
        ' Runs before the combo is filled, so the labels get zero and "---"; the difference step
        ' then fails on column -1 and is skipped by its Try block.
        DataUpdating(BandLimits.noBand)
        ' The layout has three columns: captions, then values starting at the widest caption plus
        ' 8 pixels, then time captions and time values, each 8 pixels apart; the form width
        ' follows from the last column.
        Dim k As Integer = lbl01.Width
        If k < lbl02.Width Then k = lbl02.Width
        If k < lbl03.Width Then k = lbl03.Width
        If k < lbl04.Width Then k = lbl04.Width
        If k < lbl05.Width Then k = lbl05.Width
        k = k + 8 'distacco tra testo e dati
        Dim leftData As Integer = k
        cbParameters.Left = k
        lblStartBand.Left = k
        lblStopBand.Left = k
        lblDifference.Left = k
        lblGradient.Left = k
        k = k + lblStartBand.Width + 8
        lbl02T.Left = k
        lbl03T.Left = k
        lbl04T.Left = k
        lbl06.Left = k
        Dim widestTimeCaption As Integer = lbl02T.Width
        If widestTimeCaption < lbl03T.Width Then widestTimeCaption = lbl03T.Width
        If widestTimeCaption < lbl04T.Width Then widestTimeCaption = lbl04T.Width
        k = k + widestTimeCaption + 8
        lblStartTime.Left = k
        lblStopTime.Left = k
        lblDifferenceTime.Left = k
        Me.Width = k + lblStartTime.Width + 24
        btCopy.Width = Me.Width - 24
        cbParameters.Width = btCopy.Width - leftData

        'riempio combo
        If Main.fHIS.grG1.Vars.Count > 0 Then
            ' Legends are added in variable order, for up to twelve variables, skipping discrete
            ' ones; SelectedColumn depends on this order.
            If Main.Variabile(0).Type <> Main.VariableType.Discrete Then cbParameters.Items.Add(fHIS.lblLeg00.Text)
        End If
        If Main.fHIS.grG1.Vars.Count > 1 Then
            If Main.Variabile(1).Type <> Main.VariableType.Discrete Then cbParameters.Items.Add(fHIS.lblLeg01.Text)
        End If
        If Main.fHIS.grG1.Vars.Count > 2 Then
            If Main.Variabile(2).Type <> Main.VariableType.Discrete Then cbParameters.Items.Add(fHIS.lblLeg02.Text)
        End If
        If Main.fHIS.grG1.Vars.Count > 3 Then
            If Main.Variabile(3).Type <> Main.VariableType.Discrete Then cbParameters.Items.Add(fHIS.lblLeg03.Text)
        End If
        If Main.fHIS.grG1.Vars.Count > 4 Then
            If Main.Variabile(4).Type <> Main.VariableType.Discrete Then cbParameters.Items.Add(fHIS.lblLeg04.Text)
        End If
        If Main.fHIS.grG1.Vars.Count > 5 Then
            If Main.Variabile(5).Type <> Main.VariableType.Discrete Then cbParameters.Items.Add(fHIS.lblLeg05.Text)
        End If
        If Main.fHIS.grG1.Vars.Count > 6 Then
            If Main.Variabile(6).Type <> Main.VariableType.Discrete Then cbParameters.Items.Add(fHIS.lblLeg06.Text)
        End If
        If Main.fHIS.grG1.Vars.Count > 7 Then
            If Main.Variabile(7).Type <> Main.VariableType.Discrete Then cbParameters.Items.Add(fHIS.lblLeg07.Text)
        End If
        If Main.fHIS.grG1.Vars.Count > 8 Then
            If Main.Variabile(8).Type <> Main.VariableType.Discrete Then cbParameters.Items.Add(fHIS.lblLeg08.Text)
        End If
        If Main.fHIS.grG1.Vars.Count > 9 Then
            If Main.Variabile(9).Type <> Main.VariableType.Discrete Then cbParameters.Items.Add(fHIS.lblLeg09.Text)
        End If
        If Main.fHIS.grG1.Vars.Count > 10 Then
            If Main.Variabile(10).Type <> Main.VariableType.Discrete Then cbParameters.Items.Add(fHIS.lblLeg10.Text)
        End If
        If Main.fHIS.grG1.Vars.Count > 11 Then
            If Main.Variabile(11).Type <> Main.VariableType.Discrete Then cbParameters.Items.Add(fHIS.lblLeg11.Text)
        End If

        ' With only discrete variables the combo stays empty and no value is shown.
        If cbParameters.Items.Count > 0 Then cbParameters.SelectedIndex = 0
    End Sub

    Public Sub DataUpdating(ByVal bandLimit As BandLimits, Optional ByVal xValue As Double = 0)

        Select Case bandLimit
            Case BandLimits.noBand
                lblStartBand.Text = Format(0, historicLimits.graphFormatY)
                lblStopBand.Text = Format(0, historicLimits.graphFormatY)
                lblStartTime.Text = "---"
                lblStopTime.Text = "---"
            Case BandLimits.startBand  ' start band
                ' Every variable is stored, not just the selected one, so a later combo change can
                ' show it without a new capture.
                For t As Integer = 0 To fHIS.grG1.Vars.Count - 1
                    Values(0, t) = fHIS.grG1.cstCursorValue(t)
                Next
                Times(0) = xValue
                ' With an empty combo only the time of the mark is shown.
                If cbParameters.SelectedIndex >= 0 Then lblStartBand.Text = Format(Values(0, SelectedColumn()), historicLimits.graphFormatY)
                lblStartTime.Text = Format(Date.FromOADate(xValue), fHIS.grG1.XLabelFormat)
            Case BandLimits.stopBand ' stop band
                For t As Integer = 0 To fHIS.grG1.Vars.Count - 1
                    Values(1, t) = fHIS.grG1.cstCursorValue(t)
                Next
                Times(1) = xValue
                If cbParameters.SelectedIndex >= 0 Then lblStopBand.Text = Format(Values(1, SelectedColumn()), historicLimits.graphFormatY)
                lblStopTime.Text = Format(Date.FromOADate(xValue), fHIS.grG1.XLabelFormat)
            Case BandLimits.noLimits
                ' Redisplays the stored rows for the newly selected column; the times are left
                ' unchanged.
                lblStartBand.Text = Format(Values(0, SelectedColumn()), historicLimits.graphFormatY)
                lblStopBand.Text = Format(Values(1, SelectedColumn()), historicLimits.graphFormatY)
        End Select

        'aggiorno la differenza
        Try
            Dim valueDiff As Double
            Dim diffTime As Double = 0
            lblDifference.Text = Format(Values(1, SelectedColumn()) - Values(0, SelectedColumn()), historicLimits.graphFormatY)
            valueDiff = Values(1, SelectedColumn()) - Values(0, SelectedColumn())
            ' A time label still at "---" means that mark has not been captured since the last
            ' reset, so no elapsed time or gradient is shown.
            If lblStartTime.Text = "---" Or lblStopTime.Text = "---" Then
                diffTime = 0
            Else
                diffTime = Times(1) - Times(0) 'Differenza temporale tra tempo iniziale e finale
            End If
            ' Zero covers both an uncaptured mark and two marks at the same x, which also keeps
            ' the gradient from dividing by zero seconds.
            If diffTime = 0 Then
                lblDifferenceTime.Text = "---"
                lblGradient.Text = "---"
            Else
                Dim days As String = String.Empty
                ' Whole days are written as a separate prefix before the f_TimeLong text. Example:
                ' diffTime 1.5 gives the prefix "1 " and 129600 seconds, so a value change of 10
                ' gives a gradient of about 0.0000772 per second.
                If diffTime >= 1 Then
                    Dim day As Double = Fix(diffTime)
                    days = day.ToString + " "
                End If
                Dim diffTimeInSecond As Double = diffTime / ONE_SECOND
                'Differenza temporale tra tempo iniziale e finale in secondi
                lblDifferenceTime.Text = days + Format(Date.FromOADate(diffTime), Main.Formats.f_TimeLong)
                lblGradient.Text = Format(valueDiff / diffTimeInSecond, historicLimits.graphFormatY)
            End If
        Catch ex As Exception
        End Try

    End Sub

    ' The combo leaves out the discrete variables, so its index is counted over the others to
    ' find the column of Values.
    Private Function SelectedColumn() As Integer
        Dim col As Integer = -1
        ' Example: with types Discrete, Analog, Discrete, Analog, the combo holds variables 1 and
        ' 3, and index 1 walks col 0→1 on the first pass, then 2→3 on the second, returning 3. An
        ' index of -1 skips the loop and returns -1.
        For i As Integer = 0 To cbParameters.SelectedIndex
            col += 1
            Do While Main.Variabile(col).Type = Main.VariableType.Discrete
                col += 1
            Loop
        Next
        Return col
    End Function

    Private Sub cbParameters_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cbParameters.SelectedIndexChanged
        ' Only redisplays stored values; nothing new is read from the chart cursor.
        DataUpdating(BandLimits.noLimits)

    End Sub
    Private Sub btCopy_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btCopy.Click
        ' Builds a six-line text from the current captions and values and puts it on the
        ' clipboard.
        Dim copyText As String = cbParameters.SelectedItem & ":" & vbCrLf
        copyText = copyText + lbl02.Text + ": " + lblStartBand.Text + ", " + lbl02T.Text + ": " + lblStartTime.Text + vbCrLf
        copyText = copyText + lbl03.Text + ": " + lblStopBand.Text + ", " + lbl03T.Text + ": " + lblStopTime.Text + vbCrLf
        copyText = copyText + lbl04.Text + ": " + lblDifference.Text + vbCrLf
        copyText = copyText + lbl04T.Text + ": " + lblDifferenceTime.Text + vbCrLf
        copyText = copyText + lbl05.Text + ": " + lblGradient.Text + " " + lbl06.Text
        Clipboard.SetDataObject(copyText)
    End Sub

    Private Sub cbParameters_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles cbParameters.KeyPress
        ' Drops typed characters so the combo text cannot be typed over.
        e.Handled = True
    End Sub

End Class
