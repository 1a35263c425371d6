''' <summary>
''' Dialog that chooses which recorded variables a trend chart plots and how each line is drawn,
''' working in one of two modes picked by frmTrendOptOpen at load. In add mode it copies the shared
''' Variabile array into the private Varia working array and fills two trees from dataReaded:
''' variables available to plot and variables already added. Each move between the trees goes
''' through aggiornaVaria, which keeps Varia in step with them. Style edits stay in Varia until btOk
''' rebuilds Variabile in data-file order and saves it; Annulla drops them. In style-only mode the
''' form edits the line of fHIS.selectedVar, and btOk_01 writes colour and width straight into
''' Variabile and the chart, then saves and redraws.
''' </summary>
Public Class frmTrendOpt
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Holds one root per tree: (0, 0) is the root of twParams (available variables) and (0, 1) is
    ''' the root of twParamsAdded (added variables), so the second index can be picked by a 0/1
    ''' flag.
    ''' </summary>
    Private RootNode(0, 1) As TreeNode
    ''' <summary>
    ''' Thirteen working slots that mirror Variabile while the dialog is open; a slot's Name is kept
    ''' when it is removed, so re-adding that variable lands in the same slot.
    ''' </summary>
    Private Varia(12) As Variabili
    ''' <summary>
    ''' Current child selection in twParams; both stay Nothing while a root node is selected, and
    ''' btAdd then does nothing.
    ''' </summary>
    Private SelRootNode, SelParNode As TreeNode
    ''' <summary>
    ''' Same as above for twParamsAdded, used by btRemove and by the style editor.
    ''' </summary>
    Private svSelRootNode, svSelParNode As TreeNode

    ''' <summary>
    ''' Operation codes that tell aggiornaVaria how to find and update a slot in Varia.
    ''' </summary>
    Private Enum azione
        aggiungi = 0
        elimina = 1
        modifica = 2
        selezione = 3
    End Enum

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    ''Se frmTrendOptOpen = true: è possibile aggiungere variabili da visualizzare
    ''Se frmTrendOptOpen = false: è possibile modificare lo stile delle linee
    '------------------------------------------------------------------
    Private Sub frmTrendOpt_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim varNum, imgIndex, chk As Integer
        Dim varType As String

        ' Add mode shows both panels; the other mode shows only the small line-style editor.
        If frmTrendOptOpen = _frmTrendOptOpen.Add Then

            Me.Size = New Size(544, 374)
            Me.FormBorderStyle = Windows.Forms.FormBorderStyle.FixedDialog
            Me.Text = gR.GetString("FTO.Text.01", ci)
            Me.btAnnulla.Text = gR.GetString("GEN.Annulla", ci)
            Me.btOk.Text = gR.GetString("GEN.Ok", ci)
            Me.btModifica.Text = gR.GetString("GEN.Modifica", ci)
            Me.ttTrendOpt.SetToolTip(btAdd, gR.GetString("FSV.btAdd.ttt", ci))
            Me.ttTrendOpt.SetToolTip(btRemove, gR.GetString("FSV.btRemove.ttt", ci))

            'Variabili per 'modifica stile linee' - Inizio
            Me.pnlModCont.Dock = DockStyle.Fill
            Me.pnlModCont.Visible = True
            ' Sending the style panel back leaves pnlAdd on top, so the variable lists appear
            ' first and btModifica brings the editor forward later.
            Me.pnlModCont.SendToBack()
            Me.lbl00.Text = gR.GetString("FTO.lbl00.Text", ci)
            Me.btColor.Text = gR.GetString("FTO.btColor.Text", ci)
            Me.btOk_01.Text = gR.GetString("GEN.Ok", ci)
            Me.btOk_02.Text = gR.GetString("GEN.Ok", ci)
            Me.btAnnulla_01.Text = gR.GetString("GEN.Annulla", ci)
            Me.btOk_02.Visible = True
            Me.btOk_02.Size = New System.Drawing.Size(160, 32)
            'Variabili per 'modifica stile linee' - Fine
            'Variabili per 'inserisci variabili visualizzabili' - Inizio
            Me.pnlAdd.Dock = DockStyle.Fill
            Me.pnlAdd.Visible = True
            Me.lbl05.Text = gR.GetString("FSV.lbl05.Text", ci)
            Me.lbl06.Text = gR.GetString("FTO.lbl06.Text", ci)

            CNF.ApriFile("")

            'Costruisco il tree-view
            twParams.BeginUpdate()
            twParamsAdded.BeginUpdate()

            ' Both roots carry the same caption; every variable node is made a child of one of
            ' them, which is what the AfterSelect handlers rely on to tell roots from variables.
            RootNode(0, 0) = New TreeNode(gR.GetString("FSV.tw01", ci), 0, 0)
            RootNode(0, 1) = New TreeNode(gR.GetString("FSV.tw01", ci), 0, 0)
            twParams.Nodes.Add(RootNode(0, 0))
            twParamsAdded.Nodes.Add(RootNode(0, 1))

            ' The copy gives the dialog its own state to edit, leaving Variabile untouched unless
            ' btOk is pressed.
            For chk = 0 To Varia.Length - 1
                Varia(chk).Index = Variabile(chk).Index
                Varia(chk).LineColor = Variabile(chk).LineColor
                Varia(chk).LineWidth = Variabile(chk).LineWidth
                Varia(chk).Name = Variabile(chk).Name
                Varia(chk).Used = Variabile(chk).Used
                Varia(chk).Type = Variabile(chk).Type
            Next

            ' A variable goes under the added root (varNum = 1) only if a Varia slot with the same
            ' name is marked Used; otherwise it goes under the available root.
            For chk = 0 To dataReaded.varsCount - 1
                varNum = 0

                For t As Integer = 0 To Varia.Length - 1
                    If Varia(t).Name = dataReaded.varName(chk) And Varia(t).Used = True Then
                        varNum = 1
                        Exit For
                    End If
                Next

                ' Mid is 1-based, so the type letter of variable chk sits at position chk + 1 of
                ' the varType string.
                varType = Mid(dataReaded.varType, chk + 1, 1)
                ' A, B and L map to image 2 and D to image 3; any other letter leaves imgIndex as
                ' set for the previous variable, starting at 0.
                Select Case varType
                    Case "A"
                        imgIndex = 2

                    Case "B"
                        imgIndex = 2

                    Case "D"
                        imgIndex = 3

                    Case "L"
                        imgIndex = 2
                End Select

                RootNode(0, varNum).Nodes.Add(New TreeNode(dataReaded.varName(chk), imgIndex, imgIndex))
            Next

            twParams.EndUpdate()
            twParamsAdded.EndUpdate()

            twParams.ExpandAll()
            twParamsAdded.ExpandAll()
            Me.lblLine.BackColor = Color.White
            'Variabili per 'inserisci variabili visualizzabili' - Fine

        Else
            ' Style-only mode works on Varia(0) as a scratch copy of the selected variable's line.
            Me.Size = New Size(184, 176)
            Me.FormBorderStyle = Windows.Forms.FormBorderStyle.FixedToolWindow
            Me.Text = Variabile(fHIS.selectedVar).Name

            'Variabili per 'modifica stile linee' - Inizio
            Me.pnlModCont.Dock = DockStyle.Fill
            Me.pnlModCont.Visible = True
            Me.pnlModCont.BringToFront()

            Me.lbl00.Text = gR.GetString("FTO.lbl00.Text", ci)
            Me.btColor.Text = gR.GetString("FTO.btColor.Text", ci)
            Me.btOk_01.Text = gR.GetString("GEN.Ok", ci)
            Me.btAnnulla_01.Text = gR.GetString("GEN.Annulla", ci)

            Varia(0).LineColor = Variabile(fHIS.selectedVar).LineColor
            Varia(0).LineWidth = Variabile(fHIS.selectedVar).LineWidth
            Varia(0).Name = Variabile(fHIS.selectedVar).Name
            ' The thickness list is indexed from 0 while widths start at 1, so a width of 3
            ' selects entry 2.
            Me.cbThick.SelectedIndex = Varia(0).LineWidth - 1
            Me.lblEs.Height = Varia(0).LineWidth
            Me.lblEs.BackColor = Varia(0).LineColor
            'Variabili per 'modifica stile linee' - Fine
        End If
    End Sub

    ''' <summary>
    ''' Clears every Variabile slot, then fills them from the front in the order of
    ''' dataReaded.varName, not in Varia slot order. For example, if Varia slot 0 is "T2" and slot 3
    ''' is "T1" and the data lists T1 before T2, then Variabile(0) becomes T1 with Index 0 and
    ''' Variabile(1) becomes T2 with Index 1.
    ''' </summary>
    Private Sub btOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btOk.Click
        Dim index, i, j As Integer

        For i = 0 To NUMERO_VARIABILI_TREND - 1
            Variabile(i).Used = False
            Variabile(i).Name = String.Empty
        Next
        index = 0

        For j = 0 To dataReaded.varName.Length - 1
            For i = 0 To NUMERO_VARIABILI_TREND - 1
                If dataReaded.varName(j) = Varia(i).Name AndAlso Varia(i).Used = True Then
                    Variabile(index).Used = True
                    Variabile(index).Index = j
                    Variabile(index).Name = Varia(i).Name
                    Variabile(index).Type = Varia(i).Type
                    Variabile(index).LineColor = Varia(i).LineColor
                    Variabile(index).LineWidth = Varia(i).LineWidth
                    index = index + 1
                    Exit For
                End If
            Next
        Next

        ' Saving and setting refreshTrend let the caller redraw the trend with the new list.
        saveGraphVars()
        refreshTrend = True
        Me.Close()
    End Sub

    ''' <summary>
    ''' Loads the editor with the style currently previewed in lblLine for the selected added
    ''' variable.
    ''' </summary>
    Private Sub btModifica_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btModifica.Click
        Me.pnlModCont.BringToFront()
        Me.lblEs.BackColor = Me.lblLine.BackColor
        Me.lblEs.Height = Me.lblLine.Height
        cbThick.SelectedIndex = Me.lblLine.Height - 1
    End Sub

    ''' <summary>
    ''' Closing with refreshTrend False drops all changes made in Varia.
    ''' </summary>
    Private Sub btAnnulla_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btAnnulla.Click
        refreshTrend = False
        Me.Close()
    End Sub

    Private Sub btAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btAdd.Click
        Dim chk, s As Integer

        ' Both are Nothing when no variable or only the root is selected.
        If SelRootNode Is Nothing Or SelParNode Is Nothing Then Exit Sub

        For chk = 0 To NUMERO_VARIABILI_TREND - 1
            If Varia(chk).Used = True Then
                s += 1
            End If

        Next

        ' Refuses to add once every trend slot counts as Used.
        If s = NUMERO_VARIABILI_TREND Then Exit Sub

        ' The node is cloned into the other tree before the original is removed, and Varia is
        ' updated in between so the preview shows the new slot's default style.
        RootNode(0, 1).Nodes.Add(SelParNode.Clone())
        s = aggiornaVaria(SelParNode.Text, azione.aggiungi)
        Me.lblLine.BackColor = Varia(s).LineColor
        Me.lblLine.Height = Varia(s).LineWidth

        SelParNode.Remove()
    End Sub

    Private Sub btRemove_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btRemove.Click
        Dim s As Integer

        If svSelRootNode Is Nothing Or svSelParNode Is Nothing Then Exit Sub

        ' Moves the node back to the available tree; the Varia slot is only marked unused, so its
        ' name is kept.
        RootNode(0, 0).Nodes.Add(svSelParNode.Clone())
        s = aggiornaVaria(svSelParNode.Text, azione.elimina)
        Me.lblLine.BackColor = Varia(s).LineColor
        Me.lblLine.Height = Varia(s).LineWidth

        svSelParNode.Remove()
    End Sub

    Private Sub twParamsAdded_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles twParamsAdded.DoubleClick
        ' Double-clicking acts on whatever node the preceding click selected, through the same
        ' checks as the buttons.
        btRemove_Click(btRemove, Nothing)
    End Sub

    Private Sub twParams_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles twParams.DoubleClick
        btAdd_Click(btAdd, Nothing)
    End Sub

    ' *********************** Ridefinizione Eventi dei TreeView ****************************************
    Private Sub twParams_AfterSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles twParams.AfterSelect
        SelParNode = Me.twParams.SelectedNode
        SelRootNode = SelParNode.Parent
        If SelRootNode Is Nothing Then
            SelParNode = Nothing
            SelRootNode = Nothing
            Exit Sub
        End If
    End Sub

    Private Sub twParamsAdded_AfterSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles twParamsAdded.AfterSelect
        Dim varIn As Integer

        svSelParNode = Me.twParamsAdded.SelectedNode
        svSelRootNode = svSelParNode.Parent

        ' A root selection also disables style editing and blanks the preview.
        If svSelRootNode Is Nothing Then
            svSelParNode = Nothing
            svSelRootNode = Nothing
            Me.btModifica.Enabled = False
            Me.lblLine.BackColor = Color.White
            Exit Sub
        End If

        varIn = aggiornaVaria(svSelParNode.Text, azione.selezione)
        Me.lblLine.BackColor = Varia(varIn).LineColor
        Me.lblLine.Height = Varia(varIn).LineWidth
        Me.btModifica.Enabled = True

    End Sub

    ''' <summary>
    ''' Looks up or changes the Varia slot for nomeVar and returns its index, or 0 when no case
    ''' returns earlier. It also stores the name in lblName, which btOk_02 later uses to find the
    ''' slot being edited.
    ''' </summary>
    Private Function aggiornaVaria(ByVal nomeVar As String, ByVal azione As azione) As Integer
        Dim i, index As Integer
        Dim found As Boolean = False
        Dim varType As String

        Me.lblName.Text = nomeVar
        Select Case azione
            Case azione.aggiungi
                'Devo identificare l'indice della variabile da aggiungere
                For index = 0 To dataReaded.varName.Length - 1
                    If dataReaded.varName(index) = nomeVar Then
                        Exit For
                    End If
                Next

                ' A slot already carrying this name is reused first, so a removed and re-added
                ' variable keeps its position and gets the default colour of that position.
                For i = 0 To Varia.Length - 1
                    If Varia(i).Name = nomeVar Then
                        Varia(i).Used = True

                        varType = Mid(dataReaded.varType, index + 1, 1)
                        Select Case varType
                            Case "A"
                                Varia(i).Type = VariableType.Analog

                            Case "B"
                                Varia(i).Type = VariableType.Bar

                            Case "D"
                                Varia(i).Type = VariableType.Discrete

                            Case "L"
                                Varia(i).Type = VariableType.Logic
                        End Select
                        Varia(i).LineColor = getDefaultColor(i)
                        Varia(i).LineWidth = 1
                        found = True
                        Exit For
                    End If
                Next

                If found = False Then
                    ' Otherwise the first unused slot is taken; its default colour depends on the
                    ' slot index i.
                    For i = 0 To Varia.Length - 1
                        If Not Varia(i).Used Then
                            Varia(i).Name = nomeVar
                            Varia(i).Used = True
                            varType = Mid(dataReaded.varType, index + 1, 1)

                            Select Case varType
                                Case "A"
                                    Varia(i).Type = VariableType.Analog

                                Case "B"
                                    Varia(i).Type = VariableType.Bar

                                Case "D"
                                    Varia(i).Type = VariableType.Discrete

                                Case "L"
                                    Varia(i).Type = VariableType.Logic
                            End Select
                            Varia(i).LineColor = getDefaultColor(i)
                            Varia(i).LineWidth = 1
                            found = True
                            Exit For
                        End If
                    Next
                End If

                ' i holds the slot that was filled, because each loop leaves through Exit For.
                Return i

            Case azione.elimina
                'Devo identificare il nome della variabile da eliminare
                For i = 0 To Varia.Length - 1
                    If Varia(i).Name = nomeVar Then
                        ' Only Used is cleared; Name stays so the slot can be found again by name.
                        Varia(i).Used = False
                        Return i
                    End If
                Next

            Case azione.selezione
                'Devo identificare il nome della variabile selezionata
                For i = 0 To Varia.Length - 1
                    If Varia(i).Name = nomeVar Then
                        Return i
                    End If
                Next

            Case azione.modifica
                'Devo identificare il nome della variabile selezionata
                For i = 0 To Varia.Length - 1
                    ' Unlike selection, only slots in use match here.
                    If Varia(i).Used = True And Varia(i).Name = nomeVar Then
                        Return i
                    End If
                Next

        End Select

        Return 0
    End Function

    ' *********************** Parte dedica alla modifica dello stile delle linee ****************************************
    Private Sub cbThick_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles cbThick.KeyDown
        ' Marking every key as handled blocks keyboard changes, so thickness can only be picked
        ' from the list.
        e.Handled = True
    End Sub
    Private Sub cbThick_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbThick.SelectedIndexChanged
        ' The preview label's height stands for the line width: entry 0 gives 1 pixel, entry 4
        ' gives 5.
        Me.lblEs.Height = Me.cbThick.SelectedIndex + 1
    End Sub

    ''' <summary>
    ''' Stores the edited style in Varia only; it reaches Variabile when btOk is pressed. Sending
    ''' the editor back shows the add panel again.
    ''' </summary>
    Private Sub btOk_02_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btOk_02.Click
        Dim index As Integer
        Me.pnlModCont.SendToBack()
        index = aggiornaVaria(Me.lblName.Text, azione.modifica)
        Varia(index).LineColor = Me.lblEs.BackColor
        Varia(index).LineWidth = Me.lblEs.Height
        Me.lblLine.BackColor = Varia(index).LineColor
        Me.lblLine.Height = Varia(index).LineWidth
    End Sub

    Private Sub btColor_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btColor.Click
        ' The dialog opens on the preview's current colour, and the preview changes only when the
        ' user confirms.
        dlgColor.AllowFullOpen = False
        dlgColor.ShowHelp = False
        dlgColor.Color = Me.lblEs.BackColor

        If dlgColor.ShowDialog() = Windows.Forms.DialogResult.OK Then
            Me.lblEs.BackColor = dlgColor.Color
        End If

    End Sub

    Private Sub btAnnulla_01_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btAnnulla_01.Click
        ' Closes without writing the edited style anywhere.
        Me.Close()
    End Sub

    ''' <summary>
    ''' Updates the shared array and the chart's own copy of the selected variable so the change is
    ''' visible without rebuilding the chart, then saves and redraws it.
    ''' </summary>
    Private Sub btOk_01_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btOk_01.Click
        'Principale
        Variabile(fHIS.selectedVar).LineColor = Me.lblEs.BackColor
        Variabile(fHIS.selectedVar).LineWidth = Me.lblEs.Height

        'Finestra trend
        fHIS.grG1.Vars(fHIS.selectedVar).LineColor = Me.lblEs.BackColor
        fHIS.grG1.Vars(fHIS.selectedVar).LineWidth = Me.lblEs.Height

        saveGraphVars()
        fHIS.grG1.cstRedrawDynamic()
        refreshTrend = True
        Me.Close()
    End Sub
End Class
