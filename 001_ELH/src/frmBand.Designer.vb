<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmBand
    Inherits System.Windows.Forms.Form

    'Form sovrascrive il metodo Dispose in modo da pulire l'elenco dei componenti.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.lbl01 = New System.Windows.Forms.Label()
        Me.lbl02 = New System.Windows.Forms.Label()
        Me.lbl03 = New System.Windows.Forms.Label()
        Me.lbl04 = New System.Windows.Forms.Label()
        Me.cbParameters = New System.Windows.Forms.ComboBox()
        Me.lblStartBand = New System.Windows.Forms.Label()
        Me.lblStopBand = New System.Windows.Forms.Label()
        Me.lblDifference = New System.Windows.Forms.Label()
        Me.btCopy = New System.Windows.Forms.Button()
        Me.lbl05 = New System.Windows.Forms.Label()
        Me.lblGradient = New System.Windows.Forms.Label()
        Me.lbl03T = New System.Windows.Forms.Label()
        Me.lbl02T = New System.Windows.Forms.Label()
        Me.lbl04T = New System.Windows.Forms.Label()
        Me.lbl06 = New System.Windows.Forms.Label()
        Me.lblDifferenceTime = New System.Windows.Forms.Label()
        Me.lblStartTime = New System.Windows.Forms.Label()
        Me.lblStopTime = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'lbl01
        '
        Me.lbl01.AutoSize = True
        Me.lbl01.Location = New System.Drawing.Point(8, 8)
        Me.lbl01.Name = "lbl01"
        Me.lbl01.Size = New System.Drawing.Size(28, 16)
        Me.lbl01.TabIndex = 0
        Me.lbl01.Text = "lbl01"
        '
        'lbl02
        '
        Me.lbl02.AutoSize = True
        Me.lbl02.Location = New System.Drawing.Point(8, 32)
        Me.lbl02.Name = "lbl02"
        Me.lbl02.Size = New System.Drawing.Size(28, 16)
        Me.lbl02.TabIndex = 1
        Me.lbl02.Text = "lbl02"
        '
        'lbl03
        '
        Me.lbl03.AutoSize = True
        Me.lbl03.Location = New System.Drawing.Point(8, 56)
        Me.lbl03.Name = "lbl03"
        Me.lbl03.Size = New System.Drawing.Size(28, 16)
        Me.lbl03.TabIndex = 2
        Me.lbl03.Text = "lbl03"
        '
        'lbl04
        '
        Me.lbl04.AutoSize = True
        Me.lbl04.Location = New System.Drawing.Point(8, 80)
        Me.lbl04.Name = "lbl04"
        Me.lbl04.Size = New System.Drawing.Size(28, 16)
        Me.lbl04.TabIndex = 3
        Me.lbl04.Text = "lbl04"
        '
        'cbParameters
        '
        Me.cbParameters.Location = New System.Drawing.Point(40, 5)
        Me.cbParameters.Name = "cbParameters"
        Me.cbParameters.Size = New System.Drawing.Size(208, 21)
        Me.cbParameters.TabIndex = 4
        Me.cbParameters.Text = "cbParameters"
        '
        'lblStartBand
        '
        Me.lblStartBand.Location = New System.Drawing.Point(40, 32)
        Me.lblStartBand.Name = "lblStartBand"
        Me.lblStartBand.Size = New System.Drawing.Size(40, 16)
        Me.lblStartBand.TabIndex = 5
        Me.lblStartBand.Text = "lblStartBand"
        '
        'lblStopBand
        '
        Me.lblStopBand.Location = New System.Drawing.Point(40, 56)
        Me.lblStopBand.Name = "lblStopBand"
        Me.lblStopBand.Size = New System.Drawing.Size(40, 16)
        Me.lblStopBand.TabIndex = 6
        Me.lblStopBand.Text = "lblStopBand"
        '
        'lblDifference
        '
        Me.lblDifference.Location = New System.Drawing.Point(40, 80)
        Me.lblDifference.Name = "lblDifference"
        Me.lblDifference.Size = New System.Drawing.Size(40, 16)
        Me.lblDifference.TabIndex = 7
        Me.lblDifference.Text = "lblDifference"
        '
        'btCopy
        '
        Me.btCopy.Location = New System.Drawing.Point(8, 128)
        Me.btCopy.Name = "btCopy"
        Me.btCopy.Size = New System.Drawing.Size(240, 24)
        Me.btCopy.TabIndex = 8
        Me.btCopy.Text = "btCopy"
        '
        'lbl05
        '
        Me.lbl05.AutoSize = True
        Me.lbl05.Location = New System.Drawing.Point(8, 104)
        Me.lbl05.Name = "lbl05"
        Me.lbl05.Size = New System.Drawing.Size(28, 16)
        Me.lbl05.TabIndex = 9
        Me.lbl05.Text = "lbl05"
        '
        'lblGradient
        '
        Me.lblGradient.Location = New System.Drawing.Point(40, 104)
        Me.lblGradient.Name = "lblGradient"
        Me.lblGradient.Size = New System.Drawing.Size(40, 16)
        Me.lblGradient.TabIndex = 10
        Me.lblGradient.Text = "lblGradient"
        '
        'lbl03T
        '
        Me.lbl03T.AutoSize = True
        Me.lbl03T.Location = New System.Drawing.Point(96, 56)
        Me.lbl03T.Name = "lbl03T"
        Me.lbl03T.Size = New System.Drawing.Size(35, 16)
        Me.lbl03T.TabIndex = 11
        Me.lbl03T.Text = "lbl03T"
        '
        'lbl02T
        '
        Me.lbl02T.AutoSize = True
        Me.lbl02T.Location = New System.Drawing.Point(96, 32)
        Me.lbl02T.Name = "lbl02T"
        Me.lbl02T.Size = New System.Drawing.Size(35, 16)
        Me.lbl02T.TabIndex = 12
        Me.lbl02T.Text = "lbl02T"
        '
        'lbl04T
        '
        Me.lbl04T.AutoSize = True
        Me.lbl04T.Location = New System.Drawing.Point(96, 80)
        Me.lbl04T.Name = "lbl04T"
        Me.lbl04T.Size = New System.Drawing.Size(35, 16)
        Me.lbl04T.TabIndex = 13
        Me.lbl04T.Text = "lbl04T"
        '
        'lbl06
        '
        Me.lbl06.AutoSize = True
        Me.lbl06.Location = New System.Drawing.Point(96, 104)
        Me.lbl06.Name = "lbl06"
        Me.lbl06.Size = New System.Drawing.Size(28, 16)
        Me.lbl06.TabIndex = 14
        Me.lbl06.Text = "lbl06"
        '
        'lblDifferenceTime
        '
        Me.lblDifferenceTime.Location = New System.Drawing.Point(136, 80)
        Me.lblDifferenceTime.Name = "lblDifferenceTime"
        Me.lblDifferenceTime.Size = New System.Drawing.Size(104, 16)
        Me.lblDifferenceTime.TabIndex = 17
        Me.lblDifferenceTime.Text = "lblDifferenceTime"
        '
        'lblStartTime
        '
        Me.lblStartTime.Location = New System.Drawing.Point(136, 32)
        Me.lblStartTime.Name = "lblStartTime"
        Me.lblStartTime.Size = New System.Drawing.Size(104, 16)
        Me.lblStartTime.TabIndex = 16
        Me.lblStartTime.Text = "lblStartTime"
        '
        'lblStopTime
        '
        Me.lblStopTime.Location = New System.Drawing.Point(136, 56)
        Me.lblStopTime.Name = "lblStopTime"
        Me.lblStopTime.Size = New System.Drawing.Size(104, 16)
        Me.lblStopTime.TabIndex = 15
        Me.lblStopTime.Text = "lblStopTime"
        '
        'frmBand
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(258, 160)
        Me.Controls.Add(Me.lblDifferenceTime)
        Me.Controls.Add(Me.lblStartTime)
        Me.Controls.Add(Me.lblStopTime)
        Me.Controls.Add(Me.lbl06)
        Me.Controls.Add(Me.lbl04T)
        Me.Controls.Add(Me.lbl02T)
        Me.Controls.Add(Me.lbl03T)
        Me.Controls.Add(Me.lblGradient)
        Me.Controls.Add(Me.lbl05)
        Me.Controls.Add(Me.btCopy)
        Me.Controls.Add(Me.lblDifference)
        Me.Controls.Add(Me.lblStopBand)
        Me.Controls.Add(Me.lblStartBand)
        Me.Controls.Add(Me.cbParameters)
        Me.Controls.Add(Me.lbl04)
        Me.Controls.Add(Me.lbl03)
        Me.Controls.Add(Me.lbl02)
        Me.Controls.Add(Me.lbl01)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Name = "frmBand"
        Me.ShowInTaskbar = False
        Me.Text = "frmBand"
        Me.TopMost = True
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents lbl01 As System.Windows.Forms.Label
    Friend WithEvents lbl02 As System.Windows.Forms.Label
    Friend WithEvents lbl03 As System.Windows.Forms.Label
    Friend WithEvents lbl04 As System.Windows.Forms.Label
    Friend WithEvents lblStartBand As System.Windows.Forms.Label
    Friend WithEvents lblStopBand As System.Windows.Forms.Label
    Friend WithEvents lblDifference As System.Windows.Forms.Label
    Friend WithEvents cbParameters As System.Windows.Forms.ComboBox
    Friend WithEvents btCopy As System.Windows.Forms.Button
    Friend WithEvents lbl05 As System.Windows.Forms.Label
    Friend WithEvents lblGradient As System.Windows.Forms.Label
    Friend WithEvents lbl03T As System.Windows.Forms.Label
    Friend WithEvents lbl02T As System.Windows.Forms.Label
    Friend WithEvents lbl04T As System.Windows.Forms.Label
    Friend WithEvents lbl06 As System.Windows.Forms.Label
    Friend WithEvents lblDifferenceTime As System.Windows.Forms.Label
    Friend WithEvents lblStartTime As System.Windows.Forms.Label
    Friend WithEvents lblStopTime As System.Windows.Forms.Label
End Class
