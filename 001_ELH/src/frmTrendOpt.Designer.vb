<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmTrendOpt
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(frmTrendOpt))
        Me.lbl05 = New System.Windows.Forms.Label
        Me.btRemove = New System.Windows.Forms.Button
        Me.btAdd = New System.Windows.Forms.Button
        Me.twParamsAdded = New System.Windows.Forms.TreeView
        Me.ilTrendOpt = New System.Windows.Forms.ImageList(Me.components)
        Me.twParams = New System.Windows.Forms.TreeView
        Me.lbl06 = New System.Windows.Forms.Label
        Me.Line02 = New System.Windows.Forms.Label
        Me.Line01 = New System.Windows.Forms.Label
        Me.pnlAdd = New System.Windows.Forms.Panel
        Me.lblLine = New System.Windows.Forms.Label
        Me.lbl01 = New System.Windows.Forms.Label
        Me.btModifica = New System.Windows.Forms.Button
        Me.btAnnulla = New System.Windows.Forms.Button
        Me.btOk = New System.Windows.Forms.Button
        Me.ttTrendOpt = New System.Windows.Forms.ToolTip(Me.components)
        Me.pnlModCont = New System.Windows.Forms.Panel
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.btOk_02 = New System.Windows.Forms.Button
        Me.btOk_01 = New System.Windows.Forms.Button
        Me.btAnnulla_01 = New System.Windows.Forms.Button
        Me.lblEs = New System.Windows.Forms.Label
        Me.lblSfondo = New System.Windows.Forms.Label
        Me.btColor = New System.Windows.Forms.Button
        Me.cbThick = New System.Windows.Forms.ComboBox
        Me.lbl00 = New System.Windows.Forms.Label
        Me.lblName = New System.Windows.Forms.Label
        Me.dlgColor = New System.Windows.Forms.ColorDialog
        Me.pnlAdd.SuspendLayout()
        Me.pnlModCont.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'lbl05
        '
        Me.lbl05.AutoSize = True
        Me.lbl05.Location = New System.Drawing.Point(8, 8)
        Me.lbl05.Name = "lbl05"
        Me.lbl05.Size = New System.Drawing.Size(28, 16)
        Me.lbl05.TabIndex = 80
        Me.lbl05.Text = "lbl05"
        '
        'btRemove
        '
        Me.btRemove.Location = New System.Drawing.Point(248, 152)
        Me.btRemove.Name = "btRemove"
        Me.btRemove.Size = New System.Drawing.Size(40, 24)
        Me.btRemove.TabIndex = 78
        Me.btRemove.Text = "<"
        '
        'btAdd
        '
        Me.btAdd.Location = New System.Drawing.Point(248, 120)
        Me.btAdd.Name = "btAdd"
        Me.btAdd.Size = New System.Drawing.Size(40, 24)
        Me.btAdd.TabIndex = 76
        Me.btAdd.Text = ">"
        '
        'twParamsAdded
        '
        Me.twParamsAdded.BackColor = System.Drawing.Color.White
        Me.twParamsAdded.ImageList = Me.ilTrendOpt
        Me.twParamsAdded.Location = New System.Drawing.Point(296, 32)
        Me.twParamsAdded.Name = "twParamsAdded"
        Me.twParamsAdded.Size = New System.Drawing.Size(232, 224)
        Me.twParamsAdded.TabIndex = 73
        '
        'ilTrendOpt
        '
        Me.ilTrendOpt.ImageSize = New System.Drawing.Size(16, 16)
        Me.ilTrendOpt.ImageStream = CType(resources.GetObject("ilTrendOpt.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ilTrendOpt.TransparentColor = System.Drawing.Color.Magenta
        '
        'twParams
        '
        Me.twParams.BackColor = System.Drawing.Color.White
        Me.twParams.ImageList = Me.ilTrendOpt
        Me.twParams.Location = New System.Drawing.Point(8, 32)
        Me.twParams.Name = "twParams"
        Me.twParams.Size = New System.Drawing.Size(232, 256)
        Me.twParams.TabIndex = 72
        '
        'lbl06
        '
        Me.lbl06.AutoSize = True
        Me.lbl06.Location = New System.Drawing.Point(296, 8)
        Me.lbl06.Name = "lbl06"
        Me.lbl06.Size = New System.Drawing.Size(28, 16)
        Me.lbl06.TabIndex = 74
        Me.lbl06.Text = "lbl06"
        '
        'Line02
        '
        Me.Line02.BackColor = System.Drawing.SystemColors.ControlDark
        Me.Line02.Location = New System.Drawing.Point(16, 384)
        Me.Line02.Name = "Line02"
        Me.Line02.Size = New System.Drawing.Size(600, 1)
        Me.Line02.TabIndex = 82
        '
        'Line01
        '
        Me.Line01.BackColor = System.Drawing.SystemColors.ControlLightLight
        Me.Line01.Location = New System.Drawing.Point(16, 384)
        Me.Line01.Name = "Line01"
        Me.Line01.Size = New System.Drawing.Size(600, 2)
        Me.Line01.TabIndex = 81
        '
        'pnlAdd
        '
        Me.pnlAdd.Controls.Add(Me.lblLine)
        Me.pnlAdd.Controls.Add(Me.lbl01)
        Me.pnlAdd.Controls.Add(Me.Line02)
        Me.pnlAdd.Controls.Add(Me.Line01)
        Me.pnlAdd.Controls.Add(Me.lbl05)
        Me.pnlAdd.Controls.Add(Me.btRemove)
        Me.pnlAdd.Controls.Add(Me.btAdd)
        Me.pnlAdd.Controls.Add(Me.twParamsAdded)
        Me.pnlAdd.Controls.Add(Me.twParams)
        Me.pnlAdd.Controls.Add(Me.lbl06)
        Me.pnlAdd.Controls.Add(Me.btModifica)
        Me.pnlAdd.Controls.Add(Me.btAnnulla)
        Me.pnlAdd.Controls.Add(Me.btOk)
        Me.pnlAdd.Location = New System.Drawing.Point(8, 16)
        Me.pnlAdd.Name = "pnlAdd"
        Me.pnlAdd.Size = New System.Drawing.Size(64, 56)
        Me.pnlAdd.TabIndex = 77
        Me.pnlAdd.Visible = False
        '
        'lblLine
        '
        Me.lblLine.BackColor = System.Drawing.Color.Blue
        Me.lblLine.Location = New System.Drawing.Point(424, 275)
        Me.lblLine.Name = "lblLine"
        Me.lblLine.Size = New System.Drawing.Size(96, 1)
        Me.lblLine.TabIndex = 93
        '
        'lbl01
        '
        Me.lbl01.BackColor = System.Drawing.Color.White
        Me.lbl01.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lbl01.Location = New System.Drawing.Point(416, 264)
        Me.lbl01.Name = "lbl01"
        Me.lbl01.Size = New System.Drawing.Size(112, 24)
        Me.lbl01.TabIndex = 92
        '
        'btModifica
        '
        Me.btModifica.Enabled = False
        Me.btModifica.Location = New System.Drawing.Point(296, 264)
        Me.btModifica.Name = "btModifica"
        Me.btModifica.Size = New System.Drawing.Size(112, 24)
        Me.btModifica.TabIndex = 91
        Me.btModifica.Text = "btModifica"
        '
        'btAnnulla
        '
        Me.btAnnulla.Location = New System.Drawing.Point(8, 304)
        Me.btAnnulla.Name = "btAnnulla"
        Me.btAnnulla.Size = New System.Drawing.Size(168, 32)
        Me.btAnnulla.TabIndex = 90
        Me.btAnnulla.Text = "btAnnulla"
        '
        'btOk
        '
        Me.btOk.Location = New System.Drawing.Point(360, 304)
        Me.btOk.Name = "btOk"
        Me.btOk.Size = New System.Drawing.Size(168, 32)
        Me.btOk.TabIndex = 89
        Me.btOk.Text = "btOk"
        '
        'pnlModCont
        '
        Me.pnlModCont.Controls.Add(Me.Panel1)
        Me.pnlModCont.Controls.Add(Me.lblName)
        Me.pnlModCont.Location = New System.Drawing.Point(160, 40)
        Me.pnlModCont.Name = "pnlModCont"
        Me.pnlModCont.Size = New System.Drawing.Size(224, 232)
        Me.pnlModCont.TabIndex = 78
        Me.pnlModCont.Visible = False
        '
        'Panel1
        '
        Me.Panel1.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.Panel1.Controls.Add(Me.btOk_02)
        Me.Panel1.Controls.Add(Me.btOk_01)
        Me.Panel1.Controls.Add(Me.btAnnulla_01)
        Me.Panel1.Controls.Add(Me.lblEs)
        Me.Panel1.Controls.Add(Me.lblSfondo)
        Me.Panel1.Controls.Add(Me.btColor)
        Me.Panel1.Controls.Add(Me.cbThick)
        Me.Panel1.Controls.Add(Me.lbl00)
        Me.Panel1.Location = New System.Drawing.Point(24, 40)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(176, 148)
        Me.Panel1.TabIndex = 0
        '
        'btOk_02
        '
        Me.btOk_02.Location = New System.Drawing.Point(8, 104)
        Me.btOk_02.Name = "btOk_02"
        Me.btOk_02.Size = New System.Drawing.Size(56, 16)
        Me.btOk_02.TabIndex = 90
        Me.btOk_02.Text = "btOk_02"
        Me.btOk_02.Visible = False
        '
        'btOk_01
        '
        Me.btOk_01.Location = New System.Drawing.Point(96, 104)
        Me.btOk_01.Name = "btOk_01"
        Me.btOk_01.Size = New System.Drawing.Size(72, 32)
        Me.btOk_01.TabIndex = 89
        Me.btOk_01.Text = "btOk_01"
        '
        'btAnnulla_01
        '
        Me.btAnnulla_01.Location = New System.Drawing.Point(8, 104)
        Me.btAnnulla_01.Name = "btAnnulla_01"
        Me.btAnnulla_01.Size = New System.Drawing.Size(72, 32)
        Me.btAnnulla_01.TabIndex = 88
        Me.btAnnulla_01.Text = "btAnnulla_01"
        '
        'lblEs
        '
        Me.lblEs.BackColor = System.Drawing.Color.Blue
        Me.lblEs.Location = New System.Drawing.Point(16, 18)
        Me.lblEs.Name = "lblEs"
        Me.lblEs.Size = New System.Drawing.Size(144, 1)
        Me.lblEs.TabIndex = 87
        '
        'lblSfondo
        '
        Me.lblSfondo.BackColor = System.Drawing.Color.White
        Me.lblSfondo.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblSfondo.Location = New System.Drawing.Point(8, 8)
        Me.lblSfondo.Name = "lblSfondo"
        Me.lblSfondo.Size = New System.Drawing.Size(160, 24)
        Me.lblSfondo.TabIndex = 86
        '
        'btColor
        '
        Me.btColor.Location = New System.Drawing.Point(8, 72)
        Me.btColor.Name = "btColor"
        Me.btColor.Size = New System.Drawing.Size(160, 24)
        Me.btColor.TabIndex = 85
        Me.btColor.Text = "btColor"
        '
        'cbThick
        '
        Me.cbThick.Items.AddRange(New Object() {"1", "2", "3"})
        Me.cbThick.Location = New System.Drawing.Point(104, 40)
        Me.cbThick.Name = "cbThick"
        Me.cbThick.Size = New System.Drawing.Size(64, 21)
        Me.cbThick.TabIndex = 84
        Me.cbThick.Text = "cbThick"
        '
        'lbl00
        '
        Me.lbl00.AutoSize = True
        Me.lbl00.Location = New System.Drawing.Point(8, 44)
        Me.lbl00.Name = "lbl00"
        Me.lbl00.Size = New System.Drawing.Size(28, 16)
        Me.lbl00.TabIndex = 81
        Me.lbl00.Text = "lbl00"
        '
        'lblName
        '
        Me.lblName.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.lblName.Location = New System.Drawing.Point(24, 12)
        Me.lblName.Name = "lblName"
        Me.lblName.Size = New System.Drawing.Size(176, 16)
        Me.lblName.TabIndex = 83
        Me.lblName.Text = "lblName"
        Me.lblName.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'frmTrendOpt
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(546, 288)
        Me.ControlBox = False
        Me.Controls.Add(Me.pnlModCont)
        Me.Controls.Add(Me.pnlAdd)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Name = "frmTrendOpt"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "frmTrendOpt"
        Me.TopMost = True
        Me.pnlAdd.ResumeLayout(False)
        Me.pnlModCont.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

#End Region

    Friend WithEvents lbl05 As System.Windows.Forms.Label
    Friend WithEvents btRemove As System.Windows.Forms.Button
    Friend WithEvents btAdd As System.Windows.Forms.Button
    Friend WithEvents twParamsAdded As System.Windows.Forms.TreeView
    Friend WithEvents twParams As System.Windows.Forms.TreeView
    Friend WithEvents lbl06 As System.Windows.Forms.Label
    Friend WithEvents Line02 As System.Windows.Forms.Label
    Friend WithEvents Line01 As System.Windows.Forms.Label
    Friend WithEvents ttTrendOpt As System.Windows.Forms.ToolTip
    Friend WithEvents btAnnulla As System.Windows.Forms.Button
    Friend WithEvents btOk As System.Windows.Forms.Button
    Friend WithEvents btModifica As System.Windows.Forms.Button
    Friend WithEvents pnlAdd As System.Windows.Forms.Panel
    Friend WithEvents ilTrendOpt As System.Windows.Forms.ImageList
    Friend WithEvents lbl01 As System.Windows.Forms.Label
    Friend WithEvents lblLine As System.Windows.Forms.Label
    Friend WithEvents pnlModCont As System.Windows.Forms.Panel
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents lbl00 As System.Windows.Forms.Label
    Friend WithEvents lblName As System.Windows.Forms.Label
    Friend WithEvents cbThick As System.Windows.Forms.ComboBox
    Friend WithEvents btColor As System.Windows.Forms.Button
    Friend WithEvents lblSfondo As System.Windows.Forms.Label
    Friend WithEvents lblEs As System.Windows.Forms.Label
    Friend WithEvents btAnnulla_01 As System.Windows.Forms.Button
    Friend WithEvents btOk_01 As System.Windows.Forms.Button
    Friend WithEvents btOk_02 As System.Windows.Forms.Button
    Friend WithEvents dlgColor As System.Windows.Forms.ColorDialog
End Class
