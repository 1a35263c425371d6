' Restores and saves the state of a window that shows historic trend data, and handles its menu
' commands. On load it reads size, position and menu flags through CNF, sets translated captions,
' resets the Y limits to defaults and fixes two temporary file paths. On closing it asks for
' confirmation, clears the open flag and deletes those temporary files. Opening a file copies and
' converts it, loads the whole date range and calibrates the Y scale with the padding and clamping
' that the zoom-100% command repeats. The legend and statistics menus save their checked state,
' and the statistics panel can change only while the legend is shown.
Imports CSTSOFT.Win.TrendComponent
Imports System.ComponentModel
Imports System.Drawing.Printing
Imports System.IO
Imports System.Xml.Serialization
Imports System.Text


Partial Public Class frmStorico
    Inherits System.Windows.Forms.Form

#Region "Dichiarazione delle variabili"

    'Dichiarate a livello di form privato


#End Region

#Region " Windows Form dichiarazione variabili "

#End Region

#Region "New_Load - Closing - ResizeEnd"

    ''' <summary>
    ''' The open flag written here is set back to False only in frmStorico_Closing, after the user
    ''' confirms, so it stays True for as long as this window is open.
    ''' </summary>
    Private Sub frmStorico_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim major, minor, revis As Integer

        CNF.ApriFile("")
        CNF.ScriviNodo("Generale", "EasyLogHis_Open", "True")
        CNF.SalvaFile()

        '... Carica la posizione e grandezza del form
        Me.Top = CType(CNF.LeggiNodo("EasyLog.Win", "EL.Top", Me.Top.ToString), Integer)
        ' Each stored value falls back to the current designer value when the key is missing. The
        ' text is converted with CType, so a stored value that is not numeric raises an exception
        ' here.
        Me.Left = CType(CNF.LeggiNodo("EasyLog.Win", "EL.Left", Me.Left.ToString), Integer)
        Me.Height = CType(CNF.LeggiNodo("EasyLog.Win", "EL.Height", Me.Height.ToString), Integer)
        Me.Width = CType(CNF.LeggiNodo("EasyLog.Win", "EL.Width", Me.Width.ToString), Integer)

        '... Imposta i nomi delle pictureBox sulla barra degli strumenti
        Pulsanti.Stampa.Acceso = "Print_A"
        Pulsanti.Stampa.Normale = "Print_N"
        Pulsanti.Stampa.Selezionato = "Print_S"
        Pulsanti.ZoomTutto.Acceso = "Home_A"
        Pulsanti.ZoomTutto.Normale = "Home_N"
        Pulsanti.ZoomTutto.Selezionato = "Home_S"

        '... Carica le traduzioni nella lingua corrente
        Me.Text = gR.GetString("FHIS.Text", ci)
        gbStatistic.Text = String.Empty
        lbl01.Text = gR.GetString("FTRD.lbl01.Text", ci)
        lbl02.Text = gR.GetString("FTRD.lbl02.Text", ci)
        lbl03.Text = gR.GetString("FTRD.lbl03.Text", ci)
        lbl04.Text = gR.GetString("FTRD.lbl04.Text", ci)
        lbl05.Text = gR.GetString("FTRD.lbl05.Text", ci)
        lbl06.Text = gR.GetString("FTRD.lbl06.Text", ci)
        ' strTime keeps a trailing space so that a value can be appended to it directly.
        strTime = gR.GetString("FTRD.strTime", ci) & " "

        mnuFile.Text = gR.GetString("FMAIN.mnuFile.Text", ci)
        mnuOpen.Text = gR.GetString("FHIS.mnuOpen.Text", ci)
        mnuPrint.Text = gR.GetString("FHIS.mnuPrint.Text", ci)
        mnuEsci.Text = gR.GetString("FMAIN.mnuEsci.Text", ci)
        mnuOptions.Text = gR.GetString("FHIS.mnuOptions.Text", ci)
        mnuStoricoLegenda.Text = gR.GetString("FMAIN.mnuTrendLegenda.Text", ci)
        mnuStoricoData.Text = gR.GetString("FMAIN.mnuTrendData.Text", ci)
        mnuStoricoAdd.Text = gR.GetString("FTRD.mnuTrendAdd.Text", ci)
        mnuGrid.Text = gR.GetString("FTRD.mnuGrid.Text", ci)
        mnuXBand.Text = gR.GetString("FTRD.mnuXBand.Text", ci)
        mnuModify.Text = gR.GetString("FTRD.mnuModify.Text", ci)
        mnuTrendAdd.Text = gR.GetString("FTRD.mnuTrendAdd.Text", ci)
        mnuTrendAxisY.Text = gR.GetString("FTRD.mnuTrendAxisY.Text", ci)
        mnuVisible.Text = gR.GetString("FTRD.mnuVisible.Text", ci)
        mnuStatistic.Text = gR.GetString("FTRD.mnuStatistic.Text", ci)
        mnuView.Text = gR.GetString("FHIS.mnuView.Text", ci)
        mnuZoom100.Text = gR.GetString("FHIS.mnuZoom100.Text", ci)

        ttTrend.SetToolTip(pbPrint, gR.GetString("FTRD.pbPrint.tt", ci))
        ttTrend.SetToolTip(pbHome, gR.GetString("FTRD.pbHome.tt", ci))

        '... Carico dal file di configurazione gli ultimi parametri di visualizzazione
        CNF.ApriFile("")
        ' A stored value that is missing or is not a valid Boolean falls back to unchecked.
        Try : mnuStoricoLegenda.Checked = CType(CNF.LeggiNodo("Menu", "mnuStoricoLegenda.Checked", "False"), Boolean) : Catch ex As Exception : mnuStoricoLegenda.Checked = False : End Try
        Try : mnuStoricoData.Checked = CType(CNF.LeggiNodo("Menu", "mnuStoricoData.Checked", "False"), Boolean) : Catch ex As Exception : mnuStoricoData.Checked = False : End Try
        ' Both menus are then set to checked, so the form starts with the legend and statistics
        ' panel shown whatever value was read.
        mnuStoricoLegenda.Checked = True
        mnuStoricoData.Checked = True
        AggiornaLegenda()
        pnlLegenda.Visible = mnuStoricoLegenda.Checked

        selectedVar = -1
        pnlMedie.Visible = mnuStoricoData.Checked

        '... Resetto le medie ed inizializzo alcune variabili globali
        CancellaStatistiche()

        ' The absolute and visible Y limits start at the same default range. mnuZoom100_Click and
        ' mnuOpen_Click later rewrite both pairs together.
        historicLimits.graphFirstX = Date.Now
        historicLimits.graphIntervalX = graphLimits.DEF_INTERVAL_X
        historicLimits.graphMaxY = graphLimits.DEF_MAXIMUM_Y
        historicLimits.graphMinY = graphLimits.DEF_MINIMUM_Y
        historicLimits.graphMaxVisY = graphLimits.DEF_MAXIMUM_Y
        historicLimits.graphMinVisY = graphLimits.DEF_MINIMUM_Y
        historicLimits.graphFormatY = graphLimits.FORMAT_Y

        ' Raising the progress panel in the z-order lets it draw over the graph whenever it is
        ' made visible.
        pnlProgress.BringToFront()

        '... Inizializzo il grafico
        ClearTrend()

        '... Carica le informazioni sui file e le versioni
        fileS.Version = "2.10"                              ' versione-revisione
        ' The version is split by character position, which assumes the form "d.dd". "2.10" gives
        ' major 2 (char 1), minor 1 (char 3) and revis 0 (char 4), so Ver = 2*100 + 1*10 + 0 =
        ' 210.
        major = CType(Mid(fileS.Version, 1, 1), Integer)    ' versione corrente
        minor = CType(Mid(fileS.Version, 3, 1), Integer)
        revis = CType(Mid(fileS.Version, 4, 1), Integer)
        fileS.Ver = major * 100 + minor * 10 + revis
        ' Both working files use fixed names in the user's temp folder, so every run uses the same
        ' paths. frmStorico_Closing deletes them.
        fileTmp = Path.GetTempPath & "~tmpELdata.tmp"
        fileS.Name = Path.GetTempPath & "~tmpELsrg.tmp"

    End Sub

    ''' <summary>
    ''' Answering No cancels the close and leaves the open flag and the temporary files as they are.
    ''' Answering Yes clears the flag, saves it and removes the files.
    ''' </summary>
    Private Sub frmStorico_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        Dim msg As String
        Dim ttl As String
        Dim response As DialogResult

        msg = gR.GetString("FHIS.Uscire", ci)
        ttl = gR.GetString("FHIS.Text", ci)
        ' The window title replaces the {0} placeholder in the prompt text.
        msg = msg.Replace("{0}", ttl)
        response = MessageBox.Show(msg, ttl, MessageBoxButtons.YesNo, MessageBoxIcon.Question)
        If response = DialogResult.No Then
            e.Cancel = True
            Exit Sub
        End If

        CNF.ApriFile("")
        CNF.ScriviNodo("Generale", "EasyLogHis_Open", "False")
        CNF.SalvaFile()

        ' Cancella tutti i file temporanei creati durante lo storico
        Try
            ' Delete errors are swallowed, so a locked or already removed file does not stop the
            ' window from closing.
            If File.Exists(fileS.Name) Then Kill(fileS.Name)
        Catch ex As Exception
        End Try
        Try
            If File.Exists(fileTmp) Then Kill(fileTmp)
        Catch ex As Exception
        End Try
    End Sub

