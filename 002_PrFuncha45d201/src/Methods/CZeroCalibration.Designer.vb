Namespace Methods
    Partial Class CZeroCalibration
        Private components As System.ComponentModel.IContainer

        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            If disposing Then
                If Not (components Is Nothing) Then
                    components.Dispose()
                End If
                Me.CloseCommunication()
            End If
            MyBase.Dispose(disposing)
        End Sub
        <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
            Me.ParamPanel = New System.Windows.Forms.Panel
            Me.SuspendLayout()
            '
            'CJaldetoProgressBar1
            '
            Me.CJaldetoProgressBar1.Location = New System.Drawing.Point(0, 240)
            Me.CJaldetoProgressBar1.Name = "CJaldetoProgressBar1"
            Me.CJaldetoProgressBar1.Size = New System.Drawing.Size(648, 72)
            '
            'ParamPanel
            '
            Me.ParamPanel.AutoScroll = True
            Me.ParamPanel.Dock = System.Windows.Forms.DockStyle.Fill
            Me.ParamPanel.Location = New System.Drawing.Point(0, 32)
            Me.ParamPanel.Name = "ParamPanel"
            Me.ParamPanel.Size = New System.Drawing.Size(648, 208)
            Me.ParamPanel.TabIndex = 5
            '
            'CZeroCalibration
            '
            Me.AutoScroll = True
            Me.AutoScrollMinSize = New System.Drawing.Size(648, 240)
            Me.Controls.Add(Me.ParamPanel)
            Me.Name = "CZeroCalibration"
            Me.Size = New System.Drawing.Size(631, 223)
            Me.Controls.SetChildIndex(Me.CJaldetoProgressBar1, 0)
            Me.Controls.SetChildIndex(Me.ParamPanel, 0)
            Me.ResumeLayout(False)

        End Sub
        Friend WithEvents ParamPanel As System.Windows.Forms.Panel

    End Class
End Namespace
