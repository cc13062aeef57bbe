' Clicking btnProcesarCorpo runs ProcesarAsientosContablesCorpo on a background task and awaits
' it.
Imports Excel = ClosedXML.Excel
Imports FileHelpers
Imports System.Data.Entity
Imports DgvFilterPopup
Imports Ionic.Zip

Partial Public Class TransferenciaPagosForm
    Inherits Form

    ''' <summary>
    ''' Any exception from the task is rethrown here after the await.
    ''' </summary>
    Private Async Sub btnProcesarCorpo_Click(sender As Object, e As EventArgs) Handles btnProcesarCorpo.Click
        'Creamos la tarea
        Await Task.Factory.StartNew(Sub() Me.ProcesarAsientosContablesCorpo())
    End Sub

End Class
