Namespace eBook.EntityObjects.InternalBooks

    ''' <summary>
    ''' A configurable catalog of the internal book iCatalogoConfig: a catalog book and its tree configuration.
    ''' </summary>
    Public Class CLS_CatalogoConfigInfo

        Public Property Id As Integer
        Public Property Code As String = String.Empty
        Public Property Name As String = String.Empty
        Public Property Description As String = String.Empty
        Public Property IdCatalog As Integer
        Public Property IdTreeConfig As Integer

    End Class

End Namespace
