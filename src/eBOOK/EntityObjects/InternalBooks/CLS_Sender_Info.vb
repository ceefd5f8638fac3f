Namespace eBook.EntityObjects.InternalBooks

    ''' <summary>
    ''' A batch sender (book Sender, table Remitentes_Lote of the Minetra database).
    ''' </summary>
    Public Class CLS_Sender_Info

        Public Property Id As Integer
        Public Property Code As String = String.Empty
        Public Property Email As String = String.Empty
        Public Property Description As String = String.Empty

    End Class

End Namespace
