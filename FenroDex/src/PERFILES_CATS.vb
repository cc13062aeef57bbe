Public Class PERFILES_CATS
    Public Sub New()
        ' Starts empty, not Nothing, so related PAYIDS can be added before the category is saved.
        Me.PERFILES_PAYIDS = New HashSet(Of PERFILES_PAYIDS)
    End Sub

    Public Property CatId As Integer
    Public Property IdPerfil As Integer
    Public Property Codigo As String
    Public Property Descripcion As String
    ''' <summary>
    ''' Name of the report column that holds this category's value.
    ''' </summary>
    Public Property Column As String

    Public Overridable Property PERFILES_PAYIDS As ICollection(Of PERFILES_PAYIDS)
    Public Overridable Property PERFILES_MIS_PERFILES As PERFILES_MIS_PERFILES
End Class
