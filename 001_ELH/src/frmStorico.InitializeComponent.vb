Partial Public Class frmStorico
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

    '** The Windows Form Designer requires the following procedure
    '** It can be modified using the Windows Form Designer.  
    '** Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(frmStorico))
        Me.g01trk01 = New CSTSOFT.Win.TrendComponent.TrackItem(Me.components)
        Me.g01trk01scale01 = New CSTSOFT.Win.TrendComponent.ScaleItem(Me.components)
        Me.g01bi01 = New CSTSOFT.Win.TrendComponent.BandItem(Me.components)
        Me.pnlLegenda = New System.Windows.Forms.Panel()
        Me.pnlSfLegenda = New System.Windows.Forms.Panel()
        Me.lblLeg00 = New System.Windows.Forms.Label()
        Me.mnuCont = New System.Windows.Forms.ContextMenu()
        Me.mnuXBand = New System.Windows.Forms.MenuItem()
        Me.mnuVisible = New System.Windows.Forms.MenuItem()
        Me.mnuSep01 = New System.Windows.Forms.MenuItem()
        Me.mnuStatistic = New System.Windows.Forms.MenuItem()
        Me.mnuModify = New System.Windows.Forms.MenuItem()
        Me.mnuTrendAdd = New System.Windows.Forms.MenuItem()
        Me.mnuTrendAxisY = New System.Windows.Forms.MenuItem()
        Me.mnuSep02 = New System.Windows.Forms.MenuItem()
        Me.mnuGrid = New System.Windows.Forms.MenuItem()
        Me.lblLeg11 = New System.Windows.Forms.Label()
        Me.lblLeg10 = New System.Windows.Forms.Label()
        Me.lblLeg09 = New System.Windows.Forms.Label()
        Me.lblLeg08 = New System.Windows.Forms.Label()
        Me.lblLeg07 = New System.Windows.Forms.Label()
        Me.lblLeg06 = New System.Windows.Forms.Label()
        Me.lblLeg05 = New System.Windows.Forms.Label()
        Me.lblLeg04 = New System.Windows.Forms.Label()
        Me.lblLeg03 = New System.Windows.Forms.Label()
        Me.lblLeg02 = New System.Windows.Forms.Label()
        Me.lblLeg01 = New System.Windows.Forms.Label()
        Me.pnlMedie = New System.Windows.Forms.Panel()
        Me.gbStatistic = New System.Windows.Forms.GroupBox()
        Me.lbl04 = New System.Windows.Forms.Label()
        Me.lblMaxVisible = New System.Windows.Forms.Label()
        Me.lbl03 = New System.Windows.Forms.Label()
        Me.lblMin = New System.Windows.Forms.Label()
        Me.lbl02 = New System.Windows.Forms.Label()
        Me.lblMax = New System.Windows.Forms.Label()
        Me.lbl01 = New System.Windows.Forms.Label()
        Me.lblAvrgVisible = New System.Windows.Forms.Label()
        Me.lbl06 = New System.Windows.Forms.Label()
        Me.lblAvrg = New System.Windows.Forms.Label()
        Me.lbl05 = New System.Windows.Forms.Label()
        Me.lblMinVisible = New System.Windows.Forms.Label()
        Me.pnlButtons = New System.Windows.Forms.Panel()
        Me.pbHome = New System.Windows.Forms.PictureBox()
        Me.pbPrint = New System.Windows.Forms.PictureBox()
        Me.pnlFill = New System.Windows.Forms.Panel()
        Me.pnlFill1 = New System.Windows.Forms.Panel()
        Me.grG1 = New CSTSOFT.Win.TrendComponent.Trend()
        Me.ttTrend = New System.Windows.Forms.ToolTip(Me.components)
        Me.pnlGraph = New System.Windows.Forms.Panel()
        Me.txtXMax = New System.Windows.Forms.TextBox()
        Me.txtXMin = New System.Windows.Forms.TextBox()
        Me.txtYMin = New System.Windows.Forms.TextBox()
        Me.txtYMax = New System.Windows.Forms.TextBox()
        Me.sbTime = New System.Windows.Forms.HScrollBar()
        Me.mnuMain = New System.Windows.Forms.MainMenu()
        Me.mnuFile = New System.Windows.Forms.MenuItem()
        Me.mnuOpen = New System.Windows.Forms.MenuItem()
        Me.mnuSep03 = New System.Windows.Forms.MenuItem()
        Me.mnuPrint = New System.Windows.Forms.MenuItem()
        Me.mnuSep05 = New System.Windows.Forms.MenuItem()
        Me.mnuEsci = New System.Windows.Forms.MenuItem()
        Me.mnuOptions = New System.Windows.Forms.MenuItem()
        Me.mnuStoricoLegenda = New System.Windows.Forms.MenuItem()
        Me.mnuStoricoData = New System.Windows.Forms.MenuItem()
        Me.mnuSep04 = New System.Windows.Forms.MenuItem()
        Me.mnuStoricoAdd = New System.Windows.Forms.MenuItem()
        Me.mnuView = New System.Windows.Forms.MenuItem()
        Me.mnuZoom100 = New System.Windows.Forms.MenuItem()
        Me.dlgOpen = New System.Windows.Forms.OpenFileDialog()
        Me.pnlProgress = New System.Windows.Forms.Panel()
        Me.lblProgressVal = New System.Windows.Forms.Label()
        Me.lblProgress = New System.Windows.Forms.Label()
        Me.pbProgress = New System.Windows.Forms.ProgressBar()
        Me.tmrProgress = New System.Windows.Forms.Timer(Me.components)
        Me.dlgPrint = New System.Windows.Forms.PrintDialog()
        Me.pnlLegenda.SuspendLayout()
        Me.pnlSfLegenda.SuspendLayout()
        Me.pnlMedie.SuspendLayout()
        Me.gbStatistic.SuspendLayout()
        Me.pnlButtons.SuspendLayout()
        Me.pnlGraph.SuspendLayout()
        Me.pnlProgress.SuspendLayout()
        Me.SuspendLayout()
        '
        'g01trk01
        '
        Me.g01trk01.BackColor = System.Drawing.Color.White
        Me.g01trk01.Scales.AddRange(New CSTSOFT.Win.TrendComponent.ScaleItem() {Me.g01trk01scale01})
        Me.g01trk01.XTicColor = System.Drawing.Color.Black
        '
        'g01trk01scale01
        '
        Me.g01trk01scale01.DisplayMax = 1000.0R
        Me.g01trk01scale01.DisplayMin = -100.0R
        Me.g01trk01scale01.LabelColor = System.Drawing.Color.Black
        Me.g01trk01scale01.LabelFont = New System.Drawing.Font("Arial", 9.0!)
        Me.g01trk01scale01.LabelFormat = "0"
        Me.g01trk01scale01.Max = 1000.0R
        Me.g01trk01scale01.Min = -100.0R
        Me.g01trk01scale01.TicColor = System.Drawing.Color.Black
        '
        'g01bi01
        '
        Me.g01bi01.Color = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.g01bi01.StartValue = 5
        Me.g01bi01.StopValue = 6
        '
        'pnlLegenda
        '
        Me.pnlLegenda.AutoScroll = True
        Me.pnlLegenda.BackColor = System.Drawing.SystemColors.Control
        Me.pnlLegenda.Controls.Add(Me.pnlSfLegenda)
        Me.pnlLegenda.Dock = System.Windows.Forms.DockStyle.Right
        Me.pnlLegenda.Location = New System.Drawing.Point(688, 0)
        Me.pnlLegenda.Name = "pnlLegenda"
        Me.pnlLegenda.Size = New System.Drawing.Size(136, 389)
        Me.pnlLegenda.TabIndex = 7
        '
        'pnlSfLegenda
        '
        Me.pnlSfLegenda.BackColor = System.Drawing.Color.White
        Me.pnlSfLegenda.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlSfLegenda.Controls.Add(Me.lblLeg00)
        Me.pnlSfLegenda.Controls.Add(Me.lblLeg11)
        Me.pnlSfLegenda.Controls.Add(Me.lblLeg10)
        Me.pnlSfLegenda.Controls.Add(Me.lblLeg09)
        Me.pnlSfLegenda.Controls.Add(Me.lblLeg08)
        Me.pnlSfLegenda.Controls.Add(Me.lblLeg07)
        Me.pnlSfLegenda.Controls.Add(Me.lblLeg06)
        Me.pnlSfLegenda.Controls.Add(Me.lblLeg05)
        Me.pnlSfLegenda.Controls.Add(Me.lblLeg04)
        Me.pnlSfLegenda.Controls.Add(Me.lblLeg03)
        Me.pnlSfLegenda.Controls.Add(Me.lblLeg02)
        Me.pnlSfLegenda.Controls.Add(Me.lblLeg01)
        Me.pnlSfLegenda.Location = New System.Drawing.Point(4, 8)
        Me.pnlSfLegenda.Name = "pnlSfLegenda"
        Me.pnlSfLegenda.Size = New System.Drawing.Size(128, 256)
        Me.pnlSfLegenda.TabIndex = 0
        '
        'lblLeg00
        '
        Me.lblLeg00.AutoSize = True
        Me.lblLeg00.ContextMenu = Me.mnuCont
        Me.lblLeg00.Location = New System.Drawing.Point(8, 8)
        Me.lblLeg00.Name = "lblLeg00"
        Me.lblLeg00.Size = New System.Drawing.Size(47, 16)
        Me.lblLeg00.TabIndex = 11
        Me.lblLeg00.Text = "lblLeg00"
        '
        'mnuCont
        '
        Me.mnuCont.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuXBand, Me.mnuVisible, Me.mnuSep01, Me.mnuStatistic, Me.mnuModify, Me.mnuTrendAdd, Me.mnuTrendAxisY, Me.mnuSep02, Me.mnuGrid})
        '
        'mnuXBand
        '
        Me.mnuXBand.Index = 0
        Me.mnuXBand.Text = "mnuXBand"
        '
        'mnuVisible
        '
        Me.mnuVisible.Index = 1
        Me.mnuVisible.Text = "mnuVisible"
        '
        'mnuSep01
        '
        Me.mnuSep01.Index = 2
        Me.mnuSep01.Text = "-"
        '
        'mnuStatistic
        '
        Me.mnuStatistic.Index = 3
        Me.mnuStatistic.Text = "mnuStatistic"
        '
        'mnuModify
        '
        Me.mnuModify.Index = 4
        Me.mnuModify.Text = "mnuModify"
        '
        'mnuTrendAdd
        '
        Me.mnuTrendAdd.Index = 5
        Me.mnuTrendAdd.Text = "mnuTrendAdd"
        '
        'mnuTrendAxisY
        '
        Me.mnuTrendAxisY.Index = 6
        Me.mnuTrendAxisY.Text = "mnuTrendAxisY"
        '
        'mnuSep02
        '
        Me.mnuSep02.Index = 7
        Me.mnuSep02.Text = "-"
        '
        'mnuGrid
        '
        Me.mnuGrid.Index = 8
        Me.mnuGrid.Text = "mnuGrid"
        '
        'lblLeg11
        '
        Me.lblLeg11.AutoSize = True
        Me.lblLeg11.ContextMenu = Me.mnuCont
        Me.lblLeg11.Location = New System.Drawing.Point(8, 239)
        Me.lblLeg11.Name = "lblLeg11"
        Me.lblLeg11.Size = New System.Drawing.Size(47, 16)
        Me.lblLeg11.TabIndex = 10
        Me.lblLeg11.Text = "lblLeg11"
        '
        'lblLeg10
        '
        Me.lblLeg10.AutoSize = True
        Me.lblLeg10.ContextMenu = Me.mnuCont
        Me.lblLeg10.Location = New System.Drawing.Point(8, 218)
        Me.lblLeg10.Name = "lblLeg10"
        Me.lblLeg10.Size = New System.Drawing.Size(47, 16)
        Me.lblLeg10.TabIndex = 9
        Me.lblLeg10.Text = "lblLeg10"
        '
        'lblLeg09
        '
        Me.lblLeg09.AutoSize = True
        Me.lblLeg09.ContextMenu = Me.mnuCont
        Me.lblLeg09.Location = New System.Drawing.Point(8, 197)
        Me.lblLeg09.Name = "lblLeg09"
        Me.lblLeg09.Size = New System.Drawing.Size(47, 16)
        Me.lblLeg09.TabIndex = 8
        Me.lblLeg09.Text = "lblLeg09"
        '
        'lblLeg08
        '
        Me.lblLeg08.AutoSize = True
        Me.lblLeg08.ContextMenu = Me.mnuCont
        Me.lblLeg08.Location = New System.Drawing.Point(8, 176)
        Me.lblLeg08.Name = "lblLeg08"
        Me.lblLeg08.Size = New System.Drawing.Size(47, 16)
        Me.lblLeg08.TabIndex = 7
        Me.lblLeg08.Text = "lblLeg08"
        '
        'lblLeg07
        '
        Me.lblLeg07.AutoSize = True
        Me.lblLeg07.ContextMenu = Me.mnuCont
        Me.lblLeg07.Location = New System.Drawing.Point(8, 155)
        Me.lblLeg07.Name = "lblLeg07"
        Me.lblLeg07.Size = New System.Drawing.Size(47, 16)
        Me.lblLeg07.TabIndex = 6
        Me.lblLeg07.Text = "lblLeg07"
        '
        'lblLeg06
        '
        Me.lblLeg06.AutoSize = True
        Me.lblLeg06.ContextMenu = Me.mnuCont
        Me.lblLeg06.Location = New System.Drawing.Point(8, 134)
        Me.lblLeg06.Name = "lblLeg06"
        Me.lblLeg06.Size = New System.Drawing.Size(47, 16)
        Me.lblLeg06.TabIndex = 5
        Me.lblLeg06.Text = "lblLeg06"
        '
        'lblLeg05
        '
        Me.lblLeg05.AutoSize = True
        Me.lblLeg05.ContextMenu = Me.mnuCont
        Me.lblLeg05.Location = New System.Drawing.Point(8, 113)
        Me.lblLeg05.Name = "lblLeg05"
        Me.lblLeg05.Size = New System.Drawing.Size(47, 16)
        Me.lblLeg05.TabIndex = 4
        Me.lblLeg05.Text = "lblLeg05"
        '
        'lblLeg04
        '
        Me.lblLeg04.AutoSize = True
        Me.lblLeg04.ContextMenu = Me.mnuCont
        Me.lblLeg04.Location = New System.Drawing.Point(8, 92)
        Me.lblLeg04.Name = "lblLeg04"
        Me.lblLeg04.Size = New System.Drawing.Size(47, 16)
        Me.lblLeg04.TabIndex = 3
        Me.lblLeg04.Text = "lblLeg04"
        '
        'lblLeg03
        '
        Me.lblLeg03.AutoSize = True
        Me.lblLeg03.ContextMenu = Me.mnuCont
        Me.lblLeg03.Location = New System.Drawing.Point(8, 71)
        Me.lblLeg03.Name = "lblLeg03"
        Me.lblLeg03.Size = New System.Drawing.Size(47, 16)
        Me.lblLeg03.TabIndex = 2
        Me.lblLeg03.Text = "lblLeg03"
        '
        'lblLeg02
        '
        Me.lblLeg02.AutoSize = True
        Me.lblLeg02.ContextMenu = Me.mnuCont
        Me.lblLeg02.Location = New System.Drawing.Point(8, 50)
        Me.lblLeg02.Name = "lblLeg02"
        Me.lblLeg02.Size = New System.Drawing.Size(47, 16)
        Me.lblLeg02.TabIndex = 1
        Me.lblLeg02.Text = "lblLeg02"
        '
        'lblLeg01
        '
        Me.lblLeg01.AutoSize = True
        Me.lblLeg01.ContextMenu = Me.mnuCont
        Me.lblLeg01.Location = New System.Drawing.Point(8, 29)
        Me.lblLeg01.Name = "lblLeg01"
        Me.lblLeg01.Size = New System.Drawing.Size(47, 16)
        Me.lblLeg01.TabIndex = 0
        Me.lblLeg01.Text = "lblLeg01"
        '
        'pnlMedie
        '
        Me.pnlMedie.Controls.Add(Me.gbStatistic)
        Me.pnlMedie.Controls.Add(Me.pnlButtons)
        Me.pnlMedie.Controls.Add(Me.pnlFill)
        Me.pnlMedie.Controls.Add(Me.pnlFill1)
        Me.pnlMedie.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.pnlMedie.Location = New System.Drawing.Point(0, 301)
        Me.pnlMedie.Name = "pnlMedie"
        Me.pnlMedie.Size = New System.Drawing.Size(688, 88)
        Me.pnlMedie.TabIndex = 9
        Me.pnlMedie.Visible = False
        '
        'gbStatistic
        '
        Me.gbStatistic.Controls.Add(Me.lbl04)
        Me.gbStatistic.Controls.Add(Me.lblMaxVisible)
        Me.gbStatistic.Controls.Add(Me.lbl03)
        Me.gbStatistic.Controls.Add(Me.lblMin)
        Me.gbStatistic.Controls.Add(Me.lbl02)
        Me.gbStatistic.Controls.Add(Me.lblMax)
        Me.gbStatistic.Controls.Add(Me.lbl01)
        Me.gbStatistic.Controls.Add(Me.lblAvrgVisible)
        Me.gbStatistic.Controls.Add(Me.lbl06)
        Me.gbStatistic.Controls.Add(Me.lblAvrg)
        Me.gbStatistic.Controls.Add(Me.lbl05)
        Me.gbStatistic.Controls.Add(Me.lblMinVisible)
        Me.gbStatistic.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.gbStatistic.Location = New System.Drawing.Point(4, 4)
        Me.gbStatistic.Name = "gbStatistic"
        Me.gbStatistic.Size = New System.Drawing.Size(560, 76)
        Me.gbStatistic.TabIndex = 13
        Me.gbStatistic.TabStop = False
        Me.gbStatistic.Text = "gbStatistic"
        '
        'lbl04
        '
        Me.lbl04.AutoSize = True
        Me.lbl04.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbl04.Location = New System.Drawing.Point(192, 49)
        Me.lbl04.Name = "lbl04"
        Me.lbl04.Size = New System.Drawing.Size(28, 16)
        Me.lbl04.TabIndex = 7
        Me.lbl04.Text = "lbl04"
        '
        'lblMaxVisible
        '
        Me.lblMaxVisible.BackColor = System.Drawing.Color.White
        Me.lblMaxVisible.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblMaxVisible.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblMaxVisible.Location = New System.Drawing.Point(112, 18)
        Me.lblMaxVisible.Name = "lblMaxVisible"
        Me.lblMaxVisible.Size = New System.Drawing.Size(64, 23)
        Me.lblMaxVisible.TabIndex = 6
        Me.lblMaxVisible.Text = "lblMaxVisible"
        Me.lblMaxVisible.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lbl03
        '
        Me.lbl03.AutoSize = True
        Me.lbl03.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbl03.Location = New System.Drawing.Point(192, 22)
        Me.lbl03.Name = "lbl03"
        Me.lbl03.Size = New System.Drawing.Size(28, 16)
        Me.lbl03.TabIndex = 5
        Me.lbl03.Text = "lbl03"
        '
        'lblMin
        '
        Me.lblMin.BackColor = System.Drawing.Color.White
        Me.lblMin.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblMin.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblMin.Location = New System.Drawing.Point(296, 45)
        Me.lblMin.Name = "lblMin"
        Me.lblMin.Size = New System.Drawing.Size(64, 23)
        Me.lblMin.TabIndex = 4
        Me.lblMin.Text = "lblMin"
        Me.lblMin.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lbl02
        '
        Me.lbl02.AutoSize = True
        Me.lbl02.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbl02.Location = New System.Drawing.Point(8, 49)
        Me.lbl02.Name = "lbl02"
        Me.lbl02.Size = New System.Drawing.Size(28, 16)
        Me.lbl02.TabIndex = 3
        Me.lbl02.Text = "lbl02"
        '
        'lblMax
        '
        Me.lblMax.BackColor = System.Drawing.Color.White
        Me.lblMax.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblMax.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblMax.Location = New System.Drawing.Point(296, 18)
        Me.lblMax.Name = "lblMax"
        Me.lblMax.Size = New System.Drawing.Size(64, 23)
        Me.lblMax.TabIndex = 2
        Me.lblMax.Text = "lblMax"
        Me.lblMax.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lbl01
        '
        Me.lbl01.AutoSize = True
        Me.lbl01.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbl01.Location = New System.Drawing.Point(8, 22)
        Me.lbl01.Name = "lbl01"
        Me.lbl01.Size = New System.Drawing.Size(28, 16)
        Me.lbl01.TabIndex = 1
        Me.lbl01.Text = "lbl01"
        '
        'lblAvrgVisible
        '
        Me.lblAvrgVisible.BackColor = System.Drawing.Color.White
        Me.lblAvrgVisible.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblAvrgVisible.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblAvrgVisible.Location = New System.Drawing.Point(480, 18)
        Me.lblAvrgVisible.Name = "lblAvrgVisible"
        Me.lblAvrgVisible.Size = New System.Drawing.Size(64, 23)
        Me.lblAvrgVisible.TabIndex = 12
        Me.lblAvrgVisible.Text = "lblAvrgVisible"
        Me.lblAvrgVisible.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lbl06
        '
        Me.lbl06.AutoSize = True
        Me.lbl06.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbl06.Location = New System.Drawing.Point(376, 49)
        Me.lbl06.Name = "lbl06"
        Me.lbl06.Size = New System.Drawing.Size(28, 16)
        Me.lbl06.TabIndex = 11
        Me.lbl06.Text = "lbl06"
        '
        'lblAvrg
        '
        Me.lblAvrg.BackColor = System.Drawing.Color.White
        Me.lblAvrg.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblAvrg.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblAvrg.Location = New System.Drawing.Point(480, 45)
        Me.lblAvrg.Name = "lblAvrg"
        Me.lblAvrg.Size = New System.Drawing.Size(64, 23)
        Me.lblAvrg.TabIndex = 10
        Me.lblAvrg.Text = "lblAvrg"
        Me.lblAvrg.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lbl05
        '
        Me.lbl05.AutoSize = True
        Me.lbl05.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbl05.Location = New System.Drawing.Point(376, 22)
        Me.lbl05.Name = "lbl05"
        Me.lbl05.Size = New System.Drawing.Size(28, 16)
        Me.lbl05.TabIndex = 9
        Me.lbl05.Text = "lbl05"
        '
        'lblMinVisible
        '
        Me.lblMinVisible.BackColor = System.Drawing.Color.White
        Me.lblMinVisible.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblMinVisible.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblMinVisible.Location = New System.Drawing.Point(112, 45)
        Me.lblMinVisible.Name = "lblMinVisible"
        Me.lblMinVisible.Size = New System.Drawing.Size(64, 23)
        Me.lblMinVisible.TabIndex = 8
        Me.lblMinVisible.Text = "lblMinVisible"
        Me.lblMinVisible.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'pnlButtons
        '
        Me.pnlButtons.BackColor = System.Drawing.Color.White
        Me.pnlButtons.Controls.Add(Me.pbHome)
        Me.pnlButtons.Controls.Add(Me.pbPrint)
        Me.pnlButtons.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.pnlButtons.Location = New System.Drawing.Point(4, 43)
        Me.pnlButtons.Name = "pnlButtons"
        Me.pnlButtons.Size = New System.Drawing.Size(684, 37)
        Me.pnlButtons.TabIndex = 14
        '
        'pbHome
        '
        Me.pbHome.Image = CType(resources.GetObject("pbHome.Image"), System.Drawing.Image)
        Me.pbHome.Location = New System.Drawing.Point(624, 1)
        Me.pbHome.Name = "pbHome"
        Me.pbHome.Size = New System.Drawing.Size(47, 35)
        Me.pbHome.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.pbHome.TabIndex = 9
        Me.pbHome.TabStop = False
        '
        'pbPrint
        '
        Me.pbPrint.Image = CType(resources.GetObject("pbPrint.Image"), System.Drawing.Image)
        Me.pbPrint.Location = New System.Drawing.Point(568, 1)
        Me.pbPrint.Name = "pbPrint"
        Me.pbPrint.Size = New System.Drawing.Size(47, 35)
        Me.pbPrint.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.pbPrint.TabIndex = 8
        Me.pbPrint.TabStop = False
        '
        'pnlFill
        '
        Me.pnlFill.BackColor = System.Drawing.SystemColors.Control
        Me.pnlFill.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.pnlFill.Location = New System.Drawing.Point(4, 80)
        Me.pnlFill.Name = "pnlFill"
        Me.pnlFill.Size = New System.Drawing.Size(684, 8)
        Me.pnlFill.TabIndex = 3
        '
        'pnlFill1
        '
        Me.pnlFill1.Dock = System.Windows.Forms.DockStyle.Left
        Me.pnlFill1.Location = New System.Drawing.Point(0, 0)
        Me.pnlFill1.Name = "pnlFill1"
        Me.pnlFill1.Size = New System.Drawing.Size(4, 88)
        Me.pnlFill1.TabIndex = 15
        '
        'grG1
        '
        Me.grG1.AreaHeight = 0.76R
        Me.grG1.AreaWidth = 0.88R
        Me.grG1.BackColor = System.Drawing.SystemColors.Control
        Me.grG1.BorderColor = System.Drawing.SystemColors.Control
        Me.grG1.BorderLight = System.Drawing.SystemColors.Control
        Me.grG1.BorderShadow = System.Drawing.SystemColors.Control
        Me.grG1.BorderWidth = 0
        Me.grG1.BufferSize = 500
        Me.grG1.ContextMenu = Me.mnuCont
        Me.grG1.DataCursorColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.grG1.DataCursorMode = CType(1, Short)
        Me.grG1.DataCursorStyle = CType(1, Short)
        Me.grG1.DataCursorWindowtext = Nothing
        Me.grG1.DataCursorWindowtextFont = New System.Drawing.Font("Arial", 9.0!)
        Me.grG1.DataCursorX = 10.0R
        Me.grG1.DigitalFont = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.grG1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.grG1.EnablePanning = False
        Me.grG1.EnableTrackSizing = False
        Me.grG1.GridColor = System.Drawing.Color.Silver
        Me.grG1.GridMove = False
        Me.grG1.InLineWidth = 0
        Me.grG1.Location = New System.Drawing.Point(0, 0)
        Me.grG1.Name = "grG1"
        Me.grG1.OutLineWidth = 0
        Me.grG1.Size = New System.Drawing.Size(688, 277)
        Me.grG1.StatEnabled = True
        Me.grG1.SweepLineColor = System.Drawing.Color.Black
        Me.grG1.TabIndex = 10
        Me.grG1.TrackBorder = 0
        Me.grG1.Tracks.AddRange(New CSTSOFT.Win.TrendComponent.TrackItem() {Me.g01trk01})
        Me.grG1.XBands.AddRange(New CSTSOFT.Win.TrendComponent.BandItem() {Me.g01bi01})
        Me.grG1.XLabelColor = System.Drawing.Color.Black
        Me.grG1.XLabelFont = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.grG1.XSliderVisible = False
        '
        'pnlGraph
        '
        Me.pnlGraph.Controls.Add(Me.txtXMax)
        Me.pnlGraph.Controls.Add(Me.txtXMin)
        Me.pnlGraph.Controls.Add(Me.txtYMin)
        Me.pnlGraph.Controls.Add(Me.txtYMax)
        Me.pnlGraph.Controls.Add(Me.grG1)
        Me.pnlGraph.Controls.Add(Me.sbTime)
        Me.pnlGraph.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlGraph.Location = New System.Drawing.Point(0, 0)
        Me.pnlGraph.Name = "pnlGraph"
        Me.pnlGraph.Size = New System.Drawing.Size(688, 301)
        Me.pnlGraph.TabIndex = 11
        '
        'txtXMax
        '
        Me.txtXMax.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtXMax.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtXMax.Location = New System.Drawing.Point(563, 253)
        Me.txtXMax.Name = "txtXMax"
        Me.txtXMax.Size = New System.Drawing.Size(120, 21)
        Me.txtXMax.TabIndex = 14
        Me.txtXMax.Text = "txtXMax"
        Me.txtXMax.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.txtXMax.Visible = False
        '
        'txtXMin
        '
        Me.txtXMin.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.txtXMin.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtXMin.Location = New System.Drawing.Point(5, 253)
        Me.txtXMin.Name = "txtXMin"
        Me.txtXMin.Size = New System.Drawing.Size(120, 21)
        Me.txtXMin.TabIndex = 13
        Me.txtXMin.Text = "txtXMin"
        Me.txtXMin.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.txtXMin.Visible = False
        '
        'txtYMin
        '
        Me.txtYMin.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.txtYMin.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtYMin.Location = New System.Drawing.Point(11, 231)
        Me.txtYMin.Name = "txtYMin"
        Me.txtYMin.Size = New System.Drawing.Size(44, 21)
        Me.txtYMin.TabIndex = 12
        Me.txtYMin.Text = "txtYMin"
        Me.txtYMin.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.txtYMin.Visible = False
        '
        'txtYMax
        '
        Me.txtYMax.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtYMax.Location = New System.Drawing.Point(11, 9)
        Me.txtYMax.Name = "txtYMax"
        Me.txtYMax.Size = New System.Drawing.Size(44, 21)
        Me.txtYMax.TabIndex = 11
        Me.txtYMax.Text = "txtYMax"
        Me.txtYMax.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.txtYMax.Visible = False
        '
        'sbTime
        '
        Me.sbTime.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.sbTime.Location = New System.Drawing.Point(0, 277)
        Me.sbTime.Name = "sbTime"
        Me.sbTime.Size = New System.Drawing.Size(688, 24)
        Me.sbTime.TabIndex = 15
        '
        'mnuMain
        '
        Me.mnuMain.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuFile, Me.mnuOptions, Me.mnuView})
        '
        'mnuFile
        '
        Me.mnuFile.Index = 0
        Me.mnuFile.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuOpen, Me.mnuSep03, Me.mnuPrint, Me.mnuSep05, Me.mnuEsci})
        Me.mnuFile.Text = "mnuFile"
        '
        'mnuOpen
        '
        Me.mnuOpen.Index = 0
        Me.mnuOpen.Text = "mnuOpen"
        '
        'mnuSep03
        '
        Me.mnuSep03.Index = 1
        Me.mnuSep03.Text = "-"
        '
        'mnuPrint
        '
        Me.mnuPrint.Index = 2
        Me.mnuPrint.Text = "mnuPrint"
        '
        'mnuSep05
        '
        Me.mnuSep05.Index = 3
        Me.mnuSep05.Text = "-"
        '
        'mnuEsci
        '
        Me.mnuEsci.Index = 4
        Me.mnuEsci.Text = "mnuEsci"
        '
        'mnuOptions
        '
        Me.mnuOptions.Index = 1
        Me.mnuOptions.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuStoricoLegenda, Me.mnuStoricoData, Me.mnuSep04, Me.mnuStoricoAdd})
        Me.mnuOptions.Text = "mnuOptions"
        '
        'mnuStoricoLegenda
        '
        Me.mnuStoricoLegenda.Index = 0
        Me.mnuStoricoLegenda.Text = "mnuStoricoLegenda"
        '
        'mnuStoricoData
        '
        Me.mnuStoricoData.Index = 1
        Me.mnuStoricoData.Text = "mnuStoricoData"
        '
        'mnuSep04
        '
        Me.mnuSep04.Index = 2
        Me.mnuSep04.Text = "-"
        '
        'mnuStoricoAdd
        '
        Me.mnuStoricoAdd.Index = 3
        Me.mnuStoricoAdd.Text = "mnuStoricoAdd"
        '
        'mnuView
        '
        Me.mnuView.Index = 2
        Me.mnuView.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuZoom100})
        Me.mnuView.Text = "mnuView"
        '
        'mnuZoom100
        '
        Me.mnuZoom100.Index = 0
        Me.mnuZoom100.Text = "mnuZoom100"
        '
        'pnlProgress
        '
        Me.pnlProgress.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.pnlProgress.Controls.Add(Me.lblProgressVal)
        Me.pnlProgress.Controls.Add(Me.lblProgress)
        Me.pnlProgress.Controls.Add(Me.pbProgress)
        Me.pnlProgress.Location = New System.Drawing.Point(140, 90)
        Me.pnlProgress.Name = "pnlProgress"
        Me.pnlProgress.Size = New System.Drawing.Size(544, 125)
        Me.pnlProgress.TabIndex = 12
        Me.pnlProgress.Visible = False
        '
        'lblProgressVal
        '
        Me.lblProgressVal.Location = New System.Drawing.Point(104, 24)
        Me.lblProgressVal.Name = "lblProgressVal"
        Me.lblProgressVal.Size = New System.Drawing.Size(80, 23)
        Me.lblProgressVal.TabIndex = 2
        Me.lblProgressVal.Text = "lblProgressVal"
        '
        'lblProgress
        '
        Me.lblProgress.AutoSize = True
        Me.lblProgress.Location = New System.Drawing.Point(32, 24)
        Me.lblProgress.Name = "lblProgress"
        Me.lblProgress.Size = New System.Drawing.Size(61, 16)
        Me.lblProgress.TabIndex = 1
        Me.lblProgress.Text = "lblProgress"
        '
        'pbProgress
        '
        Me.pbProgress.Location = New System.Drawing.Point(32, 56)
        Me.pbProgress.Name = "pbProgress"
        Me.pbProgress.Size = New System.Drawing.Size(480, 23)
        Me.pbProgress.TabIndex = 0
        '
        'tmrProgress
        '
        Me.tmrProgress.Interval = 500
        '
        'frmStorico
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(824, 389)
        Me.Controls.Add(Me.pnlGraph)
        Me.Controls.Add(Me.pnlMedie)
        Me.Controls.Add(Me.pnlLegenda)
        Me.Controls.Add(Me.pnlProgress)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.Menu = Me.mnuMain
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(832, 423)
        Me.Name = "frmStorico"
        Me.Text = "frmStorico"
        Me.pnlLegenda.ResumeLayout(False)
        Me.pnlSfLegenda.ResumeLayout(False)
        Me.pnlMedie.ResumeLayout(False)
        Me.gbStatistic.ResumeLayout(False)
        Me.pnlButtons.ResumeLayout(False)
        Me.pnlGraph.ResumeLayout(False)
        Me.pnlProgress.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

#End Region

End Class
