''' <summary>
''' Column header cell with a check box: clicking it checks or clears the check box of every row in
''' its column.
''' </summary>
Public Class DGVColumnHeader
    Inherits DataGridViewColumnHeaderCell

    Private _checkBoxLocation As Point
    Private _checkBoxSize As Size
    Private _checked As Boolean
    Private WithEvents _grid As DataGridView

    Protected Overrides Sub Paint(graphics As Graphics, clipBounds As Rectangle, cellBounds As Rectangle, rowIndex As Integer, dataGridViewElementState As DataGridViewElementStates, value As Object, formattedValue As Object, errorText As String, cellStyle As DataGridViewCellStyle, advancedBorderStyle As DataGridViewAdvancedBorderStyle, paintParts As DataGridViewPaintParts)
        MyBase.Paint(graphics, clipBounds, cellBounds, rowIndex, dataGridViewElementState, value, formattedValue, errorText, cellStyle, advancedBorderStyle, paintParts)
        _checkBoxSize = New Size(13, 13)
        _checkBoxLocation = New Point(cellBounds.X + (cellBounds.Width - _checkBoxSize.Width) \ 2, cellBounds.Y + (cellBounds.Height - _checkBoxSize.Height) \ 2)
        ControlPaint.DrawCheckBox(graphics, New Rectangle(_checkBoxLocation, _checkBoxSize), If(_checked, ButtonState.Checked, ButtonState.Normal))
    End Sub

    Protected Overrides Sub OnDataGridViewChanged()
        MyBase.OnDataGridViewChanged()
        _grid = Me.DataGridView
    End Sub

    ' The grid raises ColumnHeaderMouseClick for every header click; Mono never calls a header cell's
    ' own OnMouseClick.
    Private Sub Grid_ColumnHeaderMouseClick(sender As Object, e As DataGridViewCellMouseEventArgs) Handles _grid.ColumnHeaderMouseClick
        If e.ColumnIndex <> Me.ColumnIndex Then Return
        ' e.Location is relative to the cell, so the box is compared with the cell's origin.
        Dim celda As Rectangle = Me.DataGridView.GetCellDisplayRectangle(e.ColumnIndex, -1, False)
        Dim caja As New Rectangle(_checkBoxLocation.X - celda.X, _checkBoxLocation.Y - celda.Y, _checkBoxSize.Width, _checkBoxSize.Height)
        If caja.Contains(e.Location) Then
            _checked = Not _checked
            Me.DataGridView.EndEdit()
            For Each fila As DataGridViewRow In Me.DataGridView.Rows
                If Not fila.IsNewRow Then fila.Cells(e.ColumnIndex).Value = _checked
            Next
            Me.DataGridView.InvalidateCell(Me)
        End If
    End Sub

End Class
