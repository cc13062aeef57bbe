' Partial form class for payment transfers that holds the form's controls, shared query state and
' search tolerances, and declares three row events. The constructor creates an empty pay-id list
' and sets default tolerances. The Button2 handler lets the user pick one Excel workbook, storing
' its path in sArchivos and setting caso to 1.
Imports System.Data.OleDb
Imports ADODB
Imports ClosedXML.Excel
Imports System.Data.SqlClient
Imports FileHelpers
Imports System.Data.Entity
Imports System.Data.Entity.Infrastructure
Imports System.Data.Entity.Validation
Imports DevExpress.XtraEditors
Imports ICSharpCode.SharpZipLib.Zip
Imports System.Deployment.Application

Partial Public Class TransferenciaPagosForm
    Inherits System.Windows.Forms.Form

    Friend WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog
    Friend WithEvents ProgressBar1 As System.Windows.Forms.ProgressBar
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents SaveFileDialog1 As System.Windows.Forms.SaveFileDialog
    Friend WithEvents MenuStrip1 As System.Windows.Forms.MenuStrip
    Friend WithEvents OpcionesToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuOptionEstablecerTolerancias As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CtxRowMenu As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents TsmFacturasDeReposicion As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CheckedComboBoxEdit1 As DevExpress.XtraEditors.CheckedComboBoxEdit
    Friend WithEvents DataGridView1 As DevExpress.XtraGrid.GridControl
    Friend WithEvents GridView1 As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents date1 As DevExpress.XtraEditors.DateEdit
    Friend WithEvents date2 As DevExpress.XtraEditors.DateEdit
    Friend WithEvents BtnConsultar As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnExportarAExcel As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents LabelControl1 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LabelControl2 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents TsmCancelaciones As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TsmFacturasRelacionadas As System.Windows.Forms.ToolStripMenuItem

    Dim MiDataset As New DataSet
    Dim sArchivos As String
    ''' <summary>
    ''' Starts at 0 and becomes 1 only when a file is chosen in the Button2 handler; cancelling the
    ''' dialog leaves it unchanged.
    ''' </summary>
    Dim caso As Integer = 0
    Public Event OnRowAdded As EventHandler(Of RowInsertadaEventArgs)
    Public Event OnRowProcesada As EventHandler(Of RowProcesadaEventArgs)
    Public Event OnRowNoProcesada As EventHandler(Of RowNoInsertadaEventArgs)
    Dim ListaPayIds As List(Of PayIdEntry)
    Dim consulta As String = ""
    Dim DV As New DataView
    Dim DV1 As New DataView
    ''' <summary>
    ''' The constructor sets these to 15 days, 15 days and 10 for the amount percentage.
    ''' </summary>
    Dim ToleranciaGEDiasBusqueda As Integer
    Dim ToleranciaOCDiasBusqueda As Integer
    Dim ToleranciaOCPorcentajeImporteBusqueda As Decimal

    ''' <summary>
    ''' Both dates start at DateTime.MinValue from the constructor.
    ''' </summary>
    Private DTFechaInicial As DateTime
    Private DTFechaFinal As DateTime

    Public Sub New()
        InitializeComponent()
        ' Created here so the list is never Nothing once the form is built.
        ListaPayIds = New List(Of PayIdEntry)
        ToleranciaGEDiasBusqueda = 15
        ToleranciaOCDiasBusqueda = 15
        ToleranciaOCPorcentajeImporteBusqueda = 10
        DTFechaInicial = DateTime.MinValue
        DTFechaFinal = DateTime.MinValue
    End Sub

    Private Sub Button2_Click(sender As System.Object, e As System.EventArgs) Handles Button2.Click
        Try
            OpenFileDialog1.InitialDirectory = "C:\PROYECTOREPORTESBCD"
            OpenFileDialog1.Filter = "Archivo Excel 2007 (.xlsx)|*.xlsx|Archivo Excel 2003(.xls) |*.xls|Archivos de Microsoft Excel|*.xlsx;*.xls"
            ' FilterIndex is 1-based, so 3 selects the combined .xlsx;.xls filter and both formats
            ' show by default.
            OpenFileDialog1.FilterIndex = 3
            OpenFileDialog1.FileName = ""
            OpenFileDialog1.Multiselect = False
            ' Restores the process's current directory after the dialog closes, so later relative
            ' paths are not affected by the folder browsed to.
            OpenFileDialog1.RestoreDirectory = True
            If OpenFileDialog1.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
                ' With Multiselect off, FileName holds exactly one full path.
                sArchivos = OpenFileDialog1.FileName
                caso = 1
            Else
                ' Cancel keeps the previous sArchivos and caso values.
                Exit Sub
            End If
        Catch ex As Exception
            ' Dialog errors are only shown to the user and not rethrown.
            MsgBox(ex.Message)
        End Try
    End Sub

End Class
