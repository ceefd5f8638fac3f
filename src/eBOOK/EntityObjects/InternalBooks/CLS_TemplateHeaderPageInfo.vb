Namespace eBook.EntityObjects.InternalBooks

    ''' <summary>
    ''' A page of a print-template header (book TemplatePages_Sist).
    ''' </summary>
    Public Class CLS_TemplateHeaderPageInfo

        Public Property Id As Integer
        Public Property TemplateId As Integer
        Public Property Name As String = String.Empty
        Public Property Description As String = String.Empty
        Public Property Order As Integer

    End Class

End Namespace
