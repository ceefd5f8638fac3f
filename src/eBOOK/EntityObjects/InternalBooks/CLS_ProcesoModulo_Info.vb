Namespace eBook.EntityObjects.InternalBooks

    ''' <summary>
    ''' A process of a module (internal book ProcesosModulos; TAE_PROMODU in the Minetra database).
    ''' </summary>
    Public Class CLS_ProcesoModulo_Info

        Public Property Id As Integer
        Public Property Code As String = String.Empty
        Public Property Name As String = String.Empty
        Public Property Description As String = String.Empty
        Public Property ModuleName As String = String.Empty

    End Class

End Namespace
