Namespace eBOOK.DataLayer.InternalBooks

    ''' <summary>
    ''' Columns, SQL and messages of CLS_ContactDirectoryConfigDAL.
    ''' </summary>
    Friend Module ModContactDirectoryConfig

        ''' <summary>
        ''' Column names of a directory configuration row.
        ''' </summary>
        Public Const CN_Id As String = "Id"
        Public Const CN_BookId As String = "BookId"
        Public Const CN_Code As String = "Code"
        Public Const CN_Name As String = "Name"
        Public Const CN_Description As String = "Description"
        Public Const CN_IsPublic As String = "IsPublic"

        ''' <summary>
        ''' These pieces join as SELECT_FROM, the table, SQL_WHERE, then one filter piece per
        ''' criterion. WHERE 1 = 1 lets each piece start with AND. For example, table T with Code
        ''' 'A1' and BookId 3 gives SELECT * FROM T WHERE 1 = 1 AND Code = 'A1' AND BookId = 3.
        ''' </summary>
        Public Const SELECT_FROM As String = "SELECT * FROM "
        Public Const SQL_WHERE As String = " WHERE 1 = 1"
        Public Const SQL_equalfilteredbyNumero As String = " AND {0} = {1}"
        Public Const SQL_equalfilteredbyTexto As String = " AND {0} = '{1}'"
        ''' <summary>
        ''' In each of these, {0} is the table and {1} the column. Numbers are written bare and text
        ''' goes inside single quotes.
        ''' </summary>
        Public Const SQL_SelectAllByIdFormatString As String = "SELECT * FROM {0} WHERE {1} = {2}"
        Public Const SQL_SelectBy2FormatString As String = "SELECT * FROM {0} WHERE {1} = '{2}'"
        Public Const SQL_SelectIdByFormatString As String = "SELECT Id FROM {0} WHERE {1} = '{2}'"
        ''' <summary>
        ''' The row count comes back in the same batch, giving 0 when no row matched.
        ''' </summary>
        Public Const SQL_DeleteByFormatString As String = "DELETE FROM {0} WHERE {1} = {2}; SELECT @@ROWCOUNT"
        ''' <summary>
        ''' {3} is the table, so the column list skips it. The columns are {0}, {1}, {2}, {4} and
        ''' {5}, and rows sort by {1}.
        ''' </summary>
        Public Const SQL_FormatMaestraAyudaSimple2 As String = "SELECT {0}, {1}, {2}, {4}, {5} FROM {3} ORDER BY {1}"
        ''' <summary>
        ''' {1} is appended straight after the table, so it must be empty or start with a space, as
        ''' SQL_WHERE does.
        ''' </summary>
        Public Const SQL_ContactBy As String = "SELECT * FROM {0}{1} ORDER BY {2}"
        ''' <summary>
        ''' Appends ORDER BY 1 to the query given as {0}, sorting by its first column.
        ''' </summary>
        Public Const SQL_GetContactDirectoryConfig As String = "{0} ORDER BY 1"

        ''' <summary>
        ''' ERR_WorkBussinessENTITYNotValid, ERR_UpdateMethod and ERR_InsertMethod take the detail
        ''' as {0}. The two book messages take the book name. The rest have no placeholder.
        ''' </summary>
        Public Const ERR_NullData As String = "La fila del directorio es nula."
        Public Const ERR_NullObject As String = "La configuración del directorio es nula."
        Public Const ERR_INVALID_BookId As String = "El libro del directorio no es válido."
        Public Const ERR_INVALID_Code As String = "La clave del directorio no es válida."
        Public Const ERR_INVALID_Id1 As String = "El identificador del directorio no es válido."
        Public Const ERR_INVALID_Name As String = "El nombre del directorio no es válido."
        Public Const ERR_WorkBussinessENTITYNotValid As String = "La configuración del directorio no es válida: {0}"
        Public Const ERR_UpdateMethod As String = "Error al actualizar la configuración del directorio: {0}"
        Public Const ERR_InsertMethod As String = "Error al insertar la configuración del directorio: {0}"
        Public Const ERR_RInsertDictionary As String = "Ya existe un directorio con esa clave."
        Public Const ERR_BookNotFound As String = "No se encontró la tabla del libro {0}."
        Public Const ERR_InvaliddirectoryInfo As String = "No se ha definido un criterio de búsqueda."
        Public Const ERR_headerbookConfig As String = "No se encontró la tabla del libro {0}."

    End Module

End Namespace
