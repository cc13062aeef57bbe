Partial Class db_facturas_SAT
    Inherits System.Windows.Forms.Form

    'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.date1 = New System.Windows.Forms.DateTimePicker()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.date2 = New System.Windows.Forms.DateTimePicker()
        Me.ch_rfc = New System.Windows.Forms.CheckBox()
        Me.ch_importe = New System.Windows.Forms.CheckBox()
        Me.ch_nombre = New System.Windows.Forms.CheckBox()
        Me.ch_lista_rfc = New System.Windows.Forms.CheckBox()
        Me.chFolioFiscal = New System.Windows.Forms.CheckBox()
        Me.chBusqFactFondoFijo = New System.Windows.Forms.CheckBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.txtBusqueda = New System.Windows.Forms.TextBox()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.Button2 = New System.Windows.Forms.Button()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.dxml = New System.Windows.Forms.Button()
        Me.dpdf = New System.Windows.Forms.Button()
        Me.btnExportaExcel = New System.Windows.Forms.Button()
        Me.BtnProcesar = New System.Windows.Forms.Button()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.ProgressPanelDescargarArchivos = New DevExpress.XtraWaitForm.ProgressPanel()
        Me.DataGridView1 = New System.Windows.Forms.DataGridView()
        Me.CmsAsociarAsientoRelacionado = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.ToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.AsociarAsientoRelacionadoToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.FolderBrowserDialog1 = New System.Windows.Forms.FolderBrowserDialog()
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        CType(Me.DataGridView1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.CmsAsociarAsientoRelacionado.SuspendLayout()
        Me.SuspendLayout()
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.Label1)
        Me.GroupBox1.Controls.Add(Me.date1)
        Me.GroupBox1.Controls.Add(Me.Label2)
        Me.GroupBox1.Controls.Add(Me.date2)
        Me.GroupBox1.Controls.Add(Me.ch_rfc)
        Me.GroupBox1.Controls.Add(Me.ch_importe)
        Me.GroupBox1.Controls.Add(Me.ch_nombre)
        Me.GroupBox1.Controls.Add(Me.ch_lista_rfc)
        Me.GroupBox1.Controls.Add(Me.chFolioFiscal)
        Me.GroupBox1.Controls.Add(Me.chBusqFactFondoFijo)
        Me.GroupBox1.Controls.Add(Me.Label4)
        Me.GroupBox1.Controls.Add(Me.txtBusqueda)
        Me.GroupBox1.Controls.Add(Me.Button1)
        Me.GroupBox1.Controls.Add(Me.Button2)
        Me.GroupBox1.Location = New System.Drawing.Point(12, 12)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(760, 110)
        Me.GroupBox1.TabIndex = 0
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Búsqueda de facturas"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(10, 24)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(41, 13)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Desde:"
        '
        'date1
        '
        Me.date1.Format = System.Windows.Forms.DateTimePickerFormat.Short
        Me.date1.Location = New System.Drawing.Point(60, 20)
        Me.date1.Name = "date1"
        Me.date1.Size = New System.Drawing.Size(110, 20)
        Me.date1.TabIndex = 1
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(180, 24)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(38, 13)
        Me.Label2.TabIndex = 2
        Me.Label2.Text = "Hasta:"
        '
        'date2
        '
        Me.date2.Format = System.Windows.Forms.DateTimePickerFormat.Short
        Me.date2.Location = New System.Drawing.Point(225, 20)
        Me.date2.Name = "date2"
        Me.date2.Size = New System.Drawing.Size(110, 20)
        Me.date2.TabIndex = 3
        '
        'ch_rfc
        '
        Me.ch_rfc.AutoSize = True
        Me.ch_rfc.Location = New System.Drawing.Point(10, 52)
        Me.ch_rfc.Name = "ch_rfc"
        Me.ch_rfc.Size = New System.Drawing.Size(47, 17)
        Me.ch_rfc.TabIndex = 4
        Me.ch_rfc.Text = "RFC"
        Me.ch_rfc.UseVisualStyleBackColor = True
        '
        'ch_importe
        '
        Me.ch_importe.AutoSize = True
        Me.ch_importe.Location = New System.Drawing.Point(70, 52)
        Me.ch_importe.Name = "ch_importe"
        Me.ch_importe.Size = New System.Drawing.Size(61, 17)
        Me.ch_importe.TabIndex = 5
        Me.ch_importe.Text = "Importe"
        Me.ch_importe.UseVisualStyleBackColor = True
        '
        'ch_nombre
        '
        Me.ch_nombre.AutoSize = True
        Me.ch_nombre.Location = New System.Drawing.Point(145, 52)
        Me.ch_nombre.Name = "ch_nombre"
        Me.ch_nombre.Size = New System.Drawing.Size(89, 17)
        Me.ch_nombre.TabIndex = 6
        Me.ch_nombre.Text = "Razón social"
        Me.ch_nombre.UseVisualStyleBackColor = True
        '
        'ch_lista_rfc
        '
        Me.ch_lista_rfc.AutoSize = True
        Me.ch_lista_rfc.Location = New System.Drawing.Point(245, 52)
        Me.ch_lista_rfc.Name = "ch_lista_rfc"
        Me.ch_lista_rfc.Size = New System.Drawing.Size(87, 17)
        Me.ch_lista_rfc.TabIndex = 7
        Me.ch_lista_rfc.Text = "Lista de RFC"
        Me.ch_lista_rfc.UseVisualStyleBackColor = True
        '
        'chFolioFiscal
        '
        Me.chFolioFiscal.AutoSize = True
        Me.chFolioFiscal.Location = New System.Drawing.Point(345, 52)
        Me.chFolioFiscal.Name = "chFolioFiscal"
        Me.chFolioFiscal.Size = New System.Drawing.Size(80, 17)
        Me.chFolioFiscal.TabIndex = 8
        Me.chFolioFiscal.Text = "Folio fiscal"
        Me.chFolioFiscal.UseVisualStyleBackColor = True
        '
        'chBusqFactFondoFijo
        '
        Me.chBusqFactFondoFijo.AutoSize = True
        Me.chBusqFactFondoFijo.Location = New System.Drawing.Point(440, 52)
        Me.chBusqFactFondoFijo.Name = "chBusqFactFondoFijo"
        Me.chBusqFactFondoFijo.Size = New System.Drawing.Size(135, 17)
        Me.chBusqFactFondoFijo.TabIndex = 9
        Me.chBusqFactFondoFijo.Text = "Fondo fijo (por asiento)"
        Me.chBusqFactFondoFijo.UseVisualStyleBackColor = True
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(10, 82)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(58, 13)
        Me.Label4.TabIndex = 10
        Me.Label4.Text = "Búsqueda:"
        '
        'txtBusqueda
        '
        Me.txtBusqueda.Location = New System.Drawing.Point(75, 79)
        Me.txtBusqueda.Name = "txtBusqueda"
        Me.txtBusqueda.Size = New System.Drawing.Size(420, 20)
        Me.txtBusqueda.TabIndex = 11
        '
        'Button1
        '
        Me.Button1.Location = New System.Drawing.Point(510, 77)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(100, 23)
        Me.Button1.TabIndex = 12
        Me.Button1.Text = "Buscar"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'Button2
        '
        Me.Button2.Location = New System.Drawing.Point(620, 77)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(100, 23)
        Me.Button2.TabIndex = 13
        Me.Button2.Text = "Log de facturas"
        Me.Button2.UseVisualStyleBackColor = True
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.dxml)
        Me.GroupBox2.Controls.Add(Me.dpdf)
        Me.GroupBox2.Controls.Add(Me.btnExportaExcel)
        Me.GroupBox2.Controls.Add(Me.BtnProcesar)
        Me.GroupBox2.Controls.Add(Me.Label5)
        Me.GroupBox2.Controls.Add(Me.Label3)
        Me.GroupBox2.Location = New System.Drawing.Point(780, 12)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(280, 110)
        Me.GroupBox2.TabIndex = 1
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Acciones"
        '
        'dxml
        '
        Me.dxml.Location = New System.Drawing.Point(10, 20)
        Me.dxml.Name = "dxml"
        Me.dxml.Size = New System.Drawing.Size(125, 23)
        Me.dxml.TabIndex = 0
        Me.dxml.Text = "Descargar XML"
        Me.dxml.UseVisualStyleBackColor = True
        '
        'dpdf
        '
        Me.dpdf.Location = New System.Drawing.Point(145, 20)
        Me.dpdf.Name = "dpdf"
        Me.dpdf.Size = New System.Drawing.Size(125, 23)
        Me.dpdf.TabIndex = 1
        Me.dpdf.Text = "Descargar PDF"
        Me.dpdf.UseVisualStyleBackColor = True
        '
        'btnExportaExcel
        '
        Me.btnExportaExcel.Location = New System.Drawing.Point(10, 50)
        Me.btnExportaExcel.Name = "btnExportaExcel"
        Me.btnExportaExcel.Size = New System.Drawing.Size(125, 23)
        Me.btnExportaExcel.TabIndex = 2
        Me.btnExportaExcel.Text = "Exportar a Excel"
        Me.btnExportaExcel.UseVisualStyleBackColor = True
        '
        'BtnProcesar
        '
        Me.BtnProcesar.Location = New System.Drawing.Point(145, 50)
        Me.BtnProcesar.Name = "BtnProcesar"
        Me.BtnProcesar.Size = New System.Drawing.Size(125, 23)
        Me.BtnProcesar.TabIndex = 3
        Me.BtnProcesar.Text = "Procesar"
        Me.BtnProcesar.UseVisualStyleBackColor = True
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(10, 84)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(57, 13)
        Me.Label5.TabIndex = 4
        Me.Label5.Text = "Registros:"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(75, 84)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(13, 13)
        Me.Label3.TabIndex = 5
        Me.Label3.Text = "0"
        '
        'ProgressPanelDescargarArchivos
        '
        Me.ProgressPanelDescargarArchivos.Caption = "Descargando archivos"
        Me.ProgressPanelDescargarArchivos.Description = "Espere por favor..."
        Me.ProgressPanelDescargarArchivos.Location = New System.Drawing.Point(1070, 30)
        Me.ProgressPanelDescargarArchivos.Name = "ProgressPanelDescargarArchivos"
        Me.ProgressPanelDescargarArchivos.Size = New System.Drawing.Size(246, 66)
        Me.ProgressPanelDescargarArchivos.TabIndex = 2
        Me.ProgressPanelDescargarArchivos.Visible = False
        '
        'DataGridView1
        '
        Me.DataGridView1.AllowUserToAddRows = False
        Me.DataGridView1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.DataGridView1.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DataGridView1.Location = New System.Drawing.Point(12, 130)
        Me.DataGridView1.Name = "DataGridView1"
        Me.DataGridView1.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.DataGridView1.Size = New System.Drawing.Size(1306, 457)
        Me.DataGridView1.TabIndex = 3
        '
        'CmsAsociarAsientoRelacionado
        '
        Me.CmsAsociarAsientoRelacionado.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripMenuItem1, Me.ToolStripMenuItem2, Me.AsociarAsientoRelacionadoToolStripMenuItem})
        Me.CmsAsociarAsientoRelacionado.Name = "CmsAsociarAsientoRelacionado"
        Me.CmsAsociarAsientoRelacionado.Size = New System.Drawing.Size(230, 70)
        '
        'ToolStripMenuItem1
        '
        Me.ToolStripMenuItem1.Name = "ToolStripMenuItem1"
        Me.ToolStripMenuItem1.Size = New System.Drawing.Size(229, 22)
        Me.ToolStripMenuItem1.Text = "Copiar"
        '
        'ToolStripMenuItem2
        '
        Me.ToolStripMenuItem2.Name = "ToolStripMenuItem2"
        Me.ToolStripMenuItem2.Size = New System.Drawing.Size(229, 22)
        Me.ToolStripMenuItem2.Text = "Pegar"
        '
        'AsociarAsientoRelacionadoToolStripMenuItem
        '
        Me.AsociarAsientoRelacionadoToolStripMenuItem.Name = "AsociarAsientoRelacionadoToolStripMenuItem"
        Me.AsociarAsientoRelacionadoToolStripMenuItem.Size = New System.Drawing.Size(229, 22)
        Me.AsociarAsientoRelacionadoToolStripMenuItem.Text = "Asociar asiento relacionado"
        '
        'db_facturas_SAT
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1330, 599)
        Me.Controls.Add(Me.ProgressPanelDescargarArchivos)
        Me.Controls.Add(Me.DataGridView1)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.GroupBox1)
        Me.Name = "db_facturas_SAT"
        Me.Text = "Facturas SAT"
        Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        CType(Me.DataGridView1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.CmsAsociarAsientoRelacionado.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Private components As System.ComponentModel.IContainer
    Friend WithEvents GroupBox1 As GroupBox
    Friend WithEvents GroupBox2 As GroupBox
    Friend WithEvents Label1 As Label
    Friend WithEvents Label2 As Label
    Friend WithEvents Label3 As Label
    Friend WithEvents Label4 As Label
    Friend WithEvents Label5 As Label
    Friend WithEvents txtBusqueda As TextBox
    Friend WithEvents Button1 As Button
    Friend WithEvents Button2 As Button
    Friend WithEvents ToolStripMenuItem1 As ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem2 As ToolStripMenuItem
    Friend WithEvents AsociarAsientoRelacionadoToolStripMenuItem As ToolStripMenuItem
End Class
