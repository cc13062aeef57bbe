Public Class PERFILES_PAYIDS
    Public Property IdPayId As Integer
    Public Property CatId As Integer
    Public Property PayIdCode As String
    Public Property Recuperacion As String
    ''' <summary>
    ''' The IdDepartamento of the department in charge of the recovery.
    ''' </summary>
    Public Property Responsable As Integer
    Public Property MetodoRecuperacion As String
    ''' <summary>
    ''' "PORCENTAJE" reads the tolerances as percentages of the amount, "PESOS" as amounts.
    ''' </summary>
    Public Property TipoTolerancia As String
    Public Property ToleranciaAbajo As Decimal
    Public Property ToleranciaArriba As Decimal

    Public Overridable Property PERFILES_CATS As PERFILES_CATS
    Public Overridable Property PERFILES_DEPARTAMENTOS As PERFILES_DEPARTAMENTOS
End Class
