' Handles mouse, keyboard and scroll events for the historic trend chart grG1 and the controls
' around it. A right press attaches a context menu, and the menu is detached again if the pointer
' moves more than 3 pixels. A middle press records which axis-limit text box area was hit, a
' double click then shows that box, and Enter or focus loss applies the typed limit. Each data
' cursor change either builds a tooltip of variable values or advances the band state machine held
' in bandAction, which edits g01bi01 and forwards the edges to fBAND. The scroll bar pages the
' time window through LoadAfterDateChange, and the picture buttons swap images taken from gR.
Partial Public Class frmStorico
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' States of the band selection: Create starts a band at the next cursor position, MoveMin and
    ''' MoveMax drag the start or stop edge, and SelectAction means a band exists and the next
    ''' cursor change picks the nearer edge.
    ''' </summary>
    Public Enum bandActions As Byte
        None = 0
        Create = 1
        MoveMin = 2
        MoveMax = 3
        SelectAction = 4
    End Enum

    ''' <summary>
    ''' Resource names of the images for the print and zoom-all picture buttons, one StatoPulsanti
    ''' per button.
    ''' </summary>
    Private Structure ListaPulsanti
        Public Stampa As StatoPulsanti
        Public ZoomTutto As StatoPulsanti
    End Structure
    ''' <summary>
    ''' Keys looked up in gR: Normale at rest, Selezionato on hover and after release, Acceso while
    ''' pressed.
    ''' </summary>
    Private Structure StatoPulsanti
        Public Normale As String
        Public Selezionato As String
        Public Acceso As String
    End Structure
    ''' <summary>
    ''' Which axis-limit text box a middle click landed on; none when the click was outside all
    ''' four.
    ''' </summary>
    Private Enum axisLimit As Byte
        none = 0
        maxY = 1
        minY = 2
        maxX = 3
        minX = 4
    End Enum
    Private Structure constants_array
        Public voce As String
        Public valore As String
    End Structure
    Private Structure file_data  'dati intestazione prodotto per uscita grafica o dati
        Public Name As String  'nome
        Public Separator As Char  'simbolo separazione dati
        Public Version As String  'versione del prodotto
        Public Ver As Integer  'Ver =0 se versione nulla; 1 se decimale;
        Public VarType As String 'tipo della variabile espresso con 2 numeri

    End Structure


    ''' <summary>
    ''' The menu is attached on the press so that MouseMove can detach it if the press turns into a
    ''' drag.
    ''' </summary>
    Private Sub grG1_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles grG1.MouseDown
        If e.Button = Windows.Forms.MouseButtons.Right Then
            grG1.ContextMenu = Me.mnuCont
        End If

        If e.Button = Windows.Forms.MouseButtons.Middle Then
            'cambiamento limite assi
            axisLmt = axisLimit.none
            ' Both Y boxes are tested only inside the horizontal span of txtYMax, and both X boxes
            ' only inside the vertical span of txtXMax, so each pair must share that column or
            ' row. The inequalities are strict, so edge pixels miss.
            If e.X > txtYMax.Left And e.X < txtYMax.Left + txtYMax.Width Then
                If e.Y > txtYMax.Top And e.Y < txtYMax.Top + txtYMax.Height Then
                    axisLmt = axisLimit.maxY
                End If
                If e.Y > txtYMin.Top And e.Y < txtYMin.Top + txtYMin.Height Then
                    axisLmt = axisLimit.minY
                End If
            End If
            If e.Y > txtXMax.Top And e.Y < txtXMax.Top + txtXMax.Height Then
                If e.X > txtXMax.Left And e.X < txtXMax.Left + txtXMax.Width Then
                    axisLmt = axisLimit.maxX
                End If
                If e.X > txtXMin.Left And e.X < txtXMin.Left + txtXMin.Width Then
                    axisLmt = axisLimit.minX
                End If
            End If

        End If
        ' MousePosition is in screen coordinates, and MouseMove compares against it in the same
        ' coordinates.
        mousePos = MousePosition
    End Sub
    Private Sub grG1_MouseMove(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles grG1.MouseMove
        ' A move of more than 3 pixels on either axis since the press removes the menu, so a
        ' right-drag does not pop it up.
        If Math.Abs(MousePosition.X - mousePos.X) > 3 Then grG1.ContextMenu = Nothing
        If Math.Abs(MousePosition.Y - mousePos.Y) > 3 Then grG1.ContextMenu = Nothing

    End Sub
    ''' <summary>
    ''' X is an OLE Automation date taken from the cursor position.
    ''' </summary>
    Private Sub grG1_cstDataCursorChanged(ByVal X As Double) Handles grG1.cstDataCursorChanged
        Dim ch As Char = Microsoft.VisualBasic.ChrW(10)
        ' Picks the band edge nearer to X; a tie goes to MoveMax. Example: band 10..20 and X = 12
        ' gives |10−12| = 2 < 8, so MoveMin. The Select Case below then moves that edge in the
        ' same event.
        If bandAction = bandActions.SelectAction Then
            If Math.Abs(g01bi01.StartValue - X) < Math.Abs(g01bi01.StopValue - X) Then
                bandAction = bandActions.MoveMin
                grG1.DataCursorWindowtext = Format$(Date.FromOADate(X), grG1.XLabelFormat)
            Else
                bandAction = bandActions.MoveMax
                grG1.DataCursorWindowtext = Format$(Date.FromOADate(X), grG1.XLabelFormat)
            End If
        End If

        Select Case bandAction
            Case bandActions.None
                ' Builds one line per used variable, separated by line feeds, after a header
                ' holding the date and time.
                Dim cursorText As String = strTime
                cursorText &= Format$(Date.FromOADate(X), Main.Formats.f_DateShort & " " & Main.Formats.f_TimeLong) & ch
                Dim i As Integer
                Dim val As String
                ' Analog values use graphFormatY; any other type shows OFF below 0.5 and ON
                ' otherwise.
                For i = 0 To NUMERO_VARIABILI_TREND - 1
                    If Main.Variabile(i).Used Then
                        If Main.Variabile(i).Type = Main.VariableType.Analog Then
                            cursorText &= Format$(grG1.cstCursorValue(i), historicLimits.graphFormatY) & " = " & Main.Variabile(i).Name & ch
                        Else
                            If grG1.cstCursorValue(i) < 0.5 Then
                                val = "OFF"
                            Else
                                val = "ON"
                            End If
                            cursorText &= val & " = " & Main.Variabile(i).Name & ch
                        End If
                    End If
                Next

                ' Removes the line feed appended after the last line.
                cursorText = cursorText.TrimEnd(ch)
                grG1.DataCursorWindowtext = cursorText


            Case bandActions.Create
                g01bi01.StartValue = X
                ' Adds one second (1/86400 day) so the new band has a nonzero width. fBAND still
                ' receives X for both limits.
                lastXBandPosition = X + 1.15740740740741E-05 '1/86400 sist.decimale
                g01bi01.StopValue = lastXBandPosition
                ' Further cursor motion in this drag moves the stop edge.
                bandAction = bandActions.MoveMax
                grG1.DataCursorWindowtext = Format$(Date.FromOADate(X), grG1.XLabelFormat)
                fBAND.DataUpdating(frmBand.BandLimits.startBand, X)
                fBAND.DataUpdating(frmBand.BandLimits.stopBand, X)

            Case bandActions.MoveMax
                grG1.DataCursorWindowtext = Format$(Date.FromOADate(X), grG1.XLabelFormat)
                ' When the cursor crosses left of the start, the roles swap: X becomes the new
                ' start and the stop stays put. Example: band 10..15 and X = 8 gives band 8..15
                ' and the state MoveMin.
                If X > g01bi01.StartValue Then
                    g01bi01.StopValue = X
                    fBAND.DataUpdating(frmBand.BandLimits.stopBand, X)
                Else
                    bandAction = bandActions.MoveMin
                    g01bi01.StartValue = X
                    fBAND.DataUpdating(frmBand.BandLimits.startBand, X)
                End If

            Case bandActions.MoveMin
                grG1.DataCursorWindowtext = Format$(Date.FromOADate(X), grG1.XLabelFormat)
                ' Mirror of MoveMax: crossing right of the stop makes X the new stop and the state
                ' MoveMax.
                If X < g01bi01.StopValue Then
                    g01bi01.StartValue = X
                    fBAND.DataUpdating(frmBand.BandLimits.startBand, X)
                Else
                    bandAction = bandActions.MoveMax
                    g01bi01.StopValue = X
                    fBAND.DataUpdating(frmBand.BandLimits.stopBand, X)
                End If

        End Select
    End Sub
    Private Sub grG1_MouseUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles grG1.MouseUp
        ' Resets the cursor position and clears its text before the redraw.
        grG1.DataCursorX = -1
        grG1.DataCursorWindowtext = String.Empty
        grG1.cstRedrawDynamic()
        ' Ends a drag; the next cursor change chooses the nearer edge again.
        If bandAction = bandActions.MoveMax Or bandAction = bandActions.MoveMin Then
            bandAction = bandActions.SelectAction
        End If
    End Sub
    Private Sub grG1_Resize(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles grG1.Resize
        ' Converts fixed pixel margins into fractions of the control size: 20 px top, 36 px
        ' bottom, 65 px left and right. Example: Height 400 gives AreaTop 0.05 and AreaHeight
        ' 0.86.
        grG1.AreaTop = 20 / grG1.Height
        grG1.AreaHeight = 1 - 56 / grG1.Height
        grG1.AreaLeft = 65 / grG1.Width
        grG1.AreaWidth = 1 - 130 / grG1.Width
        grG1.Refresh()
    End Sub
    Private Sub grG1_DoubleClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles grG1.DoubleClick
        ' Relies on axisLmt set by the preceding middle press. The box is prefilled with the
        ' current displayed limit in the chart's own format.
        Select Case axisLmt
            Case axisLimit.maxX
                ' Cleared so that the next LostFocus applies the value.
                DateChangingAlreadyDone = False
                txtXMax.Text = Format$(Date.FromOADate(grG1.XDisplayMax), grG1.XLabelFormat)
                txtXMax.Visible = True
                txtXMax.Focus()
            Case axisLimit.maxY
                DateChangingAlreadyDone = False
                txtYMax.Text = Format$(g01trk01scale01.DisplayMax, g01trk01scale01.LabelFormat)
                txtYMax.Visible = True
                txtYMax.Focus()
            Case axisLimit.minX
                DateChangingAlreadyDone = False
                txtXMin.Text = Format$(Date.FromOADate(grG1.XDisplayMin), grG1.XLabelFormat)
                txtXMin.Visible = True
                txtXMin.Focus()
            Case axisLimit.minY
                DateChangingAlreadyDone = False
                txtYMin.Text = Format$(g01trk01scale01.DisplayMin, g01trk01scale01.LabelFormat)
                txtYMin.Visible = True
                txtYMin.Focus()
        End Select
    End Sub
    Private Sub txtMaxMin_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtYMax.KeyPress, txtYMin.KeyPress, txtXMax.KeyPress, txtXMin.KeyPress
        Dim keyAscii As Integer = Asc(e.KeyChar)
        ' Enter applies the value at once; Handled stops the key from reaching the box.
        If keyAscii = Keys.Enter Then
            e.Handled = True
            txtMaxMin_LostFocus(sender, e)
        End If
    End Sub
    Private Sub txtMaxMin_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtYMax.GotFocus, txtYMin.GotFocus, txtXMax.GotFocus, txtXMin.GotFocus
        ' Late-bound calls on sender select all the text for overtyping.
        sender.SelectionStart = 0
        sender.SelectionLength = sender.TextLength
    End Sub
    Private Sub txtMaxMin_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtYMax.LostFocus, txtYMin.LostFocus, txtXMax.LostFocus, txtXMin.LostFocus
        ' Enter calls this handler and sets the flag. When hiding the box later raises a real
        ' LostFocus, that second call only clears the flag, so each edit is applied once.
        If DateChangingAlreadyDone Then
            DateChangingAlreadyDone = Not DateChangingAlreadyDone
            Exit Sub
        End If
        DateChangingAlreadyDone = Not DateChangingAlreadyDone
        Dim newLimit As Double
        Dim limitMax As Double
        Dim limitMin As Double
        ' The clamp range depends on how many decimals the Y format shows; "0" takes the
        ' graphLimits constants.
        Select Case historicLimits.graphFormatY
            Case "0"
                limitMax = graphLimits.MAXIMUM_Y
                limitMin = graphLimits.MINIMUM_Y
            Case "0.0"
                limitMax = 999.9
                limitMin = -199.9
            Case "0.00"
                limitMax = 99.99
                limitMin = -19.99
            Case "0.000"
                limitMax = 9.999
                limitMin = -1.999
        End Select
        Select Case sender.name
            Case txtYMax.Name
                Try
                    newLimit = CDbl(txtYMax.Text)
                    ' A value past the opposite displayed limit is ignored. Text that fails to
                    ' parse falls into the empty Catch, so in both cases the box is simply hidden.
                    If newLimit < g01trk01scale01.DisplayMin Then Exit Select
                    If newLimit > limitMax Then newLimit = limitMax
                    ' Widens the scale's Max when needed so that DisplayMax stays inside it.
                    If g01trk01scale01.Max < newLimit Then g01trk01scale01.Max = newLimit
                    g01trk01scale01.DisplayMax = newLimit
                Catch ex As Exception
                End Try
            Case txtYMin.Name
                Try
                    newLimit = CDbl(txtYMin.Text)
                    If newLimit > g01trk01scale01.DisplayMax Then Exit Select
                    If newLimit < limitMin Then newLimit = limitMin
                    If g01trk01scale01.Min > newLimit Then g01trk01scale01.Min = newLimit
                    g01trk01scale01.DisplayMin = newLimit
                Catch ex As Exception
                End Try
            Case txtXMax.Name
                Try
                    Dim limitDate As Date
                    ' CDate parses with the current culture. The result is capped at the last
                    ' loaded date.
                    limitDate = CDate(txtXMax.Text)
                    newLimit = limitDate.ToOADate
                    If newLimit < grG1.XMin Then Exit Select
                    If newLimit > dataReaded.dateLast.ToOADate Then newLimit = dataReaded.dateLast.ToOADate
                    ' Data is reloaded for the new range before the axes change. The display is
                    ' then reset to the full XMin..XMax span.
                    LoadAfterDateChange(grG1.XMin, newLimit)
                    grG1.XMax = newLimit
                    grG1.XDisplayMax = newLimit
                    grG1.XDisplayMin = grG1.XMin
                    ' Stores the new window width so that scroll paging uses it.
                    historicLimits.graphIntervalX = grG1.XMax - grG1.XMin
                Catch ex As Exception
                End Try
            Case txtXMin.Name
                Try
                    Dim limitDate As Date
                    limitDate = CDate(txtXMin.Text)
                    newLimit = limitDate.ToOADate
                    If newLimit > grG1.XMax Then Exit Select
                    If newLimit < dataReaded.dateFirst.ToOADate Then newLimit = dataReaded.dateFirst.ToOADate
                    LoadAfterDateChange(newLimit, grG1.XMax)
                    grG1.XMin = newLimit
                    grG1.XDisplayMin = newLimit
                    grG1.XDisplayMax = grG1.XMax
                    historicLimits.graphIntervalX = grG1.XMax - grG1.XMin
                Catch ex As Exception
                End Try

        End Select
        ' Runs even after a rejected or unparsable value. Hiding the focused box raises the second
        ' LostFocus.
        DisplayStatistic(selectedVar)
        sender.Visible = False
    End Sub


    Private Sub sbTime_Scroll(ByVal sender As Object, ByVal e As System.Windows.Forms.ScrollEventArgs) Handles sbTime.Scroll
        If Not navEnabled Then Return
        ' Keeps the window from starting past the last page. Example: Maximum 100, LargeChange 10,
        ' Value 95 gives 90; a negative last page start gives 0.
        If sbTime.Value + sbTime.LargeChange > sbTime.Maximum Then
            Dim lastPageStart As Integer = sbTime.Maximum - sbTime.LargeChange
            If lastPageStart < 0 Then
                sbTime.Value = 0
            Else
                sbTime.Value = lastPageStart
            End If
        End If
        ' While a button is held, only the clamp runs. Reloading waits for a Scroll event raised
        ' with no button down.
        If MouseButtons <> 0 Then Exit Sub
        Dim d As Date
        ' Each scroll unit is dateStep days, rounded to whole seconds. Example: dateStep = 1/1440
        ' gives 60 s, so Value 30 starts the window 30 minutes after dateFirst.
        d = DateAdd(DateInterval.Second, sbTime.Value * System.Math.Round(dataReaded.dateStep * 86400), dataReaded.dateFirst)
        Dim first As Double
        Dim last As Double
        first = d.ToOADate
        last = first + historicLimits.graphIntervalX

        ' The window end is capped at dateLast, so graphIntervalX shrinks when the last page is
        ' shorter.
        If Date.FromOADate(last) > dataReaded.dateLast Then
            last = dataReaded.dateLast.ToOADate
        End If
        LoadAfterDateChange(first, last)
        grG1.XMax = last
        grG1.XMin = first
        grG1.cstSetXDisplay(grG1.XMin, grG1.XMax)
        historicLimits.graphIntervalX = grG1.XMax - grG1.XMin
        grG1.Refresh()
        DisplayStatistic(selectedVar)

    End Sub
    Private Sub frmStorico_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        ' A minimize is undone straight away, so the form never stays minimized.
        If Me.WindowState = FormWindowState.Minimized Then Me.WindowState = FormWindowState.Normal
    End Sub
    Private Sub pb_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles pbHome.MouseEnter, pbPrint.MouseEnter
        Select Case sender.Name
            Case "pbPrint"
                pbPrint.Image = CType(gR.GetObject(Pulsanti.Stampa.Selezionato), Image)
            Case "pbHome"
                pbHome.Image = CType(gR.GetObject(Pulsanti.ZoomTutto.Selezionato), Image)
        End Select

    End Sub
    Private Sub pb_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles pbHome.MouseLeave, pbPrint.MouseLeave
        Select Case sender.Name
            Case "pbPrint"
                pbPrint.Image = CType(gR.GetObject(Pulsanti.Stampa.Normale), Image)
            Case "pbHome"
                pbHome.Image = CType(gR.GetObject(Pulsanti.ZoomTutto.Normale), Image)
        End Select
    End Sub
    ''' <summary>
    ''' Shows the pressed image; MouseUp returns the button to the hover image because the pointer
    ''' is still over it.
    ''' </summary>
    Private Sub pb_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles pbHome.MouseDown, pbPrint.MouseDown
        Select Case sender.Name
            Case "pbPrint"
                pbPrint.Image = CType(gR.GetObject(Pulsanti.Stampa.Acceso), Image)
            Case "pbHome"
                pbHome.Image = CType(gR.GetObject(Pulsanti.ZoomTutto.Acceso), Image)
        End Select
    End Sub
    Private Sub pb_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles pbHome.MouseUp, pbPrint.MouseUp
        Select Case sender.Name
            Case "pbPrint"
                pbPrint.Image = CType(gR.GetObject(Pulsanti.Stampa.Selezionato), Image)
            Case "pbHome"
                pbHome.Image = CType(gR.GetObject(Pulsanti.ZoomTutto.Selezionato), Image)

        End Select
    End Sub
    Private Sub pbPrint_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles pbPrint.Click
        ' Reuses the menu handler, passing the menu item as sender and Nothing as the event
        ' arguments.
        mnuPrint_Click(mnuPrint, Nothing)
    End Sub
    Private Sub pbHome_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles pbHome.Click
        mnuZoom100_Click(mnuZoom100, Nothing)
    End Sub

End Class
