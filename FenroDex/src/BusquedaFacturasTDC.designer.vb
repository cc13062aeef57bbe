Partial Class BusquedaFacturasTDC
    Inherits System.Windows.Forms.Form

    'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(BusquedaFacturasTDC))
        Me.LblTitulo = New System.Windows.Forms.Label()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.gridReporteTDC = New DevExpress.XtraGrid.GridControl()
        Me.GridView1 = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.CmbPeriodoFinal = New System.Windows.Forms.ComboBox()
        Me.TxtAnyoFinal = New System.Windows.Forms.NumericUpDown()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.GBoxPeriodo = New System.Windows.Forms.GroupBox()
        Me.CmbPeriodoInicial = New System.Windows.Forms.ComboBox()
        Me.TxtAnyoInicial = New System.Windows.Forms.NumericUpDown()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.GroupBox5 = New System.Windows.Forms.GroupBox()
        Me.BtnExportar = New System.Windows.Forms.Button()
        Me.GboxBuscar = New System.Windows.Forms.GroupBox()
        Me.BtnConsultar = New System.Windows.Forms.Button()
        Me.CheckedComboBoxEdit1 = New DevExpress.XtraEditors.CheckedComboBoxEdit()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.CmbCategorias = New System.Windows.Forms.ComboBox()
        Me.CmbPerfilesUsuario = New System.Windows.Forms.ComboBox()
        Me.BtnBuscarFacturas = New System.Windows.Forms.Button()
        Me.ofdCargarReporte = New System.Windows.Forms.OpenFileDialog()
        Me.StatusStrip1 = New System.Windows.Forms.StatusStrip()
        Me.LblStatus = New System.Windows.Forms.ToolStripStatusLabel()
        Me.PbarCurrentRow = New System.Windows.Forms.ToolStripProgressBar()
        Me.SaveFileDialog1 = New System.Windows.Forms.SaveFileDialog()
        Me.GroupBox3.SuspendLayout()
        CType(Me.gridReporteTDC, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GridView1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox2.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        CType(Me.TxtAnyoFinal, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GBoxPeriodo.SuspendLayout()
        CType(Me.TxtAnyoInicial, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox5.SuspendLayout()
        Me.GboxBuscar.SuspendLayout()
        CType(Me.CheckedComboBoxEdit1.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.StatusStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'LblTitulo
        '
        Me.LblTitulo.AutoSize = True
        Me.LblTitulo.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblTitulo.ForeColor = System.Drawing.SystemColors.ControlText
        Me.LblTitulo.Location = New System.Drawing.Point(25, 19)
        Me.LblTitulo.Name = "LblTitulo"
        Me.LblTitulo.Size = New System.Drawing.Size(319, 20)
        Me.LblTitulo.TabIndex = 26
        Me.LblTitulo.Text = "Búsqueda de facturas de tarjetas de crédito"
        '
        'GroupBox3
        '
        Me.GroupBox3.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox3.Controls.Add(Me.gridReporteTDC)
        Me.GroupBox3.ForeColor = System.Drawing.SystemColors.ControlText
        Me.GroupBox3.Location = New System.Drawing.Point(26, 262)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(1279, 312)
        Me.GroupBox3.TabIndex = 19
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "Previsualización"
        '
        'gridReporteTDC
        '
        Me.gridReporteTDC.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gridReporteTDC.Location = New System.Drawing.Point(3, 16)
        Me.gridReporteTDC.MainView = Me.GridView1
        Me.gridReporteTDC.Name = "gridReporteTDC"
        Me.gridReporteTDC.Size = New System.Drawing.Size(1273, 293)
        Me.gridReporteTDC.TabIndex = 0
        Me.gridReporteTDC.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.GridView1})
        '
        'GridView1
        '
        Me.GridView1.Appearance.EvenRow.BackColor2 = System.Drawing.Color.LightSteelBlue
        Me.GridView1.GridControl = Me.gridReporteTDC
        Me.GridView1.Name = "GridView1"
        Me.GridView1.OptionsPrint.AutoWidth = False
        Me.GridView1.OptionsPrint.UsePrintStyles = False
        Me.GridView1.OptionsView.ColumnAutoWidth = False
        '
        'GroupBox2
        '
        Me.GroupBox2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox2.Controls.Add(Me.GroupBox1)
        Me.GroupBox2.Controls.Add(Me.GBoxPeriodo)
        Me.GroupBox2.Controls.Add(Me.GroupBox5)
        Me.GroupBox2.Controls.Add(Me.GboxBuscar)
        Me.GroupBox2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.GroupBox2.Location = New System.Drawing.Point(26, 52)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(1276, 204)
        Me.GroupBox2.TabIndex = 27
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Búsqueda de facturas"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.CmbPeriodoFinal)
        Me.GroupBox1.Controls.Add(Me.TxtAnyoFinal)
        Me.GroupBox1.Controls.Add(Me.Label3)
        Me.GroupBox1.Controls.Add(Me.Label4)
        Me.GroupBox1.Location = New System.Drawing.Point(191, 20)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(200, 92)
        Me.GroupBox1.TabIndex = 41
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Periodo Final:"
        '
        'CmbPeriodoFinal
        '
        Me.CmbPeriodoFinal.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CmbPeriodoFinal.FormattingEnabled = True
        Me.CmbPeriodoFinal.Items.AddRange(New Object() {"ENERO", "FEBRERO", "MARZO", "ABRIL", "MAYO", "JUNIO", "JULIO", "AGOSTO", "SEPTIEMBRE", "OCTUBRE", "NOVIEMBRE", "DICIEMBRE"})
        Me.CmbPeriodoFinal.Location = New System.Drawing.Point(42, 23)
        Me.CmbPeriodoFinal.Name = "CmbPeriodoFinal"
        Me.CmbPeriodoFinal.Size = New System.Drawing.Size(121, 21)
        Me.CmbPeriodoFinal.TabIndex = 11
        '
        'TxtAnyoFinal
        '
        Me.TxtAnyoFinal.Location = New System.Drawing.Point(42, 59)
        Me.TxtAnyoFinal.Maximum = New Decimal(New Integer() {2100, 0, 0, 0})
        Me.TxtAnyoFinal.Minimum = New Decimal(New Integer() {1900, 0, 0, 0})
        Me.TxtAnyoFinal.Name = "TxtAnyoFinal"
        Me.TxtAnyoFinal.Size = New System.Drawing.Size(121, 20)
        Me.TxtAnyoFinal.TabIndex = 10
        Me.TxtAnyoFinal.Value = New Decimal(New Integer() {1900, 0, 0, 0})
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(9, 60)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(29, 13)
        Me.Label3.TabIndex = 8
        Me.Label3.Text = "Año:"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(6, 25)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(30, 13)
        Me.Label4.TabIndex = 7
        Me.Label4.Text = "Mes:"
        '
        'GBoxPeriodo
        '
        Me.GBoxPeriodo.Controls.Add(Me.CmbPeriodoInicial)
        Me.GBoxPeriodo.Controls.Add(Me.TxtAnyoInicial)
        Me.GBoxPeriodo.Controls.Add(Me.Label2)
        Me.GBoxPeriodo.Controls.Add(Me.Label1)
        Me.GBoxPeriodo.Location = New System.Drawing.Point(7, 20)
        Me.GBoxPeriodo.Name = "GBoxPeriodo"
        Me.GBoxPeriodo.Size = New System.Drawing.Size(177, 92)
        Me.GBoxPeriodo.TabIndex = 40
        Me.GBoxPeriodo.TabStop = False
        Me.GBoxPeriodo.Text = "Periodo Inicial"
        '
        'CmbPeriodoInicial
        '
        Me.CmbPeriodoInicial.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CmbPeriodoInicial.FormattingEnabled = True
        Me.CmbPeriodoInicial.Items.AddRange(New Object() {"ENERO", "FEBRERO", "MARZO", "ABRIL", "MAYO", "JUNIO", "JULIO", "AGOSTO", "SEPTIEMBRE", "OCTUBRE", "NOVIEMBRE", "DICIEMBRE"})
        Me.CmbPeriodoInicial.Location = New System.Drawing.Point(39, 23)
        Me.CmbPeriodoInicial.Name = "CmbPeriodoInicial"
        Me.CmbPeriodoInicial.Size = New System.Drawing.Size(121, 21)
        Me.CmbPeriodoInicial.TabIndex = 9
        '
        'TxtAnyoInicial
        '
        Me.TxtAnyoInicial.Location = New System.Drawing.Point(39, 59)
        Me.TxtAnyoInicial.Maximum = New Decimal(New Integer() {2100, 0, 0, 0})
        Me.TxtAnyoInicial.Minimum = New Decimal(New Integer() {1900, 0, 0, 0})
        Me.TxtAnyoInicial.Name = "TxtAnyoInicial"
        Me.TxtAnyoInicial.Size = New System.Drawing.Size(121, 20)
        Me.TxtAnyoInicial.TabIndex = 8
        Me.TxtAnyoInicial.Value = New Decimal(New Integer() {1900, 0, 0, 0})
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(6, 61)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(29, 13)
        Me.Label2.TabIndex = 6
        Me.Label2.Text = "Año:"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(3, 26)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(30, 13)
        Me.Label1.TabIndex = 4
        Me.Label1.Text = "Mes:"
        '
        'GroupBox5
        '
        Me.GroupBox5.Controls.Add(Me.BtnExportar)
        Me.GroupBox5.Location = New System.Drawing.Point(643, 20)
        Me.GroupBox5.Name = "GroupBox5"
        Me.GroupBox5.Size = New System.Drawing.Size(163, 84)
        Me.GroupBox5.TabIndex = 39
        Me.GroupBox5.TabStop = False
        Me.GroupBox5.Text = "Esportar reporte"
        '
        'BtnExportar
        '
        Me.BtnExportar.Image = Global.FenroDex.My.Resources.Resources.iconfinder_excel_272709
        Me.BtnExportar.ImageAlign = System.Drawing.ContentAlignment.TopCenter
        Me.BtnExportar.Location = New System.Drawing.Point(17, 20)
        Me.BtnExportar.Name = "BtnExportar"
        Me.BtnExportar.Padding = New System.Windows.Forms.Padding(0, 5, 0, 0)
        Me.BtnExportar.Size = New System.Drawing.Size(130, 51)
        Me.BtnExportar.TabIndex = 30
        Me.BtnExportar.Text = "Exportar a Excel"
        Me.BtnExportar.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.BtnExportar.UseVisualStyleBackColor = True
        '
        'GboxBuscar
        '
        Me.GboxBuscar.Controls.Add(Me.BtnConsultar)
        Me.GboxBuscar.Controls.Add(Me.CheckedComboBoxEdit1)
        Me.GboxBuscar.Controls.Add(Me.Label7)
        Me.GboxBuscar.Controls.Add(Me.Label6)
        Me.GboxBuscar.Controls.Add(Me.Label5)
        Me.GboxBuscar.Controls.Add(Me.CmbCategorias)
        Me.GboxBuscar.Controls.Add(Me.CmbPerfilesUsuario)
        Me.GboxBuscar.Controls.Add(Me.BtnBuscarFacturas)
        Me.GboxBuscar.Location = New System.Drawing.Point(410, 14)
        Me.GboxBuscar.Name = "GboxBuscar"
        Me.GboxBuscar.Size = New System.Drawing.Size(227, 184)
        Me.GboxBuscar.TabIndex = 35
        Me.GboxBuscar.TabStop = False
        Me.GboxBuscar.Text = "Búsqueda"
        '
        'BtnConsultar
        '
        Me.BtnConsultar.Image = Global.FenroDex.My.Resources.Resources.iconfinder_interface_menu__13_885772
        Me.BtnConsultar.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.BtnConsultar.Location = New System.Drawing.Point(15, 116)
        Me.BtnConsultar.Name = "BtnConsultar"
        Me.BtnConsultar.Size = New System.Drawing.Size(197, 23)
        Me.BtnConsultar.TabIndex = 28
        Me.BtnConsultar.Text = "Consultar"
        Me.BtnConsultar.UseVisualStyleBackColor = True
        '
        'CheckedComboBoxEdit1
        '
        Me.CheckedComboBoxEdit1.Location = New System.Drawing.Point(77, 78)
        Me.CheckedComboBoxEdit1.Name = "CheckedComboBoxEdit1"
        Me.CheckedComboBoxEdit1.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.CheckedComboBoxEdit1.Properties.LookAndFeel.SkinName = "VS2010"
        Me.CheckedComboBoxEdit1.Properties.LookAndFeel.Style = DevExpress.LookAndFeel.LookAndFeelStyle.Flat
        Me.CheckedComboBoxEdit1.Size = New System.Drawing.Size(135, 20)
        Me.CheckedComboBoxEdit1.TabIndex = 14
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(12, 80)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(42, 13)
        Me.Label7.TabIndex = 13
        Me.Label7.Text = "PayIds:"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(12, 53)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(55, 13)
        Me.Label6.TabIndex = 12
        Me.Label6.Text = "Col. Búsq:"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(12, 26)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(33, 13)
        Me.Label5.TabIndex = 11
        Me.Label5.Text = "Perfil:"
        '
        'CmbCategorias
        '
        Me.CmbCategorias.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CmbCategorias.FormattingEnabled = True
        Me.CmbCategorias.Location = New System.Drawing.Point(77, 50)
        Me.CmbCategorias.Name = "CmbCategorias"
        Me.CmbCategorias.Size = New System.Drawing.Size(135, 21)
        Me.CmbCategorias.TabIndex = 10
        '
        'CmbPerfilesUsuario
        '
        Me.CmbPerfilesUsuario.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CmbPerfilesUsuario.FormattingEnabled = True
        Me.CmbPerfilesUsuario.Location = New System.Drawing.Point(77, 23)
        Me.CmbPerfilesUsuario.Name = "CmbPerfilesUsuario"
        Me.CmbPerfilesUsuario.Size = New System.Drawing.Size(135, 21)
        Me.CmbPerfilesUsuario.TabIndex = 9
        '
        'BtnBuscarFacturas
        '
        Me.BtnBuscarFacturas.Image = CType(resources.GetObject("BtnBuscarFacturas.Image"), System.Drawing.Image)
        Me.BtnBuscarFacturas.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.BtnBuscarFacturas.Location = New System.Drawing.Point(15, 145)
        Me.BtnBuscarFacturas.Name = "BtnBuscarFacturas"
        Me.BtnBuscarFacturas.Size = New System.Drawing.Size(197, 24)
        Me.BtnBuscarFacturas.TabIndex = 8
        Me.BtnBuscarFacturas.Text = "Búscar Facturas"
        Me.BtnBuscarFacturas.UseVisualStyleBackColor = True
        '
        'StatusStrip1
        '
        Me.StatusStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.LblStatus, Me.PbarCurrentRow})
        Me.StatusStrip1.LayoutStyle = System.Windows.Forms.ToolStripLayoutStyle.HorizontalStackWithOverflow
        Me.StatusStrip1.Location = New System.Drawing.Point(0, 577)
        Me.StatusStrip1.Name = "StatusStrip1"
        Me.StatusStrip1.Size = New System.Drawing.Size(1330, 22)
        Me.StatusStrip1.TabIndex = 28
        Me.StatusStrip1.Text = "StatusStrip1"
        '
        'LblStatus
        '
        Me.LblStatus.Name = "LblStatus"
        Me.LblStatus.Size = New System.Drawing.Size(39, 17)
        Me.LblStatus.Text = "Ready"
        '
        'PbarCurrentRow
        '
        Me.PbarCurrentRow.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.PbarCurrentRow.Name = "PbarCurrentRow"
        Me.PbarCurrentRow.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.PbarCurrentRow.Size = New System.Drawing.Size(150, 16)
        Me.PbarCurrentRow.Step = 1
        Me.PbarCurrentRow.Style = System.Windows.Forms.ProgressBarStyle.Continuous
        '
        'BusquedaFacturasTDC
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1330, 599)
        Me.Controls.Add(Me.StatusStrip1)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.LblTitulo)
        Me.Controls.Add(Me.GroupBox3)
        Me.Name = "BusquedaFacturasTDC"
        Me.Text = "Búsqueda Facturas TDC"
        Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
        Me.GroupBox3.ResumeLayout(False)
        CType(Me.gridReporteTDC, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GridView1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        CType(Me.TxtAnyoFinal, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GBoxPeriodo.ResumeLayout(False)
        Me.GBoxPeriodo.PerformLayout()
        CType(Me.TxtAnyoInicial, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox5.ResumeLayout(False)
        Me.GboxBuscar.ResumeLayout(False)
        Me.GboxBuscar.PerformLayout()
        CType(Me.CheckedComboBoxEdit1.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.StatusStrip1.ResumeLayout(False)
        Me.StatusStrip1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents LblTitulo As Label
    Friend WithEvents GroupBox3 As GroupBox
    Friend WithEvents GroupBox2 As GroupBox
    Friend WithEvents ofdCargarReporte As OpenFileDialog
    Friend WithEvents BtnConsultar As Button
    Friend WithEvents StatusStrip1 As StatusStrip
    Friend WithEvents LblStatus As ToolStripStatusLabel
    Friend WithEvents PbarCurrentRow As ToolStripProgressBar
    Friend WithEvents BtnExportar As Button
    Friend WithEvents SaveFileDialog1 As SaveFileDialog
    Friend WithEvents GboxBuscar As GroupBox
    Friend WithEvents CmbPerfilesUsuario As ComboBox
    Friend WithEvents BtnBuscarFacturas As Button
    Friend WithEvents GroupBox5 As GroupBox
    Friend WithEvents GBoxPeriodo As GroupBox
    Friend WithEvents Label2 As Label
    Friend WithEvents Label1 As Label
    Friend WithEvents Label6 As Label
    Friend WithEvents Label5 As Label
    Friend WithEvents CmbCategorias As ComboBox
    Friend WithEvents CheckedComboBoxEdit1 As DevExpress.XtraEditors.CheckedComboBoxEdit
    Friend WithEvents Label7 As Label
    Friend WithEvents TxtAnyoInicial As NumericUpDown
End Class
