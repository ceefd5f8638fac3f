Namespace eBook.EntityObjects.DefaultBooks

    ''' <summary>
    ''' An account of the chart of accounts, book eCuentaContable (CLS_CuentaContableDAL); IdCuentaPadre is its parent's Id.
    ''' </summary>
    Public Class CLS_CuentaContableInfo
        ''' <summary>
        ''' Id starts at 0; every String property starts as String.Empty.
        ''' </summary>
        Public Property Id As Integer
        Public Property CveCtaContable As String = String.Empty
        Public Property Descripcion As String = String.Empty
        ''' <summary>
        ''' TipoCuenta and NivelSum start at 0 until assigned.
        ''' </summary>
        Public Property TipoCuenta As Integer
        Public Property NivelSum As Integer
        Public Property CategoriaCuenta As String = String.Empty
        Public Property CveCtaEquivalencia As String = String.Empty
        Public Property CodAgrupacionSAT As String = String.Empty
        Public Property CodigoBancoSAT As String = String.Empty
        Public Property CtaBeneficiario As String = String.Empty
        ''' <summary>
        ''' A String while Id is an Integer, so matching a parent takes a conversion: an account
        ''' with Id 15 matches an IdCuentaPadre of "15" only after CStr(15) or parsing the text.
        ''' </summary>
        Public Property IdCuentaPadre As String = String.Empty
        ''' <summary>
        ''' Nivel1 to Nivel8 and TextoNivel1 to TextoNivel8 give eight slots each; an unused slot
        ''' stays String.Empty.
        ''' </summary>
        Public Property Nivel1 As String = String.Empty
        Public Property Nivel2 As String = String.Empty
        Public Property Nivel3 As String = String.Empty
        Public Property Nivel4 As String = String.Empty
        Public Property Nivel5 As String = String.Empty
        Public Property Nivel6 As String = String.Empty
        Public Property Nivel7 As String = String.Empty
        Public Property Nivel8 As String = String.Empty
        Public Property TextoNivel1 As String = String.Empty
        Public Property TextoNivel2 As String = String.Empty
        Public Property TextoNivel3 As String = String.Empty
        Public Property TextoNivel4 As String = String.Empty
        Public Property TextoNivel5 As String = String.Empty
        Public Property TextoNivel6 As String = String.Empty
        Public Property TextoNivel7 As String = String.Empty
        Public Property TextoNivel8 As String = String.Empty
        ''' <summary>
        ''' A String rather than a Boolean, so callers compare its text; an unset value is
        ''' String.Empty.
        ''' </summary>
        Public Property EsDolares As String = String.Empty
        Public Property CveCtaComplementaria As String = String.Empty
    End Class

End Namespace
