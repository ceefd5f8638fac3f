Namespace eBook.EntityObjects.InternalBooks

    ''' <summary>
    ''' An alert definition of the internal book eAviso.
    ''' </summary>
    Public Class CLS_AlertasConfigInfo

        Public Property Id As Integer
        Public Property Activo As Boolean
        Public Property IdProceso As Integer
        Public Property Instrucciones As String = String.Empty
        Public Property Titulo As String = String.Empty
        Public Property Valor As String = String.Empty

    End Class

End Namespace
