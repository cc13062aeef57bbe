Partial Class Menupr
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.BtnBusquedaFacturasTDC = New System.Windows.Forms.Button()
        Me.BtnFacturasSAT = New System.Windows.Forms.Button()
        Me.BtnTransferenciaPagos = New System.Windows.Forms.Button()
        Me.LblUsuario = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'BtnBusquedaFacturasTDC
        '
        Me.BtnBusquedaFacturasTDC.Location = New System.Drawing.Point(24, 48)
        Me.BtnBusquedaFacturasTDC.Name = "BtnBusquedaFacturasTDC"
        Me.BtnBusquedaFacturasTDC.Size = New System.Drawing.Size(272, 36)
        Me.BtnBusquedaFacturasTDC.TabIndex = 0
        Me.BtnBusquedaFacturasTDC.Text = "Búsqueda Facturas TDC"
        Me.BtnBusquedaFacturasTDC.UseVisualStyleBackColor = True
        '
        'BtnFacturasSAT
        '
        Me.BtnFacturasSAT.Location = New System.Drawing.Point(24, 92)
        Me.BtnFacturasSAT.Name = "BtnFacturasSAT"
        Me.BtnFacturasSAT.Size = New System.Drawing.Size(272, 36)
        Me.BtnFacturasSAT.TabIndex = 1
        Me.BtnFacturasSAT.Text = "Facturas SAT"
        Me.BtnFacturasSAT.UseVisualStyleBackColor = True
        '
        'BtnTransferenciaPagos
        '
        Me.BtnTransferenciaPagos.Location = New System.Drawing.Point(24, 136)
        Me.BtnTransferenciaPagos.Name = "BtnTransferenciaPagos"
        Me.BtnTransferenciaPagos.Size = New System.Drawing.Size(272, 36)
        Me.BtnTransferenciaPagos.TabIndex = 2
        Me.BtnTransferenciaPagos.Text = "Transferencia de Pagos"
        Me.BtnTransferenciaPagos.UseVisualStyleBackColor = True
        '
        'LblUsuario
        '
        Me.LblUsuario.AutoSize = True
        Me.LblUsuario.Location = New System.Drawing.Point(24, 16)
        Me.LblUsuario.Name = "LblUsuario"
        Me.LblUsuario.Size = New System.Drawing.Size(0, 13)
        '
        'Menupr
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(320, 196)
        Me.Controls.Add(Me.LblUsuario)
        Me.Controls.Add(Me.BtnTransferenciaPagos)
        Me.Controls.Add(Me.BtnFacturasSAT)
        Me.Controls.Add(Me.BtnBusquedaFacturasTDC)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.Name = "Menupr"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "FenroDex"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents BtnBusquedaFacturasTDC As Button
    Friend WithEvents BtnFacturasSAT As Button
    Friend WithEvents BtnTransferenciaPagos As Button
    Friend WithEvents LblUsuario As Label
End Class
