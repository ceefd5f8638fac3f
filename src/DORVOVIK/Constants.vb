Namespace DORVOVIK

    ''' <summary>SQL texts of the Pass database's permissions (PERMISOS, PERMISOS_USUARIO, PERMISOS_PROYECTO) and of the Minetra database's group permissions.</summary>
    Public NotInheritable Class SQL
        ''' <summary>
        ''' {0} is a column and {1} is a value written without quotes, which suits numeric columns,
        ''' as in "SELECT * FROM PERMISOS WHERE INDICE = 5".
        ''' </summary>
        Public Const SELECT_PERMISSION_BY_FIELD As String = "SELECT * FROM PERMISOS WHERE {0} = {1}"
        Public Const SELECT_PERMISSION_BY_FIELD_SYSTEM As String = "SELECT * FROM PERMISOS WHERE {0} = {1} AND {2} = {3}"
        ''' <summary>
        ''' An IF NOT EXISTS line guards only the single statement that follows it.
        ''' </summary>
        Public Const VERIFY_PERMISSION_BY_INDEX_SYSTEM As String = "IF NOT EXISTS (SELECT 1 FROM PERMISOS WHERE {0} = {1} AND {2} = {3})"
        ''' <summary>
        ''' This is joined with VALUES.FORMAT_INSERT_PERMISSION. With INDICE, DESCRIPCION,
        ''' ID_SISTEMA and 5, 'Read', 2 it reads "INSERT INTO PERMISOS (INDICE, DESCRIPCION,
        ''' ID_SISTEMA) VALUES (5, 'Read', 2)".
        ''' </summary>
        Public Const FORMAT_INSERT_PERMISSION As String = "INSERT INTO PERMISOS ({0}, {1}, {2})"
        Public Const FORMAT_INSERT_ID As String = "{0} SELECT ISNULL(SCOPE_IDENTITY(), @@ROWCOUNT) AS {1}"
        ''' <summary>
        ''' The update is built as X, then one Y for each further column, then Z. This gives "UPDATE
        ''' PERMISOS SET INDICE = 5, DESCRIPCION = 'Read' WHERE ID = 12", where only Y quotes its
        ''' value.
        ''' </summary>
        Public Const X_SENTENCE_FOR_UPDATE As String = "UPDATE PERMISOS SET {0} = {1}"
        Public Const Y_SENTENCE_FOR_UPDATE As String = ", {0} = '{1}'"
        Public Const Z_SENTENCE_FOR_UPDATE As String = " WHERE {0} = {1}"
        Public Const CREATE_PERMISSION_INI As String = "BEGIN TRAN"
        Public Const VERIFY_PERMISSION_NOT_LIST As String = "IF NOT EXISTS (SELECT {0} FROM PERMISOS WHERE {1} = {2} AND {3} = {4})"
        ''' <summary>
        ''' BEGIN and END let several statements sit under one IF NOT EXISTS.
        ''' </summary>
        Public Const CREATE_PERMISSION_INI2 As String = "BEGIN"
        Public Const CREATE_PERMISSION_INI3 As String = "END"
        Public Const EXECUTE_INSERT_DEFAULT_USER_PERMISSION As String = "EXEC INSERT_DEFAULT_USER_PERMISSION"
        Public Const SELECT_VERIFY_DEFAULT_USER_PERMISSION As String = "@ID_SISTEMA = {0}, @INDICE = {1}"
        ''' <summary>
        ''' Outside the inserting scope SCOPE_IDENTITY is NULL, and MAX(ID) supplies the highest ID
        ''' instead.
        ''' </summary>
        Public Const GET_LAST_SYSTEM_PERMISSION As String = "SELECT ISNULL(SCOPE_IDENTITY(), MAX(ID)) FROM PERMISOS"
        ''' <summary>
        ''' X, Y and Z run as one text, so the delete and the re-insert of a user's permission share
        ''' one transaction. For example, INICIALES 'ABC' with INDICE 5 is deleted and inserted
        ''' again with PERMITIDO 1.
        ''' </summary>
        Public Const X_DELETE_PROJECT_PERMISSA As String = "BEGIN TRAN DELETE FROM PERMISOS_PROYECTO WHERE INICIALES = '{0}' AND INDICE = {1}"
        Public Const Y_INSERT_PROJECT_PERMISA As String = "INSERT INTO PERMISOS_PROYECTO (PERMITIDO, INICIALES, INDICE) VALUES ({0}, '{1}', {2})"
        Public Const Z_COMMIT_PROJECT_PERMISA As String = "COMMIT TRAN"
        ''' <summary>
        ''' Sets REPLICADO to 0 on the matching rows; INDICE and PERMITIDO are written unquoted.
        ''' </summary>
        Public Const A_BEGIN_UPDATE_PROJECT_PERMISA As String = "UPDATE PERMISOS_PROYECTO SET REPLICADO = 0 WHERE INICIALES = '{0}' AND INDICE = {1} AND PERMITIDO = {2}"
        Public Const SELECT_PROJECT_PERMISSIONS_BY_GROUP As String = "SELECT INDICE, PERMITIDO FROM PERMISOS_PROYECTO_GRUPO WHERE CLAVE_GRUPO = '{0}'"
        Public Const SELECT_PERMISSIONS_BY_PROJECTKEY As String = "SELECT DESCRIPCION, PERMITIDO FROM PERMISOS_PROYECTO_GRUPO WHERE CLAVE_PROYECTO = '{0}'"
    End Class

    Public NotInheritable Class SCRIPTS
        Public Const F_Id As String = "ID"
        Public Const F_Index As String = "INDICE"
        Public Const F_Description As String = "DESCRIPCION"
        Public Const F_SystemId As String = "ID_SISTEMA"
        Public Const F_Permit As String = "PERMITIDO"
        Public Const F_Cfd_Id As String = "CFD_ID"
    End Class

    Public NotInheritable Class VALUES
        Public Const FORMAT_INSERT_PERMISSION As String = " VALUES ({0}, '{1}', {2})"
    End Class

    ''' <summary>A class, not a namespace: inside DORVOVIK.* a bare PROCNASA. means this holder, so the framework is written LORVAVEX.PROCNASA there.</summary>
    Public NotInheritable Class PROCNASA
        Public NotInheritable Class MESSAGES
            Public Const SELECT_GROUPS_BY_PROJECTKEY_EXCEPTION As String = "The permissions of the project could not be read: {0}"
        End Class
    End Class

End Namespace
