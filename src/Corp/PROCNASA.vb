Namespace CORP

    ''' <summary>A class, not a namespace: inside CORP.* a bare PROCNASA. means this holder, so the framework is written LORVAVEX.PROCNASA there.</summary>
    Public NotInheritable Class PROCNASA

        ''' <summary>
        ''' This nested class is CORP.PROCNASA.SCRIPTS, which is separate from CORP.SCRIPTS below;
        ''' both hold an INDICE constant.
        ''' </summary>
        Public NotInheritable Class SCRIPTS
            Public Const F_Per_Index As String = "INDICE"
            Public Const F_Per_Level As String = "NIVEL"
            Public Const F_Per_Descripcion As String = "DESCRIPCION"
        End Class

        Public NotInheritable Class MESSAGES
            ''' <summary>
            ''' String.Format fills in {0}.
            ''' </summary>
            Public Const EXCEPTION_CONVERT_PRIMITIVE_TO_USER As String = "The project permission could not be read from its row: {0}"
        End Class

    End Class

    ''' <summary>
    ''' Inside CORP, a bare SQL means this class and not DORVOVIK.SQL.
    ''' </summary>
    Public NotInheritable Class SQL
        ''' <summary>
        ''' {0} lands inside single quotes, so pass the initials bare. For example, ABC becomes
        ''' WHERE INICIALES = 'ABC'.
        ''' </summary>
        Public Const SELECT_PROJECT_PERMISSIONS As String = "SELECT * FROM PERMISOS_PROYECTO WHERE INICIALES = '{0}'"
        ''' <summary>
        ''' Closes a transaction that a script opened with BEGIN TRAN, as
        ''' DORVOVIK.SQL.CREATE_PERMISSION_INI does.
        ''' </summary>
        Public Const SCRIPT_END As String = "COMMIT TRAN"
    End Class

    Public NotInheritable Class SCRIPTS
        Public Const F_Id As String = "ID"
        Public Const F_Iniciales As String = "INICIALES"
        Public Const F_License As String = "LICENCIA"
        Public Const F_PermissionIndex As String = "INDICE"
        Public Const F_ProjectKey As String = "CLAVE_PROYECTO"
        Public Const F_Replicated As String = "REPLICADO"
    End Class

    Public NotInheritable Class MESSAGES
        Public Const EOBJECT_NOT_FOUND As String = "The entity object is Nothing."
        Public Const EXCEPTION_GET_DATATABLE As String = "The records could not be read: {0}"
        ''' <summary>
        ''' EXCEPTION_GET_SCRIPT's text speaks of the insert script and
        ''' EXCEPTION_GET_INSERT_SCRIPT's text of the update script, so choose by the text.
        ''' </summary>
        Public Const EXCEPTION_GET_SCRIPT As String = "The insert script could not be built: {0}"
        Public Const EXCEPTION_GET_INSERT_SCRIPT As String = "The update script could not be built: {0}"
        Public Const EXCEPTION_INSERT_METHOD As String = "The record could not be inserted: {0}"
        Public Const EXCEPTION_UPDATE_METHOD As String = "The record could not be updated: {0}"
        Public Const EXCEPTION_PERMISSION_CREATE As String = "The permission could not be created: {0}"
    End Class

End Namespace

Namespace Corp.DataLayer

    ''' <summary>Queries of the Minetra database's projects and users.</summary>
    Public NotInheritable Class ENTITIES_QUERY
        ''' <summary>
        ''' VB namespace names ignore case, so Corp.DataLayer sits under the same root as CORP.
        ''' </summary>
        Public Const SELECT_PROYECTOS As String = "SELECT * FROM PROYECTOS"
        Public Const SELECT_USERS As String = "SELECT * FROM ADM_USUARIOS"
        Public Const SELECT_USERS_BY_GROUP As String = "SELECT CINICIALES FROM ADM_USUARIOS WHERE CGRUPO = '{0}'"
    End Class

End Namespace
