Partial Class TransferenciaPagosForm
    Inherits System.Windows.Forms.Form

    'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip()
        Me.OpcionesToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuOptionEstablecerTolerancias = New System.Windows.Forms.ToolStripMenuItem()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.LabelControl1 = New DevExpress.XtraEditors.LabelControl()
        Me.date1 = New DevExpress.XtraEditors.DateEdit()
        Me.LabelControl2 = New DevExpress.XtraEditors.LabelControl()
        Me.date2 = New DevExpress.XtraEditors.DateEdit()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.CheckedComboBoxEdit1 = New DevExpress.XtraEditors.CheckedComboBoxEdit()
        Me.BtnConsultar = New DevExpress.XtraEditors.SimpleButton()
        Me.Button2 = New System.Windows.Forms.Button()
        Me.btnProcesarCorpo = New System.Windows.Forms.Button()
        Me.BtnExportarAExcel = New DevExpress.XtraEditors.SimpleButton()
        Me.ProgressBar1 = New System.Windows.Forms.ProgressBar()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.DataGridView1 = New DevExpress.XtraGrid.GridControl()
        Me.GridView1 = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.CtxRowMenu = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.TsmCancelaciones = New System.Windows.Forms.ToolStripMenuItem()
        Me.TsmFacturasDeReposicion = New System.Windows.Forms.ToolStripMenuItem()
        Me.TsmFacturasRelacionadas = New System.Windows.Forms.ToolStripMenuItem()
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog()
        Me.SaveFileDialog1 = New System.Windows.Forms.SaveFileDialog()
        Me.MenuStrip1.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        CType(Me.CheckedComboBoxEdit1.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DataGridView1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GridView1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.CtxRowMenu.SuspendLayout()
        Me.SuspendLayout()
        '
        'MenuStrip1
        '
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.OpcionesToolStripMenuItem})
        Me.MenuStrip1.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip1.Name = "MenuStrip1"
        Me.MenuStrip1.Size = New System.Drawing.Size(1330, 24)
        Me.MenuStrip1.TabIndex = 0
        Me.MenuStrip1.Text = "MenuStrip1"
        '
        'OpcionesToolStripMenuItem
        '
        Me.OpcionesToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.MenuOptionEstablecerTolerancias})
        Me.OpcionesToolStripMenuItem.Name = "OpcionesToolStripMenuItem"
        Me.OpcionesToolStripMenuItem.Size = New System.Drawing.Size(69, 20)
        Me.OpcionesToolStripMenuItem.Text = "Opciones"
        '
        'MenuOptionEstablecerTolerancias
        '
        Me.MenuOptionEstablecerTolerancias.Name = "MenuOptionEstablecerTolerancias"
        Me.MenuOptionEstablecerTolerancias.Size = New System.Drawing.Size(200, 22)
        Me.MenuOptionEstablecerTolerancias.Text = "Establecer tolerancias"
        '
        'GroupBox1
        '
        Me.GroupBox1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox1.Controls.Add(Me.LabelControl1)
        Me.GroupBox1.Controls.Add(Me.date1)
        Me.GroupBox1.Controls.Add(Me.LabelControl2)
        Me.GroupBox1.Controls.Add(Me.date2)
        Me.GroupBox1.Controls.Add(Me.Label1)
        Me.GroupBox1.Controls.Add(Me.CheckedComboBoxEdit1)
        Me.GroupBox1.Controls.Add(Me.BtnConsultar)
        Me.GroupBox1.Controls.Add(Me.Button2)
        Me.GroupBox1.Controls.Add(Me.btnProcesarCorpo)
        Me.GroupBox1.Controls.Add(Me.BtnExportarAExcel)
        Me.GroupBox1.Controls.Add(Me.ProgressBar1)
        Me.GroupBox1.Controls.Add(Me.Label12)
        Me.GroupBox1.Location = New System.Drawing.Point(12, 30)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(1306, 90)
        Me.GroupBox1.TabIndex = 1
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Transferencia de pagos"
        '
        'LabelControl1
        '
        Me.LabelControl1.Location = New System.Drawing.Point(12, 25)
        Me.LabelControl1.Name = "LabelControl1"
        Me.LabelControl1.Size = New System.Drawing.Size(70, 13)
        Me.LabelControl1.TabIndex = 0
        Me.LabelControl1.Text = "Fecha inicial:"
        '
        'date1
        '
        Me.date1.Location = New System.Drawing.Point(90, 22)
        Me.date1.Name = "date1"
        Me.date1.Size = New System.Drawing.Size(120, 20)
        Me.date1.TabIndex = 1
        '
        'LabelControl2
        '
        Me.LabelControl2.Location = New System.Drawing.Point(12, 55)
        Me.LabelControl2.Name = "LabelControl2"
        Me.LabelControl2.Size = New System.Drawing.Size(70, 13)
        Me.LabelControl2.TabIndex = 2
        Me.LabelControl2.Text = "Fecha final:"
        '
        'date2
        '
        Me.date2.Location = New System.Drawing.Point(90, 52)
        Me.date2.Name = "date2"
        Me.date2.Size = New System.Drawing.Size(120, 20)
        Me.date2.TabIndex = 3
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(230, 25)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(42, 13)
        Me.Label1.TabIndex = 4
        Me.Label1.Text = "PayIds:"
        '
        'CheckedComboBoxEdit1
        '
        Me.CheckedComboBoxEdit1.Location = New System.Drawing.Point(280, 22)
        Me.CheckedComboBoxEdit1.Name = "CheckedComboBoxEdit1"
        Me.CheckedComboBoxEdit1.Size = New System.Drawing.Size(160, 20)
        Me.CheckedComboBoxEdit1.TabIndex = 5
        '
        'BtnConsultar
        '
        Me.BtnConsultar.Location = New System.Drawing.Point(280, 50)
        Me.BtnConsultar.Name = "BtnConsultar"
        Me.BtnConsultar.Size = New System.Drawing.Size(160, 23)
        Me.BtnConsultar.TabIndex = 6
        Me.BtnConsultar.Text = "Consultar"
        '
        'Button2
        '
        Me.Button2.Location = New System.Drawing.Point(460, 20)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(160, 23)
        Me.Button2.TabIndex = 7
        Me.Button2.Text = "Cargar archivo de pagos"
        Me.Button2.UseVisualStyleBackColor = True
        '
        'btnProcesarCorpo
        '
        Me.btnProcesarCorpo.Location = New System.Drawing.Point(460, 50)
        Me.btnProcesarCorpo.Name = "btnProcesarCorpo"
        Me.btnProcesarCorpo.Size = New System.Drawing.Size(160, 23)
        Me.btnProcesarCorpo.TabIndex = 8
        Me.btnProcesarCorpo.Text = "Procesar"
        Me.btnProcesarCorpo.UseVisualStyleBackColor = True
        '
        'BtnExportarAExcel
        '
        Me.BtnExportarAExcel.Location = New System.Drawing.Point(640, 20)
        Me.BtnExportarAExcel.Name = "BtnExportarAExcel"
        Me.BtnExportarAExcel.Size = New System.Drawing.Size(160, 23)
        Me.BtnExportarAExcel.TabIndex = 9
        Me.BtnExportarAExcel.Text = "Exportar a Excel"
        '
        'ProgressBar1
        '
        Me.ProgressBar1.Location = New System.Drawing.Point(640, 50)
        Me.ProgressBar1.Name = "ProgressBar1"
        Me.ProgressBar1.Size = New System.Drawing.Size(260, 23)
        Me.ProgressBar1.Step = 1
        Me.ProgressBar1.TabIndex = 10
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.Location = New System.Drawing.Point(910, 55)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(0, 13)
        Me.Label12.TabIndex = 11
        '
        'DataGridView1
        '
        Me.DataGridView1.ContextMenuStrip = Me.CtxRowMenu
        Me.DataGridView1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.DataGridView1.Location = New System.Drawing.Point(12, 126)
        Me.DataGridView1.MainView = Me.GridView1
        Me.DataGridView1.Name = "DataGridView1"
        Me.DataGridView1.Size = New System.Drawing.Size(1306, 461)
        Me.DataGridView1.TabIndex = 2
        Me.DataGridView1.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.GridView1})
        '
        'GridView1
        '
        Me.GridView1.GridControl = Me.DataGridView1
        Me.GridView1.Name = "GridView1"
        '
        'CtxRowMenu
        '
        Me.CtxRowMenu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.TsmCancelaciones, Me.TsmFacturasDeReposicion, Me.TsmFacturasRelacionadas})
        Me.CtxRowMenu.Name = "CtxRowMenu"
        Me.CtxRowMenu.Size = New System.Drawing.Size(220, 70)
        '
        'TsmCancelaciones
        '
        Me.TsmCancelaciones.Name = "TsmCancelaciones"
        Me.TsmCancelaciones.Size = New System.Drawing.Size(219, 22)
        Me.TsmCancelaciones.Text = "Registrar cancelación"
        '
        'TsmFacturasDeReposicion
        '
        Me.TsmFacturasDeReposicion.Name = "TsmFacturasDeReposicion"
        Me.TsmFacturasDeReposicion.Size = New System.Drawing.Size(219, 22)
        Me.TsmFacturasDeReposicion.Text = "Facturas de reposición"
        '
        'TsmFacturasRelacionadas
        '
        Me.TsmFacturasRelacionadas.Name = "TsmFacturasRelacionadas"
        Me.TsmFacturasRelacionadas.Size = New System.Drawing.Size(219, 22)
        Me.TsmFacturasRelacionadas.Text = "Facturas relacionadas"
        '
        'SaveFileDialog1
        '
        Me.SaveFileDialog1.DefaultExt = "xlsx"
        Me.SaveFileDialog1.Filter = "Archivo Excel 2007 (.xlsx)|*.xlsx"
        '
        'TransferenciaPagosForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1330, 599)
        Me.Controls.Add(Me.DataGridView1)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.MenuStrip1)
        Me.MainMenuStrip = Me.MenuStrip1
        Me.Name = "TransferenciaPagosForm"
        Me.Text = "Transferencia de pagos"
        Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
        Me.MenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        CType(Me.CheckedComboBoxEdit1.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DataGridView1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GridView1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.CtxRowMenu.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Private components As System.ComponentModel.IContainer
    Friend WithEvents GroupBox1 As GroupBox
    Friend WithEvents Label1 As Label
    Friend WithEvents Button2 As Button
    Friend WithEvents btnProcesarCorpo As Button
End Class
