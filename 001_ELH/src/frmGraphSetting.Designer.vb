Partial Class frmGraphSetting
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Friend WithEvents pnlButton As System.Windows.Forms.Panel
    Friend WithEvents txtInterval As System.Windows.Forms.TextBox
    Friend WithEvents tc As System.Windows.Forms.TabControl
    Friend WithEvents tpVert As System.Windows.Forms.TabPage
    Friend WithEvents txtMinY As System.Windows.Forms.TextBox
    Friend WithEvents txtMaxY As System.Windows.Forms.TextBox
    Friend WithEvents tpOriz As System.Windows.Forms.TabPage
    Friend WithEvents lbl01 As System.Windows.Forms.Label
    Friend WithEvents btOk As System.Windows.Forms.Button
    Friend WithEvents lbl03 As System.Windows.Forms.Label
    Friend WithEvents btCancel As System.Windows.Forms.Button
    Friend WithEvents cbFormatY As System.Windows.Forms.ComboBox
    Friend WithEvents cbInterval As System.Windows.Forms.ComboBox
    Friend WithEvents lbl02 As System.Windows.Forms.Label
    Friend WithEvents lbl04 As System.Windows.Forms.Label
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.pnlButton = New System.Windows.Forms.Panel
        Me.btCancel = New System.Windows.Forms.Button
        Me.btOk = New System.Windows.Forms.Button
        Me.tc = New System.Windows.Forms.TabControl
        Me.tpVert = New System.Windows.Forms.TabPage
        Me.cbFormatY = New System.Windows.Forms.ComboBox
        Me.lbl03 = New System.Windows.Forms.Label
        Me.txtMinY = New System.Windows.Forms.TextBox
        Me.txtMaxY = New System.Windows.Forms.TextBox
        Me.lbl02 = New System.Windows.Forms.Label
        Me.lbl01 = New System.Windows.Forms.Label
        Me.tpOriz = New System.Windows.Forms.TabPage
        Me.cbInterval = New System.Windows.Forms.ComboBox
        Me.lbl04 = New System.Windows.Forms.Label
        Me.txtInterval = New System.Windows.Forms.TextBox
        Me.pnlButton.SuspendLayout()
        Me.tc.SuspendLayout()
        Me.tpOriz.SuspendLayout()
        Me.SuspendLayout()
        '
        'pnlButton
        '
        Me.pnlButton.Controls.Add(Me.btCancel)
        Me.pnlButton.Controls.Add(Me.btOk)
        Me.pnlButton.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.pnlButton.Location = New System.Drawing.Point(0, 120)
        Me.pnlButton.Name = "pnlButton"
        Me.pnlButton.Size = New System.Drawing.Size(322, 40)
        Me.pnlButton.TabIndex = 1
        '
        'btCancel
        '
        Me.btCancel.Location = New System.Drawing.Point(168, 8)
        Me.btCancel.Name = "btCancel"
        Me.btCancel.Size = New System.Drawing.Size(144, 23)
        Me.btCancel.TabIndex = 1
        Me.btCancel.Text = "btCancel"
        '
        'btOk
        '
        Me.btOk.Location = New System.Drawing.Point(8, 8)
        Me.btOk.Name = "btOk"
        Me.btOk.Size = New System.Drawing.Size(144, 23)
        Me.btOk.TabIndex = 0
        Me.btOk.Text = "btOk"
        '
        'tc
        '
        Me.tc.Controls.Add(Me.tpVert)
        Me.tc.Controls.Add(Me.tpOriz)
        Me.tc.Location = New System.Drawing.Point(120, 32)
        Me.tc.Multiline = True
        Me.tc.Name = "tc"
        Me.tc.SelectedIndex = 0
        Me.tc.Size = New System.Drawing.Size(48, 56)
        Me.tc.TabIndex = 2
        Me.tc.Visible = False
        '
        'tpVert
        '
        Me.tpVert.Location = New System.Drawing.Point(4, 40)
        Me.tpVert.Name = "tpVert"
        Me.tpVert.Size = New System.Drawing.Size(40, 12)
        Me.tpVert.TabIndex = 0
        Me.tpVert.Text = "tpVert"
        '
        'cbFormatY
        '
        Me.cbFormatY.Items.AddRange(New Object() {"0", "0.0", "0.00", "0.000"})
        Me.cbFormatY.Location = New System.Drawing.Point(232, 80)
        Me.cbFormatY.Name = "cbFormatY"
        Me.cbFormatY.Size = New System.Drawing.Size(64, 21)
        Me.cbFormatY.TabIndex = 8
        Me.cbFormatY.Text = "cbFormatY"
        '
        'lbl03
        '
        Me.lbl03.AutoSize = True
        Me.lbl03.Location = New System.Drawing.Point(24, 83)
        Me.lbl03.Name = "lbl03"
        Me.lbl03.Size = New System.Drawing.Size(28, 16)
        Me.lbl03.TabIndex = 5
        Me.lbl03.Text = "lbl03"
        '
        'txtMinY
        '
        Me.txtMinY.Location = New System.Drawing.Point(232, 48)
        Me.txtMinY.Name = "txtMinY"
        Me.txtMinY.Size = New System.Drawing.Size(64, 20)
        Me.txtMinY.TabIndex = 3
        Me.txtMinY.Text = "txtMinY"
        '
        'txtMaxY
        '
        Me.txtMaxY.Location = New System.Drawing.Point(232, 16)
        Me.txtMaxY.Name = "txtMaxY"
        Me.txtMaxY.Size = New System.Drawing.Size(64, 20)
        Me.txtMaxY.TabIndex = 2
        Me.txtMaxY.Text = "txtMaxY"
        '
        'lbl02
        '
        Me.lbl02.AutoSize = True
        Me.lbl02.Location = New System.Drawing.Point(24, 51)
        Me.lbl02.Name = "lbl02"
        Me.lbl02.Size = New System.Drawing.Size(28, 16)
        Me.lbl02.TabIndex = 1
        Me.lbl02.Text = "lbl02"
        '
        'lbl01
        '
        Me.lbl01.AutoSize = True
        Me.lbl01.Location = New System.Drawing.Point(24, 19)
        Me.lbl01.Name = "lbl01"
        Me.lbl01.Size = New System.Drawing.Size(28, 16)
        Me.lbl01.TabIndex = 0
        Me.lbl01.Text = "lbl01"
        '
        'tpOriz
        '
        Me.tpOriz.Controls.Add(Me.cbInterval)
        Me.tpOriz.Controls.Add(Me.lbl04)
        Me.tpOriz.Controls.Add(Me.txtInterval)
        Me.tpOriz.Location = New System.Drawing.Point(4, 25)
        Me.tpOriz.Name = "tpOriz"
        Me.tpOriz.Size = New System.Drawing.Size(314, 115)
        Me.tpOriz.TabIndex = 1
        Me.tpOriz.Text = "tpOriz"
        Me.tpOriz.Visible = False
        '
        'cbInterval
        '
        Me.cbInterval.Location = New System.Drawing.Point(208, 48)
        Me.cbInterval.Name = "cbInterval"
        Me.cbInterval.Size = New System.Drawing.Size(88, 21)
        Me.cbInterval.TabIndex = 11
        Me.cbInterval.Text = "cbInterval"
        '
        'lbl04
        '
        Me.lbl04.AutoSize = True
        Me.lbl04.Location = New System.Drawing.Point(16, 48)
        Me.lbl04.Name = "lbl04"
        Me.lbl04.Size = New System.Drawing.Size(28, 16)
        Me.lbl04.TabIndex = 10
        Me.lbl04.Text = "lbl04"
        '
        'txtInterval
        '
        Me.txtInterval.Location = New System.Drawing.Point(128, 48)
        Me.txtInterval.Name = "txtInterval"
        Me.txtInterval.Size = New System.Drawing.Size(64, 20)
        Me.txtInterval.TabIndex = 9
        Me.txtInterval.Text = "txtInterval"
        '
        'frmGraphSetting
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(322, 160)
        Me.ControlBox = False
        Me.Controls.Add(Me.tc)
        Me.Controls.Add(Me.pnlButton)
        Me.Controls.Add(Me.cbFormatY)
        Me.Controls.Add(Me.lbl01)
        Me.Controls.Add(Me.lbl03)
        Me.Controls.Add(Me.txtMinY)
        Me.Controls.Add(Me.lbl02)
        Me.Controls.Add(Me.txtMaxY)
        Me.DockPadding.Top = 8
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Name = "frmGraphSetting"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "frmGraphSetting"
        Me.TopMost = True
        Me.pnlButton.ResumeLayout(False)
        Me.tc.ResumeLayout(False)
        Me.tpOriz.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
