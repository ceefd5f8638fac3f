Namespace eBook.EntityObjects.Facturak

    ''' <summary>
    ''' A payment-reception account of the book RecepcionPagosCuenta; Id is its CONSECUTIVO.
    ''' </summary>
    Public Class CLS_CuentaPagoInfo
        Public Property Id As Integer
        Public Property Clave As String = String.Empty
        Public Property Descripcion As String = String.Empty
        Public Property CuentaContable As String = String.Empty
    End Class

End Namespace
