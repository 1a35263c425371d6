''' <summary>
''' Dialog for editing the vertical axis limits and number format of a graph, and for keeping an
''' interval value in range. On load it fills its captions and fills a working graphLimits from
''' historicLimits. The key, lost-focus and selection handlers keep the visible Y minimum and
''' maximum consistent and inside the bounds for the chosen format. OK copies the visible limits
''' into graphMaxY and graphMinY and then writes the result back to historicLimits. Cancel only
''' closes the form.
''' </summary>
Public Class frmGraphSetting

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    Dim graphLimits As graphLimits
    Private Sub frmGraphSetting_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.Text = [gR].GetString("FGS.Text", [ci])

        tpVert.Text = [gR].GetString("FGS.tpVert.Text", [ci])
        lbl01.Text = [gR].GetString("FGS.lbl01.Text", [ci])
        lbl02.Text = [gR].GetString("FGS.lbl02.Text", [ci])
        lbl03.Text = [gR].GetString("FGS.lbl03.Text", [ci])

        btCancel.Text = [gR].GetString("GEN.Annulla", [ci])
        btOk.Text = [gR].GetString("GEN.Ok", [ci])

        graphLimits = historicLimits
        ' Setting SelectedItem can raise SelectedIndexChanged, which runs txt_Y_LostFocus with
        ' cbFormatY as sender and may clamp the limits before the text boxes are filled.
        cbFormatY.SelectedItem = graphLimits.graphFormatY
        txtMaxY.Text = Format(graphLimits.graphMaxVisY, graphLimits.graphFormatY)
        txtMinY.Text = Format(graphLimits.graphMinVisY, graphLimits.graphFormatY)
        cbFormatY.SelectedItem = graphLimits.graphFormatY

    End Sub

    Private Sub btOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btOk.Click
        ' graphMaxY and graphMinY take the visible limits only here.
        graphLimits.graphMaxY = graphLimits.graphMaxVisY
        graphLimits.graphMinY = graphLimits.graphMinVisY
        ' Only OK stores the edited limits in historicLimits, so changes made before Cancel are
        ' not written back.
        historicLimits = graphLimits
        Me.Close()
    End Sub

    Private Sub btCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btCancel.Click
        Me.Close()
    End Sub

    Private Sub txt_Y_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtMaxY.KeyPress, txtMinY.KeyPress
        Select Case Asc(e.KeyChar)
            ' 8 is backspace and 45 is the minus sign, so both are let through; the decimal
            ' separator in Formats.NR_COMMA is also let through.
            Case 8, 45
            Case 48 To 57
                'ammessi 0-9
            Case Asc(Formats.NR_COMMA)
                'ammesso .
            Case Else
                e.Handled = True
        End Select
    End Sub

    Private Sub txt_Y_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtMaxY.LostFocus, txtMinY.LostFocus, cbFormatY.SelectedIndexChanged
        Dim max, min As Double
        graphLimits.graphFormatY = cbFormatY.SelectedItem
        ' The bounds shrink tenfold for each later entry in cbFormatY; at index 2, max is
        ' MAXIMUM_Y / 100 and min is MINIMUM_Y / 100.
        max = Main.graphLimits.MAXIMUM_Y / (10 ^ cbFormatY.SelectedIndex)
        min = (Main.graphLimits.MINIMUM_Y / (10 ^ cbFormatY.SelectedIndex))
        Try
            Select Case sender.name
                Case "txtMaxY"
                    'se maggiore minVis mette in maxVis
                    If CDbl(txtMaxY.Text) >= graphLimits.graphMinVisY Then graphLimits.graphMaxVisY = CDbl(txtMaxY.Text)
                    If CDbl(txtMaxY.Text) > max Then graphLimits.graphMaxVisY = max
                    txtMaxY.Text = Format(graphLimits.graphMaxVisY, graphLimits.graphFormatY)
                Case "txtMinY"
                    'se minore maxVis mette in minVis
                    If CDbl(sender.Text) <= graphLimits.graphMaxVisY Then graphLimits.graphMinVisY = CDbl(sender.Text)
                    If CDbl(sender.Text) < min Then graphLimits.graphMinVisY = min
                    sender.Text = Format(graphLimits.graphMinVisY, graphLimits.graphFormatY)
                Case "cbFormatY"
                    If CDbl(txtMaxY.Text) > max Then graphLimits.graphMaxVisY = max
                    If CDbl(txtMinY.Text) < min Then graphLimits.graphMinVisY = min
                    txtMaxY.Text = Format(graphLimits.graphMaxVisY, graphLimits.graphFormatY)
                    txtMinY.Text = Format(graphLimits.graphMinVisY, graphLimits.graphFormatY)
            End Select
        Catch ex As Exception
            ' Text that CDbl cannot convert ends up here, and both boxes are restored from the
            ' stored limits.
            txtMaxY.Text = Format(graphLimits.graphMaxVisY, graphLimits.graphFormatY)
            txtMinY.Text = Format(graphLimits.graphMinVisY, graphLimits.graphFormatY)
        End Try

    End Sub

    Private Sub cbFormatY_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles cbFormatY.KeyDown
        ' Marks each key as handled, so typing does not go through to the combo box.
        e.Handled = True
    End Sub

    Private Sub txtInterval_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtInterval.KeyPress
        Select Case Asc(e.KeyChar)
            Case 8
            Case 48 To 57
                'ammessi 0-9
            Case Else
                e.Handled = True
        End Select
    End Sub

    Private Sub Interval_Change(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtInterval.LostFocus, cbInterval.SelectedIndexChanged
        Dim min As Integer
        Dim max As Integer
        Try
            Dim minSec As Double
            ' Each unit has its own range: minutes 1–59, hours 1–23, percent 1–100.
            Select Case cbInterval.SelectedIndex
                Case 0 'min
                    min = 1
                    max = 59
                    minSec = (1 / 24) / (60 / CDbl(txtInterval.Text))
                Case 1 'ore
                    min = 1
                    max = 23
                    minSec = 1 / (24 / CDbl(txtInterval.Text))
                Case 2 'perc
                    min = 1
                    max = 100
                    minSec = CDbl(txtInterval.Text)
            End Select
        Catch ex As Exception
        End Try

        Try
            ' For example, "30" with hours selected becomes "23" and "0" becomes "1".
            If CInt(txtInterval.Text) < min Then txtInterval.Text = min.ToString
            If CInt(txtInterval.Text) > max Then txtInterval.Text = max.ToString
        Catch ex As Exception
            ' If the text cannot be converted to an integer, the interval is reset to 1.
            txtInterval.Text = "1"
        End Try

    End Sub

    Private Sub cbInterval_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles cbInterval.KeyDown
        e.Handled = True
    End Sub

End Class
