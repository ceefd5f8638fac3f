Namespace eBook.EntityObjects.InternalBooks

    ''' <summary>
    ''' A contact-directory configuration of the internal book iDirectoryConfig: the book that holds a directory.
    ''' </summary>
    Public Class CLS_ContactDirectoryConfigInfo

        Public Property Id As Integer
        Public Property BookId As Integer
        Public Property Code As String = String.Empty
        Public Property Name As String = String.Empty
        Public Property Description As String = String.Empty
        Public Property IsPublic As Boolean

    End Class

End Namespace
