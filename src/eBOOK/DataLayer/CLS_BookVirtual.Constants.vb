Namespace eBOOK.DataLayer

    ''' <summary>
    ''' The access rows that CreateVirtualBook writes for a new virtual book; the caller puts the book, the template
    ''' and the group in place of @Cve_Bloq, @Cve_Doc and @Cve_Gru.
    ''' </summary>
    Partial Public Class CLS_BookVirtual

        Private Shared Function GET_SPECIFICATION_TEMPLATE_ACCESS_TABLE_INSERTION() As String
            Return "INSERT INTO TEMPLATE_ACCESS (Cve_Doc, Cve_Bloq, Cve_Gru) VALUES (@Cve_Doc, @Cve_Bloq, '@Cve_Gru')"
        End Function

        Private Shared Function GET_SPECIFICATION_BOOK_ACCESS_TABLE_INSERTION() As String
            Return "INSERT INTO BOOK_ACCESS (Cve_Bloq, Cve_Doc, Cve_Gru) VALUES (@Cve_Bloq, @Cve_Doc, '@Cve_Gru')"
        End Function

    End Class

End Namespace