#End Region

#Region "MenuItem"

    '... ZOOM 100%
    Private Sub mnuZoom100_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuZoom100.Click
        ' With no variables on the graph there is nothing to scale, so the command does nothing.
        If grG1.Vars.Count = 0 Then Exit Sub

        Dim ct As Integer
        Dim Smax, Smin, diff As Double
        Dim maxminHard, minmaxHard As Double

        ' Cerca il valore limite fisico e lo applica anche come limite assoluto
        ' dell'asse Y
        Select Case historicLimits.graphFormatY
            ' The hard Y limits depend on the decimal format, and each extra decimal place divides
            ' the range by ten; for example, "0.0" allows -199.9 to 999.9. The "0" format takes
            ' the graphLimits constants.
            Case "0" : maxminHard = graphLimits.MAXIMUM_Y : minmaxHard = graphLimits.MINIMUM_Y
            Case "0.0" : maxminHard = 999.9 : minmaxHard = -199.9
            Case "0.00" : maxminHard = 99.99 : minmaxHard = -19.99
            Case "0.000" : maxminHard = 9.999 : minmaxHard = -1.999
        End Select

        ' The first variable replaces these seeds, so they stand only with no variables.
        Smax = 0.0
        Smin = 1000.0

        '... Carica i 1000 valori di massimo e minimo
        historicLimits.graphIntervalCountX = dataReaded.dateCount
        dataReaded.dateFirstVis = dataReaded.dateFirst
        historicLimits.graphFirstX = dataReaded.dateFirst
        LoadHistoricData(dataReaded.dateFirst, historicLimits.graphIntervalCountX, True)
        ' The scroll bar spans indices 0 to dateCount-1. Both step sizes equal dateCount, so a
        ' single click or page moves across the whole range.
        sbTime.Maximum = dataReaded.dateCount - 1
        sbTime.SmallChange = dataReaded.dateCount
        sbTime.LargeChange = dataReaded.dateCount

        '... Aggiorna i minimi ed i massimi relativi alle variabili
        AggiornaLegenda()

        '... Cerca i minimi massimi
        For ct = 0 To grG1.Vars.Count - 1
            ' The first variable (ct = 0) always seeds both extremes, and later ones only widen
            ' them. Smax ends as the highest StatMax and Smin as the lowest StatMin across all
            ' variables.
            If ct = 0 OrElse Smax < grG1.Vars(ct).StatMax Then Smax = grG1.Vars(ct).StatMax
            If ct = 0 OrElse Smin > grG1.Vars(ct).StatMin Then Smin = grG1.Vars(ct).StatMin
        Next

        '... Prepara il grafico automatico
        If Smax = Smin Then
            Select Case historicLimits.graphFormatY
                ' A flat signal would give a scale with zero height, so the range is widened by
                ' two units of the last shown decimal. With "0.0" and every value at 5, the range
                ' becomes 4.8 to 5.2.
                Case "0" : Smax = Smax + 2 : Smin = Smin - 2
                Case "0.0" : Smax = Smax + .2 : Smin = Smin - .2
                Case "0.00" : Smax = Smax + .02 : Smin = Smin - .02
                Case "0.000" : Smax = Smax + .002 : Smin = Smin - .002
            End Select
        Else
            ' Otherwise 10% of the span is added on each side and the result is rounded to the
            ' display format. With Smax 80 and Smin 20, diff is 6 and the scale runs from 14 to
            ' 86. Format and CType both use the current culture, so the decimal separator survives
            ' the round trip.
            diff = (Smax - Smin) * (10 / 100)
            Smax = Smax + diff
            Smax = CType(Format(Smax, historicLimits.graphFormatY), Double)
            Smin = Smin - diff
            Smin = CType(Format(Smin, historicLimits.graphFormatY), Double)

            ' Clamping to the hard limits applies only to the padded range, not to the flat case
            ' above.
            If Smax > maxminHard Then Smax = maxminHard
            If Smin < minmaxHard Then Smin = minmaxHard
        End If

        ' The absolute and visible limits are set equal, so after this command the Y axis shows
        ' the full calibrated range.
        historicLimits.graphMaxY = Smax
        historicLimits.graphMaxVisY = Smax
        historicLimits.graphMinY = Smin
        historicLimits.graphMinVisY = Smin

        ' The same values go to the graph's scale object so that the drawn axis matches
        ' historicLimits.
        g01trk01scale01.Max = Smax
        g01trk01scale01.DisplayMax = Smax
        g01trk01scale01.Min = Smin
        g01trk01scale01.DisplayMin = Smin

        With grG1
            ' X values are OLE Automation dates, counted in days as a Double. The window ends at
            ' the last sample and reaches graphIntervalX days back from it.
            .XMax = dataReaded.dateLast.ToOADate
            .XMin = .XMax - historicLimits.graphIntervalX
            .cstSetXDisplay(.XMin, .XMax)
        End With

        ' The visible X width is reset to the interval width so that it matches the window just
        ' set.
        historicLimits.graphIntervalVisX = historicLimits.graphIntervalX
        grG1.Refresh()
    End Sub

    '... AGGIUNGI
    Private Sub mnuStoricoAdd_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuStoricoAdd.Click
        ' Forwards to the trend add handler, passing that menu item as sender, so the command
        ' behaves as if that item had been clicked.
        mnuTrendAdd_Click(mnuTrendAdd, e)
    End Sub

