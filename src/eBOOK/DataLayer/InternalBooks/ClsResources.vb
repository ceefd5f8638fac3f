Namespace eBOOK.DataLayer.InternalBooks

    ''' <summary>
    ''' Message texts of the internal books.
    ''' </summary>
    Public Module ClsResources
        ''' <summary>
        ''' The first two messages take the book name as {0}. FMT_EXCEPTION wraps an error's text,
        ''' and MSGBOX_INFO_TITLE is a plain title.
        ''' </summary>
        Public Const ERR_COULD_NOT_FIND_BOOKNAME As String = "No se encontró la tabla del libro {0}"
        Public Const MSG_TABLA_NO_EXISTE As String = "No existe la tabla del libro {0}"
        Public Const MSGBOX_INFO_TITLE As String = "Información"
        Public Const FMT_EXCEPTION As String = "Error: {0}"
    End Module

End Namespace
