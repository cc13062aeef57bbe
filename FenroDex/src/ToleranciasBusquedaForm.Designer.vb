Partial Class ToleranciasBusquedaForm
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.NudGEDias = New System.Windows.Forms.NumericUpDown()
        Me.NudOCDias = New System.Windows.Forms.NumericUpDown()
        Me.NudOCPorcentaje = New System.Windows.Forms.NumericUpDown()
        Me.BtnAceptar = New System.Windows.Forms.Button()
        Me.BtnCancelar = New System.Windows.Forms.Button()
        CType(Me.NudGEDias, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NudOCDias, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NudOCPorcentaje, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 16)
        Me.Label1.Name = "Label1"
        Me.Label1.Text = "Días de búsqueda GE:"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(12, 46)
        Me.Label2.Name = "Label2"
        Me.Label2.Text = "Días de búsqueda OC:"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(12, 76)
        Me.Label3.Name = "Label3"
        Me.Label3.Text = "% de importe OC:"
        '
        'NudGEDias
        '
        Me.NudGEDias.Location = New System.Drawing.Point(170, 14)
        Me.NudGEDias.Maximum = New Decimal(New Integer() {365, 0, 0, 0})
        Me.NudGEDias.Name = "NudGEDias"
        Me.NudGEDias.Size = New System.Drawing.Size(80, 20)
        Me.NudGEDias.TabIndex = 0
        '
        'NudOCDias
        '
        Me.NudOCDias.Location = New System.Drawing.Point(170, 44)
        Me.NudOCDias.Maximum = New Decimal(New Integer() {365, 0, 0, 0})
        Me.NudOCDias.Name = "NudOCDias"
        Me.NudOCDias.Size = New System.Drawing.Size(80, 20)
        Me.NudOCDias.TabIndex = 1
        '
        'NudOCPorcentaje
        '
        Me.NudOCPorcentaje.DecimalPlaces = 2
        Me.NudOCPorcentaje.Location = New System.Drawing.Point(170, 74)
        Me.NudOCPorcentaje.Name = "NudOCPorcentaje"
        Me.NudOCPorcentaje.Size = New System.Drawing.Size(80, 20)
        Me.NudOCPorcentaje.TabIndex = 2
        '
        'BtnAceptar
        '
        Me.BtnAceptar.Location = New System.Drawing.Point(94, 110)
        Me.BtnAceptar.Name = "BtnAceptar"
        Me.BtnAceptar.Size = New System.Drawing.Size(75, 23)
        Me.BtnAceptar.TabIndex = 3
        Me.BtnAceptar.Text = "Aceptar"
        Me.BtnAceptar.UseVisualStyleBackColor = True
        '
        'BtnCancelar
        '
        Me.BtnCancelar.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.BtnCancelar.Location = New System.Drawing.Point(175, 110)
        Me.BtnCancelar.Name = "BtnCancelar"
        Me.BtnCancelar.Size = New System.Drawing.Size(75, 23)
        Me.BtnCancelar.TabIndex = 4
        Me.BtnCancelar.Text = "Cancelar"
        Me.BtnCancelar.UseVisualStyleBackColor = True
        '
        'ToleranciasBusquedaForm
        '
        Me.AcceptButton = Me.BtnAceptar
        Me.CancelButton = Me.BtnCancelar
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(264, 145)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.NudGEDias)
        Me.Controls.Add(Me.NudOCDias)
        Me.Controls.Add(Me.NudOCPorcentaje)
        Me.Controls.Add(Me.BtnAceptar)
        Me.Controls.Add(Me.BtnCancelar)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "ToleranciasBusquedaForm"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Tolerancias de búsqueda"
        CType(Me.NudGEDias, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NudOCDias, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NudOCPorcentaje, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents Label1 As Label
    Friend WithEvents Label2 As Label
    Friend WithEvents Label3 As Label
    Friend WithEvents NudGEDias As NumericUpDown
    Friend WithEvents NudOCDias As NumericUpDown
    Friend WithEvents NudOCPorcentaje As NumericUpDown
    Friend WithEvents BtnAceptar As Button
    Friend WithEvents BtnCancelar As Button
End Class
