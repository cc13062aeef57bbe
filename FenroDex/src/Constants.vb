Module Constants

    ''' <summary>
    ''' SAT catalog c_FormaPago: the payment form's description by its number, the key being the
    ''' code without leading zeros ("03" is 3), e.g. 1 "Efectivo", 3 "Transferencia electrónica de
    ''' fondos", 99 "Por definir".
    ''' </summary>
    Public ReadOnly FormasDePago As Dictionary(Of Integer, String) =
        [Enum].GetValues(GetType(Mictlanix.CFDv33.c_FormaPago)).Cast(Of Mictlanix.CFDv33.c_FormaPago)().
            ToDictionary(Function(f) Integer.Parse(f.ToString().TrimStart("_"c)), Function(f) TranslateCFDICatalogsToLegible.TranslateFormaPagoToLegible(f))

End Module
