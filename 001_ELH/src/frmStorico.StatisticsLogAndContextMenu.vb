Imports System.IO

Partial Public Class frmStorico
    Inherits System.Windows.Forms.Form

#Region " Grafico e statistiche "

    ' Svuota il grafico e lo imposta sui limiti storici correnti
    Friend Sub ClearTrend()
        ' Empties every plotted variable and resets the Y scale and the time axis from
        ' historicLimits. Elsewhere the chart is rebuilt after the data is loaded again.
        grG1.cstClearAll()
        With g01trk01scale01
            .LabelFormat = historicLimits.graphFormatY
            .Max = historicLimits.graphMaxY
            ' Here the shown Y range is the full Max..Min. mnuTrendAxisY_Click instead uses
            ' graphMaxVisY/graphMinVisY, so calling this drops any Y zoom chosen there.
            .DisplayMax = historicLimits.graphMaxY
            .Min = historicLimits.graphMinY
            .DisplayMin = historicLimits.graphMinY
        End With
        With grG1
            .XMin = historicLimits.graphFirstX.ToOADate
            ' OLE dates count days, so graphIntervalX is a span in days: 0.25 gives a six-hour
            ' window starting at graphFirstX.
            .XMax = .XMin + historicLimits.graphIntervalX
            ' The shown range becomes the whole XMin..XMax. DisplayStatistic then takes its
            ' "visible" figures over this same window.
            .cstSetXDisplay(.XMin, .XMax)
        End With
        grG1.Refresh()
    End Sub

    ''' <summary>
    ''' DisplayStatistic calls this first, so an early exit or an empty read leaves blank labels
    ''' rather than the figures of the previous variable.
    ''' </summary>
    Friend Sub CancellaStatistiche()
        lblMax.Text = String.Empty
        lblMin.Text = String.Empty
        lblAvrg.Text = String.Empty
        lblMaxVisible.Text = String.Empty
        lblMinVisible.Text = String.Empty
        lblAvrgVisible.Text = String.Empty
    End Sub

    ' Massimo, minimo e media della variabile su tutto il file e sull'intervallo visualizzato
    Friend Sub DisplayStatistic(ByVal varNr As Integer)
        Dim i, nAll, nVis As Integer
        Dim fileNumber As Integer
        Dim pData As DateTime
        ' FileGet fills the array by its length, so it must hold varsCount values to match each
        ' record that FileConvert wrote: a DateTime followed by one Single per variable.
        Dim pValues() As Single = New Single(dataReaded.varsCount - 1) {}
        Dim v, x As Double
        Dim maxAll, minAll, sumAll, maxVis, minVis, sumVis As Double

        CancellaStatistiche()
        ' No selection (-1), an unused slot or no converted file leaves all six labels blank.
        If varNr < 0 OrElse Not Variabile(varNr).Used OrElse Not File.Exists(fileTmp) Then Exit Sub

        fileNumber = FreeFile()
        FileOpen(fileNumber, fileTmp, OpenMode.Binary, OpenAccess.Read)
        For i = 0 To dataReaded.dateCount - 1
            FileGet(fileNumber, pData)
            FileGet(fileNumber, pValues)
            ' Index maps the trend slot to its column in the record. Slot and column are equal
            ' only when FileConvert assigns them itself.
            v = pValues(Variabile(varNr).Index)
            ' Testing nAll = 0 seeds max and min with the first sample, so no sentinel is needed.
            ' For samples -5 and -3 the max is -3, not 0.
            If nAll = 0 OrElse v > maxAll Then maxAll = v
            If nAll = 0 OrElse v < minAll Then minAll = v
            sumAll += v
            nAll += 1
            x = pData.ToOADate
            ' Both ends are inclusive, and the window is the chart's current
            ' XDisplayMin..XDisplayMax. The "visible" figures therefore follow the shown range,
            ' while the other three cover the whole file.
            If x >= grG1.XDisplayMin And x <= grG1.XDisplayMax Then
                If nVis = 0 OrElse v > maxVis Then maxVis = v
                If nVis = 0 OrElse v < minVis Then minVis = v
                sumVis += v
                nVis += 1
            End If
        Next
        FileClose(fileNumber)

        ' With no records both averages would divide by zero. With records but none inside the
        ' shown window, only the whole-file labels are filled. Example: values 2, 4, 9 give max 9,
        ' min 2 and average 5, formatted like the axis labels.
        If nAll = 0 Then Exit Sub
        lblMax.Text = Format(maxAll, historicLimits.graphFormatY)
        lblMin.Text = Format(minAll, historicLimits.graphFormatY)
        lblAvrg.Text = Format(sumAll / nAll, historicLimits.graphFormatY)
        If nVis = 0 Then Exit Sub
        lblMaxVisible.Text = Format(maxVis, historicLimits.graphFormatY)
        lblMinVisible.Text = Format(minVis, historicLimits.graphFormatY)
        lblAvrgVisible.Text = Format(sumVis / nVis, historicLimits.graphFormatY)
    End Sub

    ' Un click sulla legenda seleziona la variabile
    Private Sub lblLeg_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lblLeg00.MouseDown, lblLeg01.MouseDown, lblLeg02.MouseDown, lblLeg03.MouseDown, lblLeg04.MouseDown, lblLeg05.MouseDown, lblLeg06.MouseDown, lblLeg07.MouseDown, lblLeg08.MouseDown, lblLeg09.MouseDown, lblLeg10.MouseDown, lblLeg11.MouseDown
        lblSender = CType(sender, System.Windows.Forms.Label)
        ' The slot comes from the label name: Substring(6) skips "lblLeg", so "lblLeg07" gives 7.
        ' A renamed label would break this or make CInt throw.
        selectedVar = CInt(lblSender.Name.Substring(6))
        DisplayStatistic(selectedVar)
    End Sub

