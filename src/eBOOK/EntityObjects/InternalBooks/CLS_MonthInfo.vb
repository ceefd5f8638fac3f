Namespace eBook.EntityObjects.InternalBooks

    ''' <summary>
    ''' A month of the months book; the book's columns are named like these properties.
    ''' </summary>
    Public Class CLS_MonthInfo

        Public Property Id As Integer
        Public Property Name As String = String.Empty

    End Class

End Namespace
