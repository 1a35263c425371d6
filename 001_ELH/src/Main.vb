' Holds the shared state of a trend-history viewer and starts it. Main fills number and date
' formats and folder paths, points the XML settings handler at XML\ELH.xml beside the executable,
' picks the UI culture from the settings and runs the frmStorico form. Each plotted slot in
' Variabile has a line colour and width. saveGraphVars stores these under the Trend node and
' setVar reads them back. setGraphVars empties the chart's variable list and loads names and
' styles. refreshGraph only appends chart variables, one per used slot, so it follows
' setGraphVars; AggiornaLegenda copies the same slots into the legend labels.
Option Strict On
Option Explicit On 
Imports System.Globalization
Imports System.Threading
Imports System.Reflection
Imports System.Resources
Imports CSTSOFT.Win.TrendComponent

Module Main

    ' Classe per la gestione del file delle impostazioni in formato XML
    Public CNF As New XmlHandler.XmlHandler

    ' Struttura contenente le informazioni sulle Cartelle da utilizzare
    Public Structure Directory
        Dim App As String   ' Percorso dell'applicativo
        Dim Ini As String   ' Percorso dei file INI
        Dim Cnf As String   ' Percorso dei file XML
    End Structure
    ''' <summary>
    ''' Filled once by InizializzaVariabili; App and Ini always end with a backslash (or are empty),
    ''' so file names are appended directly.
    ''' </summary>
    Public Dir As Directory

    ' Struttura contenente le informazioni sui Formati da utilizzare
    Public Structure Formati
        Dim f_TimeShort As String
        Dim f_TimeLong As String
        Dim f_DateShort As String
        Dim NR_GROUPING As Char
        Dim NR_COMMA As Char
        Dim TIME_SEPARATOR As Char
        Dim DATE_SEPARATOR As Char
    End Structure
    ''' <summary>
    ''' Captured from the thread's current formatting culture at startup, before Main changes the UI
    ''' culture, so later UI culture changes do not affect it.
    ''' </summary>
    Public Formats As Formati
    Public ci As CultureInfo
    Public gR As ResourceManager
    Public fileAperto As String
    Public fHIS As New frmStorico
    Public historicLimits As graphLimits
    ''' <summary>
    ''' Declared with upper bound 12, so it holds 13 elements (0 to 12). Loops bounded by
    ''' NUMERO_VARIABILI_TREND visit 0 to 11, while loops using Variabile.Length also reach index
    ''' 12.
    ''' </summary>
    Public Variabile(12) As Variabili

    ' Struttura contenente le informazioni sulle Variabili visualizzate
    Public Structure Variabili
        Dim Used As Boolean
        Dim Index As Integer
        Dim Name As String
        Dim [Type] As VariableType
        Dim LineColor As Color
        Dim LineWidth As Integer
    End Structure

    Public Enum _frmTrendOptOpen
        Add
        Modify
    End Enum
    ''' <summary>
    ''' Shared flag with the values Add and Modify; nothing in this module reads or sets it.
    ''' </summary>
    Public frmTrendOptOpen As _frmTrendOptOpen

    Public refreshTrend As Boolean

    Public Enum VariableType
        Analog
        Discrete
        Logic
        Bar
    End Enum

    ' Struttura contenente i dati storici letti in memoria dal RW
    Public Structure data_readed
        Dim dateFirst As Date
        Dim dateFirstVis As Date
        Dim dateLast As Date
        Dim dateLastVis As Date
        Dim dateStep As Double
        Dim dateCount As Integer
        Dim dateShown As Integer
        Dim datePoint As Date
        Dim varsCount As Integer
        Dim varsValue() As Single
        Dim varName() As String
        Dim overRange As Double
        Dim underRange As Double
        Dim varType As String
    End Structure
    ''' <summary>
    ''' varName is indexed by Variabili.Index, not by slot number, so a slot can show any logged
    ''' variable.
    ''' </summary>
    Public dataReaded As data_readed

    Public Structure graphLimits
        Const FORMAT_Y As String = "0"
        Const MAXIMUM_Y As Double = 9999
        Const MINIMUM_Y As Double = -1999
        Const DEF_MAXIMUM_Y As Double = 1000
        Const DEF_MINIMUM_Y As Double = 0
        ''' <summary>
        ''' Evaluates to 10 / 1440, about 0.00694.
        ''' </summary>
        Const DEF_INTERVAL_X As Double = 1 / 24 / 60 * 10
        Dim graphMaxY As Double
        Dim graphMinY As Double
        Dim graphMaxVisY As Double
        Dim graphMinVisY As Double
        Dim graphFirstX As Date
        Dim graphIntervalX As Double
        Dim graphIntervalVisX As Double
        Dim graphIntervalCountX As Integer
        Dim graphFormatY As String
    End Structure

    ''' <summary>
    ''' Fixes the slot count used for the XML node suffixes 00 to 11, for the legend labels and for
    ''' the default colour cycle.
    ''' </summary>
    Public Const NUMERO_VARIABILI_TREND As Integer = 12

    ''' <summary>
    ''' STAThread is needed for the Windows Forms message loop started by Application.Run.
    ''' </summary>
    <STAThread()> _
    Sub Main()

        ' Inizializza le variabili utilizzate dall'applicativo
        InizializzaVariabili()

        ' Apre il file di configurazione
        Try
            ' Works only because InizializzaVariabili has already set NomeCompletoFileXML;
            ' reordering these two calls would open the file before its path is known.
            CNF.ApriFile("")

            ' Legge la Cultura da utilizzare se necessario
            Thread.CurrentThread.CurrentUICulture = New CultureInfo(CNF.LeggiNodo("Generale", "Cultura", ""))
        Catch ex As Exception
            ' Any failure, such as a missing file or an unknown culture name, falls back to the
            ' invariant culture so the resource lookup below still has a culture to use.
            Thread.CurrentThread.CurrentUICulture = New CultureInfo("")
        End Try

        ' Crea il ResourceManager
        gR = New ResourceManager("ELH.RisorseH", Assembly.GetExecutingAssembly)

        ' Legge le informazioni "Culturali" utilizzate dall'applicativo
        ci = Thread.CurrentThread.CurrentUICulture

        '  Visualizza la Form iniziale
        Application.Run(fHIS)

    End Sub

    ''' <summary>
    ''' Besides filling formats and folders, it must run before any CNF access because it sets the
    ''' settings file path.
    ''' </summary>
    Private Sub InizializzaVariabili()

        ' Inizializza i formati relativi a Numeri, Date, ecc.
        Dim nfi As NumberFormatInfo
        nfi = NumberFormatInfo.CurrentInfo
        Dim dtf As DateTimeFormatInfo
        dtf = DateTimeFormatInfo.CurrentInfo
        With Formats
            ' Each separator string is narrowed to its first character, so a multi-character
            ' separator keeps only its leading char.
            .NR_COMMA = CType(nfi.NumberDecimalSeparator, Char)
            .NR_GROUPING = CType(nfi.NumberGroupSeparator, Char)
            .TIME_SEPARATOR = CType(dtf.TimeSeparator, Char)
            .DATE_SEPARATOR = CType(dtf.DateSeparator, Char)
            .f_TimeShort = dtf.ShortTimePattern
            .f_TimeLong = dtf.LongTimePattern
            .f_DateShort = dtf.ShortDatePattern
        End With

        ' Determina le cartelle da utilizzare sia come percorso dell'Eseguibile, sia
        ' come percorso dei File
        Dim appDir As String = Assembly.GetExecutingAssembly.Location
        ' Finds the last backslash in the executable's full path; if there is none, Pos is -1 and
        ' App becomes empty.
        Dim Pos As Short = CType(appDir.LastIndexOf("\"), Short)
        With Dir
            ' Keeps the trailing backslash, e.g. C:\Prog\ELH.exe gives C:\Prog\ and Cnf becomes
            ' C:\Prog\XML\.
            .App = appDir.Substring(0, Pos + 1)
            .Ini = Dir.App
            .Cnf = Dir.App + "XML\"
        End With

        ' Visualizza il cursore nella forma di una clessidra.
        Cursor.Current = Cursors.WaitCursor

        ' Every later ApriFile("") call relies on this path.
        CNF.NomeCompletoFileXML = Dir.Cnf + "ELH.xml"

    End Sub

    ''' <summary>
    ''' Persists the style of each used slot into the Trend node and writes the file in one save at
    ''' the end.
    ''' </summary>
    Public Sub saveGraphVars()

        ' Reopens the file so the writes apply to its current content.
        CNF.ApriFile("")

        Dim varNr As Integer
        Dim nodeName As String
        Dim nodeValue As String

        ' Cancella tutte le impostazioni precedentemente salvate
        For varNr = 0 To NUMERO_VARIABILI_TREND - 1
            ' Slots are zero-padded, giving node names LineColor_00 through LineColor_11.
            nodeName = "LineColor_" & Format(varNr, "00")
            CNF.ScriviNodo("Trend", nodeName, "")
            nodeName = "LineWidth_" & Format(varNr, "00")
            CNF.ScriviNodo("Trend", nodeName, "")
        Next

        ' Salva tutte e sole le variabili visualizzate
        For varNr = 0 To NUMERO_VARIABILI_TREND - 1
            ' Slots cleared in the first loop and not used stay empty, and setVar maps an empty
            ' colour to the slot default and an empty width to 1.
            If Variabile(varNr).Used Then
                nodeName = "LineColor_" & Format(varNr, "00")
                ' Named colours are stored by name, e.g. Red, and can be rebuilt with
                ' Color.FromName.
                If Variabile(varNr).LineColor.IsKnownColor Then
                    nodeValue = Variabile(varNr).LineColor.Name
                Else
                    ' For other colours Name is the eight-digit ARGB hex text, e.g. ff804020,
                    ' stored as &Hff804020 so setVar can split it into bytes.
                    nodeValue = "&H" & Variabile(varNr).LineColor.Name
                End If
                CNF.ScriviNodo("Trend", nodeName, nodeValue)
                nodeName = "LineWidth_" & Format(varNr, "00")
                nodeValue = Variabile(varNr).LineWidth.ToString
                CNF.ScriviNodo("Trend", nodeName, nodeValue)
            End If
        Next

        CNF.SalvaFile()

    End Sub

    ''' <summary>
    ''' Shows a legend label for each used slot in its colour and sizes the legend panels to fit.
    ''' </summary>
    Public Sub AggiornaLegenda()
        Dim innerHeight As Integer
        Dim innerWidth As Integer

        If Variabile(0).Used Then
            With fHIS.lblLeg00
                .ForeColor = Variabile(0).LineColor
                .Text = Variabile(0).Name
                ' Height is overwritten rather than maximised, so it ends as the Top of the
                ' highest-numbered used label plus 21. This assumes the labels are stacked in
                ' index order.
                innerHeight = .Top + 21
                If innerWidth < .Width Then innerWidth = .Width
            End With
        End If
        If Variabile(1).Used Then
            With fHIS.lblLeg01
                .ForeColor = Variabile(1).LineColor
                .Text = Variabile(1).Name
                innerHeight = .Top + 21
                If innerWidth < .Width Then innerWidth = .Width
            End With
        End If
        If Variabile(2).Used Then
            With fHIS.lblLeg02
                .ForeColor = Variabile(2).LineColor
                .Text = Variabile(2).Name
                innerHeight = .Top + 21
                If innerWidth < .Width Then innerWidth = .Width
            End With
        End If
        If Variabile(3).Used Then
            With fHIS.lblLeg03
                .ForeColor = Variabile(3).LineColor
                .Text = Variabile(3).Name
                innerHeight = .Top + 21
                If innerWidth < .Width Then innerWidth = .Width
            End With
        End If
        If Variabile(4).Used Then
            With fHIS.lblLeg04
                .ForeColor = Variabile(4).LineColor
                .Text = Variabile(4).Name
                innerHeight = .Top + 21
                If innerWidth < .Width Then innerWidth = .Width
            End With
        End If
        If Variabile(5).Used Then
            With fHIS.lblLeg05
                .ForeColor = Variabile(5).LineColor
                .Text = Variabile(5).Name
                innerHeight = .Top + 21
                If innerWidth < .Width Then innerWidth = .Width
            End With
        End If
        If Variabile(6).Used Then
            With fHIS.lblLeg06
                .ForeColor = Variabile(6).LineColor
                .Text = Variabile(6).Name
                innerHeight = .Top + 21
                If innerWidth < .Width Then innerWidth = .Width
            End With
        End If
        If Variabile(7).Used Then
            With fHIS.lblLeg07
                .ForeColor = Variabile(7).LineColor
                .Text = Variabile(7).Name
                innerHeight = .Top + 21
                If innerWidth < .Width Then innerWidth = .Width
            End With
        End If
        If Variabile(8).Used Then
            With fHIS.lblLeg08
                .ForeColor = Variabile(8).LineColor
                .Text = Variabile(8).Name
                innerHeight = .Top + 21
                If innerWidth < .Width Then innerWidth = .Width
            End With
        End If
        If Variabile(9).Used Then
            With fHIS.lblLeg09
                .ForeColor = Variabile(9).LineColor
                .Text = Variabile(9).Name
                innerHeight = .Top + 21
                If innerWidth < .Width Then innerWidth = .Width
            End With
        End If
        If Variabile(10).Used Then
            With fHIS.lblLeg10
                .ForeColor = Variabile(10).LineColor
                .Text = Variabile(10).Name
                innerHeight = .Top + 21
                If innerWidth < .Width Then innerWidth = .Width
            End With
        End If
        If Variabile(11).Used Then
            With fHIS.lblLeg11
                .ForeColor = Variabile(11).LineColor
                .Text = Variabile(11).Name
                innerHeight = .Top + 21
                If innerWidth < .Width Then innerWidth = .Width
            End With
        End If

        ' Visualizza il Pannello comprendente la Legenda
        fHIS.pnlSfLegenda.Height = innerHeight
        ' With no used slot both sizes stay 0, leaving a zero-height panel 16 wide and a container
        ' 24 wide.
        fHIS.pnlSfLegenda.Width = innerWidth + 16

        ' Visualizza il Pannello contenitore della Legenda
        fHIS.pnlLegenda.Width = innerWidth + 24

    End Sub

    ''' <summary>
    ''' Fills name, colour and width of each used slot; always returns True.
    ''' </summary>
    Public Function setGraphVars() As Boolean
        Dim varNr As Integer

        ' Inizializza le Variabili da tracciare
        fHIS.grG1.Vars.Clear()

        ' Imposta nome, colore e spessore delle Variabili utilizzate
        For varNr = 0 To Variabile.Length - 1
            If Variabile(varNr).Used Then
                ' Index is the variable's position in the log, so the slot gets its name from there.
                setVar(varNr, dataReaded.varName(Variabile(varNr).Index))
            End If
        Next

        Return True

    End Function

    ''' <summary>
    ''' Reloads the settings file on every call, then writes the resolved name, colour and width
    ''' into the slot.
    ''' </summary>
    Private Sub setVar(ByVal varNr As Integer, ByVal varName As String)
        CNF.ApriFile("")

        Dim lineColor As Color
        Dim a_red, a_green, a_blue, a_alpha As Integer
        Dim lineWidth As Integer

        ' Legge dal file XML le impostazioni Colore della Variabile Item
        Dim nodeName As String
        Dim nodeValue As String

        nodeName = "LineColor_" & Format(varNr, "00")
        nodeValue = CNF.LeggiNodo("Trend", nodeName, "")
        ' An empty stored colour, as saveGraphVars writes for slots it cleared, falls back to the
        ' slot's default colour.
        If Not nodeValue = "" Then
            Try
                lineColor = Color.FromName(nodeValue)
                ' Hex values override the FromName result; the bytes sit at characters 3-4, 5-6,
                ' 7-8 and 9-10. For example &Hff804020 gives alpha 255, red 128, green 64, blue
                ' 32.
                If nodeValue.StartsWith("&H") Then
                    a_alpha = CType("&H" & Mid(nodeValue, 3, 2), Integer)
                    a_red = CType("&H" & Mid(nodeValue, 5, 2), Integer)
                    a_green = CType("&H" & Mid(nodeValue, 7, 2), Integer)
                    a_blue = CType("&H" & Mid(nodeValue, 9, 2), Integer)
                    lineColor = Color.FromArgb(a_alpha, a_red, a_green, a_blue)
                End If
            Catch ex As Exception
                ' Any parse failure, such as a short or non-hex string, also gives the slot's
                ' default colour.
                lineColor = getDefaultColor(varNr)
            End Try
        Else
            lineColor = getDefaultColor(varNr)
        End If

        nodeName = "LineWidth_" & Format(varNr, "00")
        ' Both a missing node and an empty value end up as width 1.
        nodeValue = CNF.LeggiNodo("Trend", nodeName, "1")
        If nodeValue = "" Then nodeValue = "1"
        lineWidth = CType(nodeValue, Integer)

        With Variabile(varNr)
            .Name = varName
            .LineColor = lineColor
            .LineWidth = lineWidth

        End With

    End Sub

    ''' <summary>
    ''' Picks one of twelve fixed colours by slot number. The Mod makes numbers from 12 up wrap
    ''' around, e.g. 13 gives Green like slot 1.
    ''' </summary>
    Public Function getDefaultColor(ByVal colorNr As Integer) As Color
        Select Case colorNr Mod (NUMERO_VARIABILI_TREND)
            Case 0
                getDefaultColor = Color.Red
            Case 1
                getDefaultColor = Color.Green
            Case 2
                getDefaultColor = Color.Blue
            Case 3
                getDefaultColor = Color.Maroon
            Case 4
                getDefaultColor = Color.Black
            Case 5
                getDefaultColor = Color.Fuchsia
            Case 6
                getDefaultColor = Color.Lime
            Case 7
                getDefaultColor = Color.Olive
            Case 8
                getDefaultColor = Color.Teal
            Case 9
                getDefaultColor = Color.Purple
            Case 10
                getDefaultColor = Color.Gray
            Case 11
                getDefaultColor = Color.Aqua
        End Select
    End Function

    ''' <summary>
    ''' Keeps the chart's second track in step with the used variables, then appends one chart
    ''' variable per used slot and redraws.
    ''' </summary>
    Public Sub refreshGraph()
        Dim bDiscretePresent As Boolean = False
        Dim bTracksToAdd As Byte

        ' Verifica se almeno una Variabile utilizzata va sulla traccia 1 (Discreta, Logica o Barra)
        For varNr As Integer = 0 To Variabile.Length - 1
            ' The first loop spans the whole array, index 12 included, while the loop that adds
            ' chart variables stops at 11.
            If Variabile(varNr).Used And Variabile(varNr).Type <> VariableType.Analog Then
                bDiscretePresent = True
                Exit For
            End If
        Next
        ' A single track means the on/off band is absent. With a discrete, logic or bar variable
        ' and one track the band is added. With none of them and more than one track, track 1 is
        ' removed. The other two cases leave the tracks as they are.
        If fHIS.grG1.Tracks.Count = 1 Then
            If bDiscretePresent Then
                bTracksToAdd = 0
            Else
                bTracksToAdd = 1
            End If
        Else
            If bDiscretePresent Then
                bTracksToAdd = 2
            Else
                bTracksToAdd = 3
            End If
        End If

        ' Cases 1 and 2 need no change: with one track and no on/off variable, or two tracks and
        ' at least one, the layout already matches.
        Select Case bTracksToAdd
            Case 0 ' Vuole aggiungere la Traccia delle Discrete
                ' The on/off scale runs from 0 to 1 with two major tics and no slider, and it
                ' fills 5% to 95% of its track's height.
                Dim scaleItemLog As New ScaleItem
                With scaleItemLog
                    .LabelColor = Color.Black
                    .LabelFont = New Font("Arial", 9)
                    .LabelFormat = "0"
                    .TicColor = Color.Black
                    .DisplayMax = 1.0#
                    .DisplayMin = 0.0#
                    .Max = 1.0#
                    .Min = 0.0#
                    .MajorTicNum = 2
                    .MinorTicNum = 0
                    .SliderVisible = False
                    .StartPos = 0.05
                    .StopPos = 0.95
                End With
                Dim trackItemLog As New TrackItem
                With trackItemLog
                    .BackColor = Color.White
                    .Scales.AddRange(New ScaleItem() {scaleItemLog})
                    .XTicColor = Color.Black
                    .StartPos = 0.8
                    .StopPos = 1.0#
                    .XTicMode = 1
                    fHIS.grG1.Tracks.AddRange(New TrackItem() {trackItemLog})
                End With
                ' Ora aggiorna la logica anche della traccia principale
                fHIS.grG1.Tracks(0).StopPos = 0.75
                ' Together with the new track's 0.8 to 1.0 span, this makes the main track stop at
                ' 0.75, leaving a gap between the two.
                fHIS.grG1.Tracks(0).XTicMode = 2
            Case 1
            Case 2
            Case 3 ' Non vuole aggiungere Tracce, anzi ne va tolta una
                ' Removes the on/off track and gives the main track the full height again.
                fHIS.grG1.Tracks.RemoveAt(1)
                fHIS.grG1.Tracks(0).StopPos = 1.0#
                fHIS.grG1.Tracks(0).XTicMode = 3
        End Select

        For varNr As Integer = 0 To NUMERO_VARIABILI_TREND - 1
            If Variabile(varNr).Used Then
                Dim varItem As New VarItem
                With varItem
                    ' The graph type comes from the enum order, so Analog, Discrete, Logic and Bar
                    ' map to 0, 1, 2 and 3; reordering VariableType changes how each is drawn.
                    .GraphType = CInt(Variabile(varNr).Type)
                    .LineColor = Variabile(varNr).LineColor
                    .LineWidth = Variabile(varNr).LineWidth
                    If Variabile(varNr).Type = VariableType.Analog Then
                        ' Analog variables go on the main track and all other types on the on/off
                        ' track, which the code above has just ensured exists.
                        .TrackID = 0
                    Else
                        .TrackID = 1
                    End If
                    fHIS.grG1.Vars.AddRange(New VarItem() {varItem})
                End With
            End If
        Next
        ' Redraws once, after all tracks and variables have been set up.
        fHIS.grG1.Refresh()

    End Sub ' refreshGraph


End Module
