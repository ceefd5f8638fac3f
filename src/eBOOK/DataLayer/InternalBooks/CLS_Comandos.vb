Namespace eBOOK.DataLayer.InternalBooks

    ''' <summary>
    ''' SQL of CLS_AccountingSystemDAL: {0} is the book's table, {1} the id or the escaped code.
    ''' </summary>
    Public NotInheritable Class CLS_Comandos
        ''' <summary>
        ''' Ids are written unquoted and Clave values go inside single quotes.
        ''' </summary>
        Public Const CLS_AccountingSystem_getEntityObject_byID As String = "SELECT * FROM {0} WHERE id = {1}"
        Public Const CLS_AccountingSystem_getEntityObject_byClave As String = "SELECT * FROM {0} WHERE Clave = '{1}'"
        Public Const CLS_AccountingSystem_getEntityObjects As String = "SELECT * FROM {0} ORDER BY Clave"
        ''' <summary>
        ''' The row count comes back in the same batch, so ExecuteScalar-style reading gets 1 when
        ''' the row existed and 0 when it did not.
        ''' </summary>
        Public Const CLS_AccountingSystem_DeleteEntityObject As String = "DELETE FROM {0} WHERE id = {1}; SELECT @@ROWCOUNT"
        ''' <summary>
        ''' Selects only the four columns of a help list, sorted by Clave like the full list.
        ''' </summary>
        Public Const CLS_AccountingSystem_GetSimpleHelpTable As String = "SELECT id, Clave, Nombre, Descripcion FROM {0} ORDER BY Clave"
        Public Const CLS_AccountingSystem_verifiCode As String = "SELECT Clave FROM {0} WHERE Clave = '{1}'"
    End Class

End Namespace
