' Part of a Windows form that pairs start and end period combo boxes and a year selector with a
' DevExpress grid, and holds a ReporteTDC instance plus a list of UUID strings already found. Two
' helpers translate between upper-case Spanish month names and month numbers 1 to 12, in both
' directions.
Imports System.Data.Entity
Imports DevExpress.Skins
Imports System.Data.Entity.Validation
Imports DevExpress.XtraGrid
Imports ClosedXML.Excel
Imports Ionic.Zip
Imports System.Windows.Forms.VisualStyles.VisualStyleElement
Imports Newtonsoft.Json.Linq
Imports Newtonsoft.Json
Imports MoreLinq
Partial Public Class BusquedaFacturasTDC
    Inherits System.Windows.Forms.Form

    Friend WithEvents CmbPeriodoInicial As System.Windows.Forms.ComboBox
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents CmbPeriodoFinal As System.Windows.Forms.ComboBox
    Friend WithEvents TxtAnyoFinal As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents gridReporteTDC As DevExpress.XtraGrid.GridControl
    Friend WithEvents GridView1 As DevExpress.XtraGrid.Views.Grid.GridView

    Dim rpd As ReporteTDC
    ''' <summary>
    ''' Starts empty; membership checks on a List of strings compare the exact text, case included.
    ''' </summary>
    Dim UUIDSEncontrados As List(Of String)  'Variable global para ver si ya tiene un uuid el arhivo pedido

    ''' <summary>
    ''' Both fields are created here after InitializeComponent, so they are non-null for any member
    ''' that runs once the form is constructed.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        rpd = New ReporteTDC
        UUIDSEncontrados = New List(Of String)
    End Sub

    ''' <summary>
    ''' Matching is exact and case-sensitive, and only unaccented upper-case names match. For
    ''' example "Marzo" or "MARZO " returns 0, which lies outside 1 to 12 and so marks an
    ''' unrecognized name.
    ''' </summary>
    Private Function ObtenerNumeroMes(ByVal NombreMes As String) As Integer
        Select Case NombreMes
            Case "ENERO"
                Return 1
            Case "FEBRERO"
                Return 2
            Case "MARZO"
                Return 3
            Case "ABRIL"
                Return 4
            Case "MAYO"
                Return 5
            Case "JUNIO"
                Return 6
            Case "JULIO"
                Return 7
            Case "AGOSTO"
                Return 8
            Case "SEPTIEMBRE"
                Return 9
            Case "OCTUBRE"
                Return 10
            Case "NOVIEMBRE"
                Return 11
            Case "DICIEMBRE"
                Return 12
            Case Else
                Return 0
        End Select
    End Function

    ''' <summary>
    ''' Inverse of ObtenerNumeroMes for 1 to 12: 3 gives "MARZO", and ObtenerNumeroMes("MARZO")
    ''' returns 3 again. Any other number, such as 0 or 13, yields an empty string.
    ''' </summary>
    Private Function ObtenerNombreMes(ByVal NumeroMes As Integer) As String
        Select Case NumeroMes
            Case 1
                Return "ENERO"
            Case 2
                Return "FEBRERO"
            Case 3
                Return "MARZO"
            Case 4
                Return "ABRIL"
            Case 5
                Return "MAYO"
            Case 6
                Return "JUNIO"
            Case 7
                Return "JULIO"
            Case 8
                Return "AGOSTO"
            Case 9
                Return "SEPTIEMBRE"
            Case 10
                Return "OCTUBRE"
            Case 11
                Return "NOVIEMBRE"
            Case 12
                Return "DICIEMBRE"
            Case Else
                Return String.Empty
        End Select
    End Function


End Class
