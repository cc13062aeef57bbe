Partial Class WaitDialog
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.LblMensaje = New System.Windows.Forms.Label()
        Me.PbarEspera = New System.Windows.Forms.ProgressBar()
        Me.SuspendLayout()
        '
        'LblMensaje
        '
        Me.LblMensaje.Location = New System.Drawing.Point(12, 12)
        Me.LblMensaje.Name = "LblMensaje"
        Me.LblMensaje.Size = New System.Drawing.Size(336, 36)
        Me.LblMensaje.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'PbarEspera
        '
        Me.PbarEspera.Location = New System.Drawing.Point(12, 56)
        Me.PbarEspera.Name = "PbarEspera"
        Me.PbarEspera.Size = New System.Drawing.Size(336, 18)
        Me.PbarEspera.Style = System.Windows.Forms.ProgressBarStyle.Marquee
        '
        'WaitDialog
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(360, 86)
        Me.ControlBox = False
        Me.Controls.Add(Me.PbarEspera)
        Me.Controls.Add(Me.LblMensaje)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Name = "WaitDialog"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Espere por favor"
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents LblMensaje As Label
    Friend WithEvents PbarEspera As ProgressBar
End Class
