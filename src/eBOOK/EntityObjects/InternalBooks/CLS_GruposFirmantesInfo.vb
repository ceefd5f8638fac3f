Namespace eBook.EntityObjects.InternalBooks

    ''' <summary>
    ''' A signer group of a cycle (internal book iGruposxDocumentar): the workflow step it signs.
    ''' </summary>
    Public Class CLS_GruposFirmantesInfo

        Public Const PasoFlujoTrabajoFieldName As String = "PasoFlujoTrabajo"

        Public Property CicloId As Integer
        Public Property PasoFlujoTrabajo As Integer

    End Class

End Namespace
