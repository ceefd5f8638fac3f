Namespace eBook.EntityObjects.InternalBooks

    ''' <summary>
    ''' One signature of a document in a signature cycle, of the internal book iFirmaDelDocumento.
    ''' </summary>
    Public Class CLS_FirmaDelDocumentoInfo

        Public Property Id As Integer
        Public Property DocId As Integer
        Public Property DocumentoBookId As Integer
        Public Property Ciclo As Integer
        Public Property GrupoFirmante As Integer
        Public Property GrupoOrden As Integer
        Public Property Iniciales As String = String.Empty
        Public Property FechaFirmado As Date
        Public Property FirmaEncriptada As String = String.Empty
        Public Property Cancelada As Integer
        Public Property FechaCancelacion As Date
        Public Property Devuelto As Boolean
        Public Property FechaDevolucion As Date

    End Class

End Namespace
