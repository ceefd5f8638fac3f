Namespace eBOOK.DataLayer.InternalBooks

    ''' <summary>
    ''' The book and column names of CLS_AlertasConfigDAL.
    ''' </summary>
    Public NotInheritable Class AlertasConfig
        ''' <summary>
        ''' Tied to CLS_AlertasConfigDAL.BookName at compile time, so both classes always name the
        ''' same book.
        ''' </summary>
        Public Const BookName As String = CLS_AlertasConfigDAL.BookName
        Public Const pId As String = "Id"
        Public Const pActivo As String = "Activo"
        Public Const pIdProceso As String = "IdProceso"
        Public Const pInstrucciones As String = "Instrucciones"
        ''' <summary>
        ''' The member is spelled in lower case, but its value is the column name Titulo.
        ''' </summary>
        Public Const ptitulo As String = "Titulo"
        Public Const pValor As String = "Valor"
    End Class

End Namespace
