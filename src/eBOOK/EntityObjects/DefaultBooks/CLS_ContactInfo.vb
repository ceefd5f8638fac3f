Namespace eBook.EntityObjects.DefaultBooks

    ''' <summary>
    ''' A worker's contact (book eTrabajadorDetalle): the columns the worker searches read.
    ''' </summary>
    Public Class CLS_ContactInfo

        Public NotInheritable Class ColumnNames
            Public Const ClientId As String = CLS_ClientInfo.ColumnNames.ClientId
            Public Const Nombre As String = "Nombre"
        End Class

    End Class

End Namespace
