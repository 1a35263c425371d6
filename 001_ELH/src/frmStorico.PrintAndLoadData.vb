Imports CSTSOFT.Win.TrendComponent
Imports System.Exception
Imports Forms = System.Windows.Forms

Partial Public Class frmStorico
    Inherits System.Windows.Forms.Form

#Region " Routine Stampa    "

    ' stampa dei dati, evento handler
    Private Sub pd_PrintPage(ByVal sender As Object, ByVal pd_ev As System.Drawing.Printing.PrintPageEventArgs)
        Dim fontTitle As Font
        Dim brush As System.Drawing.Brush = System.Drawing.Brushes.Black
        Dim pen As Pen
        Dim legendHeight As Single
        Dim graphX, graphY As Single 'Dimensioni del grafico
        Dim graphWidth, graphHeight As Single 'dimensioni gr.
        Dim textVIntervals() As Single
        Dim textHIntervals() As Single
        Dim legendTop, legendWidth As Single
        Dim ce As Integer
        Dim stringTitle As String
        Dim textSize As Drawing.SizeF
        Dim margins As Single 'margini
        Dim gInt As System.Drawing.Rectangle
        Dim imG As System.Drawing.Bitmap
        Dim graphRect As System.Drawing.Rectangle
        Dim lsColorWidth, lsColorHeight As Single ' dimensioni simbolo colore


        ' Width and height of the landscape page inside the margins.
        Const printWidth As Single = 1090.567
        Const printHeight As Single = 747.5799

        margins = 39
        ReDim textHIntervals(10)
        ReDim textVIntervals(10)

        'creazione dei font
        On Error GoTo err
        ' The same page in points scaled by 0.72 from hundredths of an inch: libgdiplus drops text
        ' drawn beyond the page size in points when the unit is hundredths of an inch.
        pd_ev.Graphics.PageUnit = GraphicsUnit.Point
        pd_ev.Graphics.ScaleTransform(0.72F, 0.72F)
        fontTitle = New Font("Arial", 24, FontStyle.Regular)


        'stampo titolo
        stringTitle = Main.gR.GetString("FHIS.Print.01", Main.ci)

        Dim ft As String
        ft = stringTitle.Replace("{0}", Main.fileAperto)
        textSize = pd_ev.Graphics.MeasureString(ft, fontTitle)

        Dim x As Single
        Dim y As Single
        ' This centres the title horizontally between the margins.
        x = margins + (printWidth - textSize.Width) / 2
        y = margins
        pd_ev.Graphics.DrawString(ft, fontTitle, brush, x, y)

        legendTop = margins + textSize.Height 'The room left for margins and Title

        'ora trovo la larghezza maggiore fra tutte le leggende
        fontTitle.Dispose()
        fontTitle = New Font("Arial", 12, FontStyle.Regular)
        legendWidth = 0
        ' Only the first twelve variables get a legend entry, and any beyond lblLeg11 are left out
        ' of the printout.
        ce = grG1.Vars.Count
        If ce > 0 Then 'variable 0
            textSize = pd_ev.Graphics.MeasureString(lblLeg00.Text, fontTitle)
            If legendWidth < textSize.Width Then legendWidth = textSize.Width
        End If
        If ce > 1 Then 'variable 1
            textSize = pd_ev.Graphics.MeasureString(lblLeg01.Text, fontTitle)
            If legendWidth < textSize.Width Then legendWidth = textSize.Width
        End If
        If ce > 2 Then 'variable 2
            textSize = pd_ev.Graphics.MeasureString(lblLeg02.Text, fontTitle)
            If legendWidth < textSize.Width Then legendWidth = textSize.Width
        End If
        If ce > 3 Then 'variable 3
            textSize = pd_ev.Graphics.MeasureString(lblLeg03.Text, fontTitle)
            If legendWidth < textSize.Width Then legendWidth = textSize.Width
        End If
        If ce > 4 Then 'variable 4
            textSize = pd_ev.Graphics.MeasureString(lblLeg04.Text, fontTitle)
            If legendWidth < textSize.Width Then legendWidth = textSize.Width
        End If
        If ce > 5 Then 'variable 5
            textSize = pd_ev.Graphics.MeasureString(lblLeg05.Text, fontTitle)
            If legendWidth < textSize.Width Then legendWidth = textSize.Width
        End If
        If ce > 6 Then 'variable 6
            textSize = pd_ev.Graphics.MeasureString(lblLeg06.Text, fontTitle)
            If legendWidth < textSize.Width Then legendWidth = textSize.Width
        End If
        If ce > 7 Then 'variable 7
            textSize = pd_ev.Graphics.MeasureString(lblLeg07.Text, fontTitle)
            If legendWidth < textSize.Width Then legendWidth = textSize.Width
        End If
        If ce > 8 Then 'variable 8
            textSize = pd_ev.Graphics.MeasureString(lblLeg08.Text, fontTitle)
            If legendWidth < textSize.Width Then legendWidth = textSize.Width
        End If
        If ce > 9 Then 'variable 9
            textSize = pd_ev.Graphics.MeasureString(lblLeg09.Text, fontTitle)
            If legendWidth < textSize.Width Then legendWidth = textSize.Width
        End If
        If ce > 10 Then 'variable 10
            textSize = pd_ev.Graphics.MeasureString(lblLeg10.Text, fontTitle)
            If legendWidth < textSize.Width Then legendWidth = textSize.Width
        End If
        If ce > 11 Then 'variable 11
            textSize = pd_ev.Graphics.MeasureString(lblLeg11.Text, fontTitle)
            If legendWidth < textSize.Width Then legendWidth = textSize.Width
        End If
        ' This is the height of the last text measured. With no variables it is the 24-point title
        ' height, not a legend line height.
        legendHeight = textSize.Height

        'dimensioni dei titoli assi
        stringTitle = Main.gR.GetString("FHIS.Print.02", Main.ci)
        textSize = pd_ev.Graphics.MeasureString(stringTitle, fontTitle)
        ' textVIntervals(0) is the left edge of the legend box, whose right edge is at margins +
        ' printWidth. The box is the widest legend text plus 2.5 cm wide.
        textVIntervals(0) = margins + printWidth - 2.5 * 39.36996 - legendWidth 'distanza di 2.5 cm dalla leg.
        textHIntervals(0) = margins + legendWidth + 0.5 * 39.36996 'distanza di 0.5 cm dalla leg.
        textVIntervals(1) = textSize.Width 'width of titles
        textHIntervals(1) = legendHeight * (ce + 1) + 1.5 * 39.36996
        textVIntervals(2) = textVIntervals(0) + (margins + printWidth - textVIntervals(0) - textVIntervals(1)) / 2 ' left
        ' textHIntervals(2) is the top of the legend box. It is placed so the box is roughly
        ' centred vertically.
        textHIntervals(2) = textHIntervals(0) + (printHeight - textHIntervals(1)) / 2 ' top


        pd_ev.Graphics.DrawString(stringTitle, fontTitle, brush, textVIntervals(2), textHIntervals(2) - legendHeight)

        'rettangolo
        pen = New Pen(Color.Black, 1)

        textVIntervals(3) = margins + printWidth
        textHIntervals(3) = textHIntervals(2)
        ' The box is one legend line per variable tall, plus 1 cm of padding.
        textHIntervals(4) = textHIntervals(3) + legendHeight * ce + 1 * 39.36996

        pd_ev.Graphics.DrawRectangle(pen, textVIntervals(0), textHIntervals(3), textVIntervals(3) - textVIntervals(0), textHIntervals(4) - textHIntervals(3))

        'prepare the rectangle for the legends
        textVIntervals(4) = textVIntervals(0) + 0.5 * 39.36996
        textHIntervals(5) = textHIntervals(3) + 0.5 * 39.36996
        'draw legends
        With pd_ev.Graphics
            If ce > 0 Then 'variable 0
                .DrawString(lblLeg00.Text, fontTitle, brush, textVIntervals(4), textHIntervals(5))
                textHIntervals(5) += legendHeight
            End If
            If ce > 1 Then 'variable 1
                .DrawString(lblLeg01.Text, fontTitle, brush, textVIntervals(4), textHIntervals(5))
                textHIntervals(5) += legendHeight
            End If
            If ce > 2 Then 'variable 2
                .DrawString(lblLeg02.Text, fontTitle, brush, textVIntervals(4), textHIntervals(5))
                textHIntervals(5) += legendHeight
            End If
            If ce > 3 Then 'variable 3
                .DrawString(lblLeg03.Text, fontTitle, brush, textVIntervals(4), textHIntervals(5))
                textHIntervals(5) += legendHeight
            End If
            If ce > 4 Then 'variable 4
                .DrawString(lblLeg04.Text, fontTitle, brush, textVIntervals(4), textHIntervals(5))
                textHIntervals(5) += legendHeight
            End If
            If ce > 5 Then 'variable 5
                .DrawString(lblLeg05.Text, fontTitle, brush, textVIntervals(4), textHIntervals(5))
                textHIntervals(5) += legendHeight
            End If
            If ce > 6 Then 'variable 6
                .DrawString(lblLeg06.Text, fontTitle, brush, textVIntervals(4), textHIntervals(5))
                textHIntervals(5) += legendHeight
            End If
            If ce > 7 Then 'variable 7
                .DrawString(lblLeg07.Text, fontTitle, brush, textVIntervals(4), textHIntervals(5))
                textHIntervals(5) += legendHeight
            End If
            If ce > 8 Then 'variable 8
                .DrawString(lblLeg08.Text, fontTitle, brush, textVIntervals(4), textHIntervals(5))
                textHIntervals(5) += legendHeight
            End If
            If ce > 9 Then 'variable 9
                .DrawString(lblLeg09.Text, fontTitle, brush, textVIntervals(4), textHIntervals(5))
                textHIntervals(5) += legendHeight
            End If
            If ce > 10 Then 'variable 10
                .DrawString(lblLeg10.Text, fontTitle, brush, textVIntervals(4), textHIntervals(5))
                textHIntervals(5) += legendHeight
            End If
            If ce > 11 Then 'variable 11
                .DrawString(lblLeg11.Text, fontTitle, brush, textVIntervals(4), textHIntervals(5))
                textHIntervals(5) += legendHeight
            End If
        End With

        'rettangolo dei simboli di leg.
        x = textVIntervals(3) - 1.5 * 39.36996
        y = textHIntervals(3) + 0.5 * 39.36996
        lsColorWidth = 1 * 39.36996
        ' This is the column of colour samples to the right of the names, 1 cm wide and inset 0.5
        ' cm from the top and bottom of the box.
        lsColorHeight = textHIntervals(4) - textHIntervals(3) - 1 * 39.36996
        pd_ev.Graphics.DrawRectangle(pen, x, y, lsColorWidth, lsColorHeight)


        textHIntervals(6) = legendHeight
        textHIntervals(7) = 0.5 * 39.36996 + textHIntervals(3) + textHIntervals(6) / 2

        'Now draw the color lines
        x = textVIntervals(3) - (1.5 * 39.36996 - 0.1 * 39.36996)
        y = textHIntervals(7)
        ' lsColorWidth is used here as the x end point of each colour line, not as a width.
        lsColorWidth = textVIntervals(3) - (0.6 * 39.36996)
        lsColorHeight = textHIntervals(6)
        With pd_ev.Graphics
            If ce > 0 Then 'variable 0
                pen.Color = lblLeg00.ForeColor
                .DrawLine(pen, x, y, lsColorWidth, y)
                y += lsColorHeight
            End If
            If ce > 1 Then 'variable 1
                pen.Color = lblLeg01.ForeColor
                .DrawLine(pen, x, y, lsColorWidth, y)
                y += lsColorHeight
            End If
            If ce > 2 Then 'variable 2
                pen.Color = lblLeg02.ForeColor
                .DrawLine(pen, x, y, lsColorWidth, y)
                y += lsColorHeight
            End If
            If ce > 3 Then 'variable 3
                pen.Color = lblLeg03.ForeColor
                .DrawLine(pen, x, y, lsColorWidth, y)
                y += lsColorHeight
            End If
            If ce > 4 Then 'variable 4
                pen.Color = lblLeg04.ForeColor
                .DrawLine(pen, x, y, lsColorWidth, y)
                y += lsColorHeight
            End If
            If ce > 5 Then 'variable 5
                pen.Color = lblLeg05.ForeColor
                .DrawLine(pen, x, y, lsColorWidth, y)
                y += lsColorHeight
            End If
            If ce > 6 Then 'variable 6
                pen.Color = lblLeg06.ForeColor
                .DrawLine(pen, x, y, lsColorWidth, y)
                y += lsColorHeight
            End If
            If ce > 7 Then 'variable 7
                pen.Color = lblLeg07.ForeColor
                .DrawLine(pen, x, y, lsColorWidth, y)
                y += lsColorHeight
            End If
            If ce > 8 Then 'variable 8
                pen.Color = lblLeg08.ForeColor
                .DrawLine(pen, x, y, lsColorWidth, y)
                y += lsColorHeight
            End If
            If ce > 9 Then 'variable 9
                pen.Color = lblLeg09.ForeColor
                .DrawLine(pen, x, y, lsColorWidth, y)
                y += lsColorHeight
            End If
            If ce > 10 Then 'variable 10
                pen.Color = lblLeg10.ForeColor
                .DrawLine(pen, x, y, lsColorWidth, y)
                y += lsColorHeight
            End If
            If ce > 11 Then 'variable 11
                pen.Color = lblLeg11.ForeColor
                .DrawLine(pen, x, y, lsColorWidth, y)
                y += lsColorHeight
            End If
        End With

        'ora disegno il grafico
        graphX = margins
        graphY = legendTop
        ' The chart gets whatever is left to the left of the legend box, keeping a 0.5 cm gap from
        ' it.
        graphWidth = textVIntervals(0) - 0.5 * 39.36996 - graphX
        graphHeight = margins + printHeight - graphY

        'dimensiono l'immagine al limite su uno stesso foglio
        grG1.BackColor = Color.White
        grG1.Tracks(0).Scales(0).SliderVisible = False
        grG1.Refresh()
        ' This keeps the control's aspect ratio inside the print area. For example, an 800x400
        ' control in a 600x700 area is wider (2 > 0.86), so the height becomes 700 * 0.86 / 2 =
        ' 300 and the image is centred vertically. Otherwise the width is reduced instead.
        If (grG1.Width / grG1.Height) > (graphWidth / graphHeight) Then
            graphHeight = graphHeight * ((graphWidth / graphHeight)) / ((grG1.Width * 1# / grG1.Height))
            graphY = graphY + (margins + printHeight - graphY - graphHeight) / 2
        Else
            graphWidth = graphWidth / ((graphWidth / graphHeight) * 1#) * (grG1.Width * 1# / grG1.Height)
        End If


        imG = grG1.Image

        graphRect = New System.Drawing.Rectangle(CInt(graphX), CInt(graphY), CInt(graphWidth), CInt(graphHeight))
        gInt = graphRect
        gInt.Width = CInt(graphWidth) : gInt.Height = CInt(graphHeight)
        ' If the control has no image, only the title and legend are printed.
        If Not IsNothing(imG) Then pd_ev.Graphics.DrawImage(imG, gInt)


        grG1.BackColor = System.Drawing.SystemColors.Control
        grG1.Tracks(0).Scales(0).SliderVisible = True
        grG1.Refresh()


        fontTitle.Dispose()
        pen.Dispose()
        ' The whole report always fits on one page.
        pd_ev.HasMorePages = False
        Exit Sub
err:
        pd_ev.Cancel = True
    End Sub


#End Region

    ' If AutoClear, the trend is cleared before being populated with new data.
    '
    Private Sub LoadAfterDateChange(ByVal dateMinD As Double, ByVal dateMaxD As Double)
        Dim dateMin As DateTime
        Dim dateMax As DateTime
        Dim seconds As Int64
        Dim nReg As Int64

        dateMin = DateTime.FromOADate(dateMinD)
        dateMax = DateTime.FromOADate(dateMaxD)

        ' Dividing by seconds per record gives the record count, for example one day at 60 s per
        ' record gives 1440.
        seconds = DateDiff(DateInterval.Second, dateMin, dateMax)
        nReg = seconds \ Math.Round(dataReaded.dateStep * 86400)
        ' now I have the number of records between the two date
        ' and I can load them in the graph

        LoadHistoricData(dateMin, nReg, True)
        ' One scroll-arrow step moves a quarter of the visible range and a page step moves the
        ' whole range. Both are kept at least 1, so short ranges still scroll.
        sbTime.SmallChange = nReg \ 4
        If sbTime.SmallChange < 1 Then sbTime.SmallChange = 1
        sbTime.LargeChange = nReg
        If sbTime.LargeChange < 1 Then sbTime.LargeChange = 1
    End Sub

    ' AutoClear=true is used by LoadAfterDateChange, in which the trend updates
    ' reflexting the content of the trend in the visible range after closing the
    ' dateTimeDialog
    '
    Private Sub LoadHistoricData(ByVal dateFirst As DateTime, ByVal dateCount As Integer, Optional ByVal clearGraph As Boolean = False)
        Dim i, j As Integer
        Dim fileNumber As Integer = FreeFile()
        Dim nSkip, sdf As Int64
        Dim pValues() As Single = New Single(dataReaded.varsCount - 1) {}
        Dim maxValues() As Single = New Single(dataReaded.varsCount - 1) {}
        Dim minValues() As Single = New Single(dataReaded.varsCount - 1) {}
        Dim lastWasHigh() As Boolean = New Boolean(dataReaded.varsCount - 1) {}
        Dim pIndex As Integer
        Dim pData As DateTime
        Dim minIndexDate As DateTime
        Dim lastIndexDate As DateTime
        Dim maxPage As Integer
        Dim notReadNext As Boolean ' oltre 2000 punti non leggo piu'

        Cursor.Current = Cursors.WaitCursor
        If dateCount < 2001 Then
            ' One extra record is read so that the record at the end of the range is included. A
            ' count of exactly 2000 is left as it is and is still read without thinning.
            If dateCount < 2000 Then dateCount += 1
            notReadNext = True ' sotto i 2000 punti non ne leggo di piu
        Else
            notReadNext = False
            ' Above 2000 records each group holds dateCount \ 1000 + 1 records and yields two
            ' points. For example, 5000 records gives groups of 6 and about 1667 groups, so no
            ' more than about 4000 points per variable are drawn.
            maxPage = (dateCount \ 1000) + 1 ' sdf to read each time if querycount>2000
        End If

        FileOpen(fileNumber, fileTmp, OpenMode.Binary, OpenAccess.Read)

        If clearGraph Then ' indico che il grafico e gia' caricato e lo devo solo
            ' rivisualizzare partendo da Datefirst
            If notReadNext Then 'aggiorno solo la coda, qui dateCount e' una pagina
                sdf = DateDiff(DateInterval.Second, dataReaded.dateFirst, dateFirst)
                ' dateStep is in days, so the divisor is seconds per record. The "/" result is
                ' rounded when stored in the Int64, so a start between two records snaps to the
                ' nearer one.
                nSkip = sdf / Math.Round(dataReaded.dateStep * 86400)
                ' Each record is an 8-byte date followed by one 4-byte Single per variable, and
                ' binary file positions start at 1. For example, with 10 variables and 60 s per
                ' record, a start one hour after dateFirst gives nSkip 60 and position 60 * 48 + 1
                ' = 2881.
                If nSkip <> 0 Then Seek(fileNumber, nSkip * (8 + 4 * dataReaded.varsCount) + 1)
                grG1.cstClearAll()
                For i = 0 To dateCount - 1
                    ' This branch stops at end of file. The branch without clearing relies on
                    ' FileGet throwing inside the Try instead.
                    If EOF(fileNumber) Then Exit For
                    FileGet(fileNumber, pData)
                    FileGet(fileNumber, pValues)
                    ' put the datas into the tracks
                    ' for each variable used put the data
                    For j = 0 To Variabile.Length - 1
                        If Variabile(j).Used Then
                            grG1.cstAddXY(j, pData.ToOADate(), pValues(Variabile(j).Index))
                        End If
                    Next
                Next
                ' dateLastVis is the date of the last record actually read. This can be earlier
                ' than the requested end if the file ran out.
                dataReaded.dateLastVis = pData
                historicLimits.graphIntervalX = dataReaded.dateLast.ToOADate - dataReaded.dateFirst.ToOADate
            Else
                sdf = DateDiff(DateInterval.Second, dataReaded.dateFirst, dateFirst)
                nSkip = sdf / Math.Round(dataReaded.dateStep * 86400)
                If nSkip <> 0 Then Seek(fileNumber, nSkip * (8 + 4 * dataReaded.varsCount) + 1)
                grG1.cstClearAll()
                For i = 0 To dateCount - 1
                    For j = 0 To maxPage - 1
                        If EOF(fileNumber) Then Exit For
                        FileGet(fileNumber, pData)
                        FileGet(fileNumber, pValues)
                        If j = 0 Then
                            Array.Copy(pValues, maxValues, pValues.Length)
                            Array.Copy(pValues, minValues, pValues.Length)
                            minIndexDate = pData
                            lastIndexDate = pData
                        Else
                            lastIndexDate = pData
                            For pIndex = 0 To pValues.Length - 1
                                ' lastWasHigh is True when the latest change was a new high and
                                ' False when it was a new low.
                                If maxValues(pIndex) < pValues(pIndex) Then maxValues(pIndex) = pValues(pIndex) : lastWasHigh(pIndex) = True
                                If minValues(pIndex) > pValues(pIndex) Then minValues(pIndex) = pValues(pIndex) : lastWasHigh(pIndex) = False
                            Next
                        End If
                    Next
                    ' j is 0 only when end of file was hit before any record of a new group, so
                    ' nothing is left to plot.
                    If j = 0 Then Exit For
                    ' now add the value to the variables
                    ' put the datas into the tracks
                    ' for each variable used put the data
                    i = i + j - 1
                    ' The extreme that was reached later in the group is placed at the group's
                    ' last date, so the line keeps the direction of the underlying data. The other
                    ' extreme goes at the group's first date.
                    For j = 0 To Variabile.Length - 1
                        If Variabile(j).Used Then
                            If Not lastWasHigh(Variabile(j).Index) Then
                                grG1.cstAddXY(j, minIndexDate.ToOADate(), maxValues(Variabile(j).Index))
                            Else
                                grG1.cstAddXY(j, minIndexDate.ToOADate(), minValues(Variabile(j).Index))
                            End If
                        End If
                    Next
                    For j = 0 To Variabile.Length - 1
                        If Variabile(j).Used Then
                            If lastWasHigh(Variabile(j).Index) Then
                                grG1.cstAddXY(j, lastIndexDate.ToOADate(), maxValues(Variabile(j).Index))
                            Else
                                grG1.cstAddXY(j, lastIndexDate.ToOADate(), minValues(Variabile(j).Index))
                            End If
                        End If
                    Next
                Next
                dataReaded.dateLastVis = lastIndexDate
                historicLimits.graphIntervalX = dataReaded.dateLast.ToOADate - dataReaded.dateFirst.ToOADate
            End If
            navEnabled = True
        Else
            'qui mi sposto nella cella dove devo iniziare a leggere
            sdf = DateDiff(DateInterval.Second, dataReaded.dateFirst, dateFirst)
            nSkip = sdf / Math.Round(dataReaded.dateStep * 86400)
            If nSkip <> 0 Then Seek(fileNumber, nSkip * (8 + 4 * dataReaded.varsCount) + 1)
            For i = 0 To dateCount - 1
                Try
                    FileGet(fileNumber, pData)
                    FileGet(fileNumber, pValues)
                    ' put the datas into the tracks
                    ' for each variable used put the data
                    For j = 0 To Variabile.Length - 1
                        If Variabile(j).Used Then
                            grG1.cstAddXY(j, pData.ToOADate(), pValues(Variabile(j).Index))
                        End If
                    Next
                Catch ex As Exception
                    ' in case of end of file is achieved an error is generated
                    ' in this case we ignore the generated error.
                    ' or in case of error in FileGet the error will be ignored 
                    ' (the loop is executed by the normal end condition
                End Try
            Next
            dataReaded.dateLastVis = pData
            historicLimits.graphIntervalX = dataReaded.dateLast.ToOADate - dataReaded.dateFirst.ToOADate
            navEnabled = True
        End If
        FileClose(fileNumber)

        Cursor.Current = Cursors.Default
    End Sub

End Class