#Region "File"

    '... STAMPA
    Private Sub mnuPrint_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuPrint.Click
        Dim ct As Integer

        ' A new PrintDocument is made on each call, so the PrintPage handler added below is
        ' attached only once, to this document.
        Dim pd As New Printing.PrintDocument
        ' Margins are in hundredths of an inch, so 39 is about 1 cm on each side.
        Dim mrg As New Printing.Margins(39, 39, 39, 39)

        With dlgPrint
            ' Reset clears any settings left from an earlier use of the dialog before page ranges,
            ' selection and print-to-file are turned off.
            .Reset()
            .AllowPrintToFile = False
            .AllowSelection = False
            .AllowSomePages = False
            .ShowHelp = False
            .Document = pd
        End With

        If dlgPrint.ShowDialog <> DialogResult.OK Then
            Exit Sub
        End If

        ' An exception from these settings or from printing is shown as a warning instead of
        ' propagating.
        Try
            With pd

                ' These settings are applied after the dialog closes, so they act on the printer
                ' the user picked.
                .DefaultPageSettings.Landscape = True

                If .PrinterSettings.SupportsColor Then
                    .DefaultPageSettings.Color = True
                End If

                .PrinterSettings.Copies = 1

                ' A4 is chosen only if the printer lists it; otherwise the printer's default paper
                ' size stays.
                For ct = 0 To .PrinterSettings.PaperSizes.Count - 1
                    If .PrinterSettings.PaperSizes(ct).Kind = Printing.PaperKind.A4 Then
                        .DefaultPageSettings.PaperSize = .PrinterSettings.PaperSizes(ct)
                        Exit For
                    End If
                Next

                .DefaultPageSettings.Margins = mrg
                ' With OriginAtMargins False, PrintPage coordinates start at the corner of the
                ' printable area rather than inside the margins.
                .OriginAtMargins = False
                AddHandler pd.PrintPage, AddressOf pd_PrintPage
                pd.Print()
            End With
        Catch ex As Exception
            'Il formato risulta non valido per la stampante selezionata.
            MessageBox.Show(ex.Message, gR.GetString("GEN.Errore", ci), MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
    End Sub

    '... APRI
    Private Sub mnuOpen_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuOpen.Click

        Dim filtro As Integer
        Dim response As DialogResult
        Dim ttl As String
        Dim msg As String
        Dim ind As Integer
        Dim filT As String
        Dim lastDir As String

        '... Carca l'ultimo file aperto
        CNF.ApriFile("")
        ' LoggedFile is compared with the chosen path below, and choosing that same file is
        ' refused.
        Dim ult_file_open As String = CNF.LeggiNodo("Salva", "LoggedFile", String.Empty)
        Dim defextension As String = CNF.LeggiNodo("Salva", "ExportFile.DefaultExtension", "csv")
        ' FilterIndex counts from 1, so csv, tsv and txt map to the first three filter entries
        ' built below. Any other extension leaves filtro at 0.
        Select Case defextension
            Case "csv" : filtro = 1
            Case "tsv" : filtro = 2
            Case "txt" : filtro = 3
        End Select

        '... Carica l'ultima directory salvata
        lastDir = CNF.LeggiNodo("Salva", "LastDir", "None")
        ' A missing directory, or the "None" default when no directory was saved, falls back to
        ' the desktop.
        If Not IO.Directory.Exists(lastDir) Then lastDir = Environment.GetFolderPath(Environment.SpecialFolder.Desktop)

        '... Prepara i filtri
        filT = gR.GetString("GEN.LogCsv", ci)
        ' Four entries are joined with "|", and the last one is for all files. Each resource
        ' string must hold its own description|pattern pair for the filter to be valid.
        filT = filT & "|" & gR.GetString("GEN.LogTsv", ci)
        filT = filT & "|" & gR.GetString("GEN.LogTxt", ci)
        filT = filT & "|" & gR.GetString("GEN.LogAll", ci)

        '... Apre la dialog
        With dlgOpen
            .InitialDirectory = lastDir
            .DefaultExt = defextension
            ' The dialog does not check paths or files, so a typed name that does not exist is
            ' caught only by the File.Exists test after it.
            .CheckFileExists = False
            .CheckPathExists = False
            .FileName = "*." & defextension
            .Filter = filT
            .FilterIndex = filtro
            response = .ShowDialog()
        End With

        If response <> DialogResult.OK Then Exit Sub

        '... Controlla che il file esista
        If Not File.Exists(dlgOpen.FileName) Then
            msg = gR.GetString("FHIS.mnuOpen.msg01", ci)
            msg = msg.Replace("{0}", dlgOpen.FileName)
            ttl = gR.GetString("GEN.Errore", ci)
            response = System.Windows.Forms.MessageBox.Show(msg, ttl, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If

        '... Controlla che il file non sia già quello ultimo usato
        If dlgOpen.FileName = ult_file_open Then
            ' Only an exact string match with LoggedFile is refused. The warning adds the msg03
            ' text after a carriage return.
            msg = gR.GetString("FHIS.mnuOpen.msg02", ci)
            msg = msg.Replace("{0}", dlgOpen.FileName)
            msg = msg & vbCr & gR.GetString("FHIS.mnuOpen.msg03", ci)
            ttl = gR.GetString("GEN.Errore", ci)
            response = System.Windows.Forms.MessageBox.Show(msg, ttl, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If

        fileAperto = dlgOpen.FileName

        ' Only the part after the last backslash is kept. With no backslash, LastIndexOf returns
        ' -1 and the whole string is kept.
        ind = fileAperto.LastIndexOf("\")
        fileAperto = fileAperto.Substring(ind + 1)

        '... Copia il file
        If SourceFileCopy(dlgOpen.FileName) = False Then
            ' A failed copy stops the command before any conversion runs.
            msg = gR.GetString("FHIS.mnuOpen.msg03", ci)
            ttl = gR.GetString("GEN.Errore", ci)
            response = System.Windows.Forms.MessageBox.Show(msg, ttl, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If

        '... Carica il file
        If FileConvert(fileS.Name) = False Then
            ' FileConvert leaves the progress panel shown when it fails.
            pnlProgress.Visible = False
            msg = gR.GetString("FHIS.mnuOpen.msg04", ci)
            msg = msg.Replace("{0}", dlgOpen.FileName)
            ttl = gR.GetString("GEN.Errore", ci)
            response = System.Windows.Forms.MessageBox.Show(msg, ttl, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If

        '... Cancella il file temporaneo
        Try
            ' After a successful conversion the temporary file is deleted at once. A failed delete
            ' is ignored, and frmStorico_Closing tries again.
            If File.Exists(fileS.Name) Then Kill(fileS.Name)
        Catch ex As Exception
        End Try

        '... Ricarica il grafico
        setGraphVars()
        refreshGraph()
        AggiornaLegenda()
        pnlLegenda.Visible = mnuStoricoLegenda.Checked
        pnlMedie.Visible = mnuStoricoData.Checked

        '... Resetto le medie
        lblAvrg.Text = String.Empty
        lblAvrgVisible.Text = String.Empty
        lblMax.Text = String.Empty
        lblMaxVisible.Text = String.Empty
        lblMin.Text = String.Empty
        lblMinVisible.Text = String.Empty

        '... Cerco il massimo ed il minimo con i quali calibro il grafico
        Dim Smax, Smin, diff As Double
        Dim maxminHard, minmaxHard As Double

        ' These are the same format-dependent hard limits used in mnuZoom100_Click.
        Select Case historicLimits.graphFormatY
            Case "0" : maxminHard = graphLimits.MAXIMUM_Y : minmaxHard = graphLimits.MINIMUM_Y
            Case "0.0" : maxminHard = 999.9 : minmaxHard = -199.9
            Case "0.00" : maxminHard = 99.99 : minmaxHard = -19.99
            Case "0.000" : maxminHard = 9.999 : minmaxHard = -1.999
        End Select

        Smax = 0.0
        Smin = 1000.0

        '... Carica i 1000 valori di massimo e minimo
        historicLimits.graphIntervalCountX = dataReaded.dateCount
        dataReaded.dateFirstVis = dataReaded.dateFirst
        historicLimits.graphFirstX = dataReaded.dateFirst
        LoadHistoricData(dataReaded.dateFirst, historicLimits.graphIntervalCountX, True)
        sbTime.Maximum = dataReaded.dateCount - 1
        sbTime.SmallChange = dataReaded.dateCount
        sbTime.LargeChange = dataReaded.dateCount

        ' ind, already used above for the file name, is reused here as the loop index, and the
        ' first variable seeds both extremes.
        For ind = 0 To grG1.Vars.Count - 1
            If ind = 0 OrElse Smax < grG1.Vars(ind).StatMax Then Smax = grG1.Vars(ind).StatMax
            If ind = 0 OrElse Smin > grG1.Vars(ind).StatMin Then Smin = grG1.Vars(ind).StatMin
        Next

        '... Prepara il grafico automatico
        If Smax = Smin Then
            ' Unlike mnuZoom100_Click, a flat signal is widened by one unit on each side whatever
            ' the format, so values all at 5 give a scale from 4 to 6.
            Smax = Smax + 1
            Smin = Smin - 1
        Else
            diff = (Smax - Smin) * (10 / 100)
            Smax = Smax + diff
            Smax = CType(Format(Smax, historicLimits.graphFormatY), Double)
            Smin = Smin - diff
            Smin = CType(Format(Smin, historicLimits.graphFormatY), Double)

            If Smax > maxminHard Then Smax = maxminHard
            If Smin < minmaxHard Then Smin = minmaxHard
        End If

        historicLimits.graphMaxY = Smax
        historicLimits.graphMaxVisY = Smax
        historicLimits.graphMinY = Smin
        historicLimits.graphMinVisY = Smin

        g01trk01scale01.Max = Smax
        g01trk01scale01.DisplayMax = Smax
        g01trk01scale01.Min = Smin
        g01trk01scale01.DisplayMin = Smin

        ' As in mnuZoom100_Click, the X window ends at the file's last date and is graphIntervalX
        ' days wide.
        With grG1
            .XMax = dataReaded.dateLast.ToOADate
            .XMin = .XMax - historicLimits.graphIntervalX
            .cstSetXDisplay(.XMin, .XMax)
        End With

        historicLimits.graphIntervalVisX = historicLimits.graphIntervalX
        grG1.Refresh()
    End Sub

#End Region

#Region "View"

    '... LEGENDA
    Private Sub mnuStoricoLegenda_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuStoricoLegenda.Click
        ' Hiding the legend first hides the statistics box. mnuStoricoData_Click exits early when
        ' the legend is unchecked, so it must run while the legend is still checked. Showing the
        ' legend again leaves the statistics box off.
        If mnuStoricoLegenda.Checked Then
            If mnuStoricoData.Checked Then
                mnuStoricoData_Click(mnuStoricoData, Nothing)
            End If
            mnuStoricoLegenda.Checked = False
        Else
            mnuStoricoLegenda.Checked = True
        End If
        pnlLegenda.Visible = mnuStoricoLegenda.Checked

        ' The new state is saved under the same Menu key that frmStorico_Load reads.
        CNF.ApriFile("")
        CNF.ScriviNodo("Menu", "mnuStoricoLegenda.Checked", mnuStoricoLegenda.Checked.ToString)
        CNF.SalvaFile()
    End Sub

    '... MEDIE
    Private Sub mnuStoricoData_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuStoricoData.Click
        Dim lft As Integer = 0
        ' The statistics box can be toggled only while the legend is shown.
        If mnuStoricoLegenda.Checked = False Then Exit Sub

        ' Both buttons are hidden while they are moved and are shown again at the end of the
        ' handler.
        pbPrint.Visible = False
        pbHome.Visible = False

        If mnuStoricoData.Checked Then
            mnuStoricoData.Checked = False
        Else
            mnuStoricoData.Checked = True
        End If
        If mnuStoricoData.Checked Then
            ' With statistics shown, the panel fits the group box plus one filler and the buttons
            ' sit 8 px to the right of the box. With statistics hidden, the panel shrinks to the
            ' button bar plus two fillers and the buttons start at 32.
            pnlMedie.Height = 4 + gbStatistic.Height + pnlFill.Height
            lft = gbStatistic.Width + 8
        Else
            pnlMedie.Height = pnlButtons.Height + pnlFill.Height * 2
            lft = 32
        End If

        gbStatistic.Visible = mnuStoricoData.Checked
        pbPrint.Left = lft
        ' pbHome stays 56 px to the right of pbPrint in both layouts.
        pbHome.Left = lft + 56
        pbPrint.Visible = True
        pbHome.Visible = True

        CNF.ApriFile("")
        CNF.ScriviNodo("Menu", "mnuStoricoData.Checked", mnuStoricoData.Checked.ToString)
        CNF.SalvaFile()
    End Sub

#End Region

    Private Sub mnuEsci_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuEsci.Click
        ' Close raises the Closing event, so leaving through this menu goes through the same
        ' confirmation prompt.
        Me.Close()
    End Sub

#End Region

End Class
