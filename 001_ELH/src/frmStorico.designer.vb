Imports System.ComponentModel
Imports ZALVAREX.Tools
Imports CSTSOFT.Win.TrendComponent
Imports System.Threading

Partial Class frmStorico
    Inherits System.Windows.Forms.Form

    Private fBAND As frmBand
    Private bandAction As bandActions
    Private lastXBandPosition As Double
    Private strTime As String
    Private Pulsanti As ListaPulsanti
    Private mousePos As System.Drawing.Point = New System.Drawing.Point
    Private lblSender As System.Windows.Forms.Label = New System.Windows.Forms.Label
    Private axisLmt As axisLimit
    Private DateChangingAlreadyDone As Boolean = False
    Private navEnabled As Boolean
    Public selectedVar As Integer
    Private fileS As file_data
    Private fileLog As String
    Private fileTmp As String
    Private components As System.ComponentModel.IContainer

    Public Sub New()
        InitializeComponent()
    End Sub

    'Form esegue l'override del metodo Dispose per pulire l'elenco dei componenti.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    Friend WithEvents g01trk01 As CSTSOFT.Win.TrendComponent.TrackItem
    Friend WithEvents g01trk01scale01 As CSTSOFT.Win.TrendComponent.ScaleItem
    Friend WithEvents pnlLegenda As System.Windows.Forms.Panel
    Friend WithEvents pnlMedie As System.Windows.Forms.Panel
    Friend WithEvents grG1 As CSTSOFT.Win.TrendComponent.Trend
    Friend WithEvents ttTrend As System.Windows.Forms.ToolTip
    Friend WithEvents pnlSfLegenda As System.Windows.Forms.Panel
    Friend WithEvents lblLeg01 As System.Windows.Forms.Label
    Friend WithEvents lblLeg00 As System.Windows.Forms.Label
    Friend WithEvents lblLeg11 As System.Windows.Forms.Label
    Friend WithEvents lblLeg10 As System.Windows.Forms.Label
    Friend WithEvents lblLeg09 As System.Windows.Forms.Label
    Friend WithEvents lblLeg08 As System.Windows.Forms.Label
    Friend WithEvents lblLeg07 As System.Windows.Forms.Label
    Friend WithEvents lblLeg06 As System.Windows.Forms.Label
    Friend WithEvents lblLeg05 As System.Windows.Forms.Label
    Friend WithEvents lblLeg04 As System.Windows.Forms.Label
    Friend WithEvents lblLeg03 As System.Windows.Forms.Label
    Friend WithEvents lblLeg02 As System.Windows.Forms.Label
    Friend WithEvents mnuCont As System.Windows.Forms.ContextMenu
    Friend WithEvents mnuVisible As System.Windows.Forms.MenuItem
    Friend WithEvents mnuSep01 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuModify As System.Windows.Forms.MenuItem
    Friend WithEvents mnuTrendAdd As System.Windows.Forms.MenuItem
    Friend WithEvents mnuSep02 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuGrid As System.Windows.Forms.MenuItem
    Friend WithEvents lbl01 As System.Windows.Forms.Label
    Friend WithEvents lblMax As System.Windows.Forms.Label
    Friend WithEvents lblMin As System.Windows.Forms.Label
    Friend WithEvents lbl02 As System.Windows.Forms.Label
    Friend WithEvents lblMinVisible As System.Windows.Forms.Label
    Friend WithEvents lbl04 As System.Windows.Forms.Label
    Friend WithEvents lblMaxVisible As System.Windows.Forms.Label
    Friend WithEvents lbl03 As System.Windows.Forms.Label
    Friend WithEvents lblAvrgVisible As System.Windows.Forms.Label
    Friend WithEvents lbl06 As System.Windows.Forms.Label
    Friend WithEvents lblAvrg As System.Windows.Forms.Label
    Friend WithEvents lbl05 As System.Windows.Forms.Label
    Friend WithEvents gbStatistic As System.Windows.Forms.GroupBox
    Friend WithEvents pnlGraph As System.Windows.Forms.Panel
    Friend WithEvents tmrProgress As System.Windows.Forms.Timer
    Friend WithEvents pnlFill As System.Windows.Forms.Panel
    Friend WithEvents pnlFill1 As System.Windows.Forms.Panel
    Friend WithEvents lblProgress As System.Windows.Forms.Label
    Friend WithEvents mnuZoom100 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuPrint As System.Windows.Forms.MenuItem
    Friend WithEvents txtYMax As System.Windows.Forms.TextBox
    Friend WithEvents txtYMin As System.Windows.Forms.TextBox
    Friend WithEvents mnuEsci As System.Windows.Forms.MenuItem
    Friend WithEvents txtXMax As System.Windows.Forms.TextBox
    Friend WithEvents txtXMin As System.Windows.Forms.TextBox
    Friend WithEvents pnlProgress As System.Windows.Forms.Panel
    Friend WithEvents mnuFile As System.Windows.Forms.MenuItem
    Friend WithEvents mnuTrendAxisY As System.Windows.Forms.MenuItem
    Friend WithEvents mnuStoricoAdd As System.Windows.Forms.MenuItem
    Friend WithEvents mnuStoricoData As System.Windows.Forms.MenuItem
    Friend WithEvents pbProgress As System.Windows.Forms.ProgressBar
    Friend WithEvents pbPrint As System.Windows.Forms.PictureBox
    Friend WithEvents dlgPrint As System.Windows.Forms.PrintDialog
    Friend WithEvents g01bi01 As CSTSOFT.Win.TrendComponent.BandItem
    Friend WithEvents mnuXBand As System.Windows.Forms.MenuItem
    Friend WithEvents mnuStoricoLegenda As System.Windows.Forms.MenuItem
    Friend WithEvents pbHome As System.Windows.Forms.PictureBox
    Friend WithEvents mnuSep03 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuOpen As System.Windows.Forms.MenuItem
    Friend WithEvents mnuSep04 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuOptions As System.Windows.Forms.MenuItem
    Friend WithEvents lblProgressVal As System.Windows.Forms.Label
    Friend WithEvents mnuSep05 As System.Windows.Forms.MenuItem
    Friend WithEvents dlgOpen As System.Windows.Forms.OpenFileDialog
    Friend WithEvents pnlButtons As System.Windows.Forms.Panel
    Friend WithEvents mnuMain As System.Windows.Forms.MainMenu
    Friend WithEvents mnuStatistic As System.Windows.Forms.MenuItem
    Friend WithEvents mnuView As System.Windows.Forms.MenuItem
End Class
