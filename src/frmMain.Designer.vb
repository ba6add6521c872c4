<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMain
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.btnOptimizeServices = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'btnOptimizeServices
        '
        Me.btnOptimizeServices.Location = New System.Drawing.Point(12, 12)
        Me.btnOptimizeServices.Name = "btnOptimizeServices"
        Me.btnOptimizeServices.Size = New System.Drawing.Size(320, 40)
        Me.btnOptimizeServices.TabIndex = 0
        Me.btnOptimizeServices.Text = "系統避免服務全開機啟動"
        '
        'frmMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.ClientSize = New System.Drawing.Size(344, 64)
        Me.Controls.Add(Me.btnOptimizeServices)
        Me.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.Name = "frmMain"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents btnOptimizeServices As System.Windows.Forms.Button
End Class