#End Region

#Region " Conversione del file registrato "

    ''' <summary>
    ''' Overwrites fileS.Name with the source. Any exception (missing source, locked target, bad
    ''' path) is turned into False.
    ''' </summary>
    Friend Function SourceFileCopy(ByVal sourceFile As String) As Boolean
        Try
            File.Copy(sourceFile, fileS.Name, True)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ' Legge il file registrato (testo) e lo scrive nel file temporaneo binario fileTmp:
    ' per ogni campione la data e un Single per variabile.
    '   riga 1: Version<sep>d.dd
    '   riga 2: Date<sep>Time<sep>nome variabile 1<sep>...
    '   riga 3: Type<sep><sep>lettera tipo variabile 1 (A, D, L, B)<sep>...
    '   righe seguenti: data<sep>ora<sep>valore 1<sep>...
    Friend Function FileConvert(ByVal fileName As String) As Boolean
        Dim lines() As String
        Dim fields() As String
        Dim i, j, fileNumber As Integer
        Dim ver As Integer
        Dim pData As DateTime
        Dim pValues() As Single
        ' dataReaded and fileTmp change only once the whole file has been read
        Dim dr As data_readed
        ' Records go to this side file first. The existing fileTmp and dataReaded stay usable
        ' until the whole conversion has succeeded.
        Dim fileNew As String = fileTmp & ".new"
        Dim done As Boolean

        Try
            lines = File.ReadAllLines(fileName)
            ' Five lines is the least possible: three header rows plus the two samples needed for
            ' dateStep.
            If lines.Length < 5 Then Return False

            ' Il separatore e' il primo carattere dopo "Version"
            If Not lines(0).StartsWith("Version") Or lines(0).Length < 12 Then Return False
            ' The minimum length of 12 fits "Version", one separator and "d.dd".
            fileS.Separator = lines(0).Chars(7)
            fields = lines(0).Split(fileS.Separator)
            ' "d.dd" becomes a three-digit number: "1.23" gives 1*100 + 2*10 + 3 = 123. A file
            ' newer than fileS.Ver is refused, and a non-digit makes CInt throw, which is caught
            ' as False.
            ver = CInt(Mid(fields(1), 1, 1)) * 100 + CInt(Mid(fields(1), 3, 1)) * 10 + CInt(Mid(fields(1), 4, 1))
            If ver > fileS.Ver Then Return False

            fields = lines(1).Split(fileS.Separator)
            ' The first two fields are the Date and Time headers; every later field names one
            ' variable.
            dr.varsCount = fields.Length - 2
            If dr.varsCount < 1 Then Return False
            ReDim dr.varName(dr.varsCount - 1)
            Array.Copy(fields, 2, dr.varName, 0, dr.varsCount)

            fields = lines(2).Split(fileS.Separator)
            If fields.Length <> dr.varsCount + 2 Then Return False
            dr.varType = String.Join(String.Empty, fields, 2, dr.varsCount)
            ' Trim strips allowed letters only from the ends, so any other letter anywhere leaves
            ' a non-empty remainder. The length test catches a field of more than one letter, for
            ' example "AD".
            If dr.varType.Trim("ADLB".ToCharArray).Length > 0 Or dr.varType.Length <> dr.varsCount Then Return False
            fileS.VarType = dr.varType
        Catch ex As Exception
            Return False
        End Try

        pnlProgress.Visible = True
        lblProgress.Text = gR.GetString("FHIS.lblProgress.Text", ci)
        pbProgress.Minimum = 0
        pbProgress.Maximum = lines.Length - 3
        pbProgress.Value = 0

        ' A file opened in binary mode is not truncated, so a leftover .new from an earlier run is
        ' removed first.
        If File.Exists(fileNew) Then Kill(fileNew)
        fileNumber = FreeFile()
        FileOpen(fileNumber, fileNew, OpenMode.Binary, OpenAccess.Write)
        pValues = New Single(dr.varsCount - 1) {}
        dr.dateCount = 0
        Try
            For i = 3 To lines.Length - 1
                ' Blank lines, such as a trailing one, are skipped and not counted as samples.
                If lines(i).Trim = String.Empty Then Continue For
                fields = lines(i).Split(fileS.Separator)
                ' A Return inside this Try still runs Finally, which closes and deletes the .new
                ' file because done is still False.
                If fields.Length <> dr.varsCount + 2 Then Return False
                ' CDate and CSng parse with the current culture. A value they cannot read throws,
                ' and the whole file is refused.
                pData = CDate(fields(0) & " " & fields(1))
                For j = 0 To dr.varsCount - 1
                    pValues(j) = CSng(fields(j + 2))
                Next
                If dr.dateCount = 0 Then
                    dr.dateFirst = pData
                ElseIf dr.dateCount = 1 Then
                    ' The step is the gap in days between the first two samples: 10:00:00 and
                    ' 10:00:01 give about 1.157E-05. Equal or decreasing times are refused, but
                    ' only these two samples are checked.
                    dr.dateStep = pData.ToOADate - dr.dateFirst.ToOADate
                    If dr.dateStep <= 0 Then Return False
                End If
                dr.dateLast = pData
                FilePut(fileNumber, pData)
                FilePut(fileNumber, pValues)
                dr.dateCount += 1

                pbProgress.Value = i - 3
                ' The percentage text is redrawn only every hundredth line. Example: Maximum 2000
                ' and Value 997 show 49 % by integer division. Maximum is at least 2 here, since
                ' at least five lines were read.
                If i Mod 100 = 0 Then
                    lblProgressVal.Text = (pbProgress.Value * 100 \ pbProgress.Maximum).ToString & " %"
                    pnlProgress.Refresh()
                End If
            Next
            If dr.dateCount < 2 Then Return False
            done = True
        Catch ex As Exception
            Return False
        Finally
            FileClose(fileNumber)
            ' Every failure path removes the partial side file; only a finished conversion keeps
            ' it for the move below.
            If Not done Then File.Delete(fileNew)
        End Try
        ' Un file con le stesse variabili del precedente tiene la scelta fatta
        Dim keep As Boolean = dataReaded.varName IsNot Nothing AndAlso String.Join(fileS.Separator, dataReaded.varName) = String.Join(fileS.Separator, dr.varName)
        ' File.Move fails when the target exists, so the old fileTmp is deleted first and replaced
        ' only now.
        If File.Exists(fileTmp) Then Kill(fileTmp)
        File.Move(fileNew, fileTmp)
        dataReaded = dr

        ' Altrimenti vengono visualizzate le prime dodici variabili
        If Not keep Then
            For i = 0 To Variabile.Length - 1
                ' Slots from NUMERO_VARIABILI_TREND upward, or beyond the file's variables, become
                ' unused. Example: a file with 5 variables uses slots 0 to 4.
                Variabile(i).Used = i < NUMERO_VARIABILI_TREND And i < dr.varsCount
                If Variabile(i).Used Then
                    Variabile(i).Index = i
                    Variabile(i).Name = dr.varName(i)
                    ' The letter's position in "ADLB" becomes the enum value: A=0, D=1, L=2, B=3.
                    Variabile(i).Type = CType("ADLB".IndexOf(dr.varType.Chars(i)), VariableType)
                End If
            Next
        End If

        ' Slot meanings may have changed, so no variable stays selected after a load.
        selectedVar = -1
        pnlProgress.Visible = False
        Return True
    End Function

#End Region

#Region " Menu contestuale "

    Private Sub mnuTrendAdd_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuTrendAdd.Click
        ' Senza un file aperto non ci sono variabili da scegliere
        If dataReaded.varsCount = 0 Then Exit Sub

        ' Cleared before the dialog, so only a change made while it is open causes the rebuild
        ' below.
        refreshTrend = False
        frmTrendOptOpen = _frmTrendOptOpen.Add
        Dim frm As New frmTrendOpt
        frm.ShowDialog(Me)
        If Not refreshTrend Then Exit Sub

        setGraphVars()
        refreshGraph()
        AggiornaLegenda()
        selectedVar = -1
        LoadAfterDateChange(grG1.XMin, grG1.XMax)
        ' The current width is stored so ClearTrend later restores the same span. With selectedVar
        ' at -1, the DisplayStatistic call below only blanks the labels.
        historicLimits.graphIntervalX = grG1.XMax - grG1.XMin
        grG1.Refresh()
        DisplayStatistic(selectedVar)
    End Sub

    Private Sub mnuModify_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuModify.Click
        If selectedVar = -1 Then Exit Sub

        frmTrendOptOpen = _frmTrendOptOpen.Modify
        Dim frm As New frmTrendOpt
        frm.ShowDialog(Me)
        AggiornaLegenda()
    End Sub

    Private Sub mnuTrendAxisY_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuTrendAxisY.Click
        Dim oldLimits As graphLimits = historicLimits

        Dim frm As New frmGraphSetting
        frm.ShowDialog(Me)
        ' Solo OK scrive historicLimits
        If historicLimits.Equals(oldLimits) Then Exit Sub

        With g01trk01scale01
            .LabelFormat = historicLimits.graphFormatY
            .Max = historicLimits.graphMaxY
            ' Unlike ClearTrend, the shown range is the visible pair inside Max..Min, so a Y zoom
            ' set in the dialog is kept.
            .DisplayMax = historicLimits.graphMaxVisY
            .Min = historicLimits.graphMinY
            .DisplayMin = historicLimits.graphMinVisY
        End With
        grG1.Refresh()
        ' The labels are formatted again because graphFormatY may have changed.
        DisplayStatistic(selectedVar)
    End Sub

    Private Sub mnuXBand_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuXBand.Click
        If mnuXBand.Checked Then
            ' La chiusura della finestra chiama CloseXBand
            fBAND.Close()
            Exit Sub
        End If
        ' With no plotted variables no band is created.
        If grG1.Vars.Count = 0 Then Exit Sub

        mnuXBand.Checked = True
        ' The band starts with zero width, so it draws nothing until its limits are given.
        g01bi01.StartValue = 0
        g01bi01.StopValue = 0
        ' Guards against adding the same band item twice when the menu is used again.
        If Not grG1.XBands.Contains(g01bi01) Then grG1.XBands.Add(g01bi01)
        bandAction = bandActions.Create
        fBAND = New frmBand
        ' Shown modeless, so the chart stays usable while the band form is open.
        fBAND.Show(Me)
    End Sub

    Public Sub CloseXBand()
        ' Undoes everything mnuXBand_Click set up: the band mode, the band on the chart and the
        ' menu check.
        bandAction = bandActions.None
        grG1.XBands.Remove(g01bi01)
        mnuXBand.Checked = False
        grG1.Refresh()
    End Sub

    Private Sub mnuVisible_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuVisible.Click
        If selectedVar = -1 Then Exit Sub

        ' selectedVar indexes grG1.Vars directly, so legend slot n must be the n-th plotted
        ' variable.
        grG1.Vars(selectedVar).Visible = Not grG1.Vars(selectedVar).Visible
        mnuVisible.Checked = grG1.Vars(selectedVar).Visible
        grG1.Refresh()
    End Sub

    Private Sub mnuStatistic_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuStatistic.Click
        If selectedVar = -1 Then Exit Sub

        DisplayStatistic(selectedVar)
    End Sub

    Private Sub mnuGrid_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuGrid.Click
        mnuGrid.Checked = Not mnuGrid.Checked
        ' The menu check is the only record of the grid state.
        grG1.GridVisible = mnuGrid.Checked
        grG1.Refresh()
    End Sub

    Private Sub mnuCont_Popup(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuCont.Popup
        ' Runs each time the menu opens. AndAlso keeps Vars from being indexed with -1 when
        ' nothing is selected.
        mnuVisible.Checked = selectedVar <> -1 AndAlso grG1.Vars(selectedVar).Visible
    End Sub

#End Region

End Class
