Imports System.Windows.Forms


Partial Public Class CSignalOutput
    Inherits JALDETO.GUI.CJaldetoAuxPrivateGUI

#Region "Windows Form Designer generated code "
    Friend WithEvents pnl_Headline As System.Windows.Forms.Panel
    Friend WithEvents lbl_InvalidConfiguration As System.Windows.Forms.Label
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents lbl_Special_Function As System.Windows.Forms.Label
    Friend WithEvents lbl_Headline As System.Windows.Forms.Label
    'Required by the Windows Form Designer
    'NOTE: The GUI Designer requires this procedure
    Private Sub InitializeComponent()
        Me.pnl_Headline = New System.Windows.Forms.Panel()
        Me.lbl_Headline = New System.Windows.Forms.Label()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.lbl_InvalidConfiguration = New System.Windows.Forms.Label()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.lbl_Special_Function = New System.Windows.Forms.Label()
        Me.pnl_Headline.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'pnl_Headline
        '
        Me.pnl_Headline.Controls.Add(Me.lbl_Headline)
        Me.pnl_Headline.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnl_Headline.Location = New System.Drawing.Point(0, 0)
        Me.pnl_Headline.Name = "pnl_Headline"
        Me.pnl_Headline.Size = New System.Drawing.Size(871, 30)
        Me.pnl_Headline.TabIndex = 0
        '
        'lbl_Headline
        '
        Me.lbl_Headline.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lbl_Headline.Font = New System.Drawing.Font("Arial", 9.5!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbl_Headline.Location = New System.Drawing.Point(0, 0)
        Me.lbl_Headline.Name = "lbl_Headline"
        Me.lbl_Headline.Size = New System.Drawing.Size(871, 30)
        Me.lbl_Headline.TabIndex = 0
        Me.lbl_Headline.Text = "lbl_Headline"
        Me.lbl_Headline.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Panel1
        '
        Me.Panel1.BackColor = System.Drawing.Color.White
        Me.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel1.Controls.Add(Me.lbl_InvalidConfiguration)
        Me.Panel1.Location = New System.Drawing.Point(426, 203)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(300, 100)
        Me.Panel1.TabIndex = 1
        '
        'lbl_InvalidConfiguration
        '
        Me.lbl_InvalidConfiguration.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lbl_InvalidConfiguration.ForeColor = System.Drawing.Color.Red
        Me.lbl_InvalidConfiguration.Location = New System.Drawing.Point(0, 0)
        Me.lbl_InvalidConfiguration.Name = "lbl_InvalidConfiguration"
        Me.lbl_InvalidConfiguration.Size = New System.Drawing.Size(298, 98)
        Me.lbl_InvalidConfiguration.TabIndex = 0
        Me.lbl_InvalidConfiguration.Text = "lbl_InvalidConfiguration"
        Me.lbl_InvalidConfiguration.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Panel2
        '
        Me.Panel2.Location = New System.Drawing.Point(270, 65)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(540, 345)
        Me.Panel2.TabIndex = 2
        '
        'lbl_Special_Function
        '
        Me.lbl_Special_Function.AutoSize = True
        Me.lbl_Special_Function.BackColor = System.Drawing.Color.White
        Me.lbl_Special_Function.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbl_Special_Function.ForeColor = System.Drawing.Color.Red
        Me.lbl_Special_Function.Location = New System.Drawing.Point(291, 424)
        Me.lbl_Special_Function.Name = "lbl_Special_Function"
        Me.lbl_Special_Function.Size = New System.Drawing.Size(100, 13)
        Me.lbl_Special_Function.TabIndex = 0
        Me.lbl_Special_Function.Text = "lbl_special_function"
        Me.lbl_Special_Function.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'CSignalOutput
        '
        Me.AutoScroll = True
        Me.AutoScrollMinSize = New System.Drawing.Size(871, 465)
        Me.Controls.Add(Me.lbl_Special_Function)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.Panel2)
        Me.Controls.Add(Me.pnl_Headline)
        Me.Name = "CSignalOutput"
        Me.Size = New System.Drawing.Size(871, 465)
        Me.pnl_Headline.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

#End Region

End Class
