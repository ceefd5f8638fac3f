Imports System.Text
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.MINETRA.CoreFoundation.DORVOVIK.EntityObjects

Namespace DORVOVIK.DataLayer
''' <summary>
''' Maps permission rows into CLS_PermissionInfo objects and builds the SQL text to read, insert,
''' update and create permissions. The script methods only return strings. Insert, Update and
''' CreateSystemPermission embed those strings in larger batches and run them against
''' ConnectionString.
''' </summary>
Public Class CLS_Permission
    ''' <summary>
    ''' Defaults to an empty string rather than Nothing, so a default-constructed instance keeps an
    ''' empty connection string when no global config exists.
    ''' </summary>
    Public Property ConnectionString As String = String.Empty

#Region " Constructor "
    ' Constructor por defecto 
    Public Sub New()
        ' The config value is copied only when the global CONFIG object exists. Otherwise the
        ' property keeps its empty default.
        If LORVAVEX.PROCNASA.GLOBAL.CONFIG IsNot Nothing Then
            ConnectionString = LORVAVEX.PROCNASA.GLOBAL.CONFIG.PassConnectionString
        End If
    End Sub

    ' Constructor 
    Public Sub New(ByVal ConnectionString As String)
        ' Me. is required because the parameter has the same name as the property and would
        ' otherwise shadow it.
        Me.ConnectionString = ConnectionString
    End Sub
#End Region

#Region " Methods "

#Region " GetEntityObject Methods "

    ' Obtiene EntityObject utilizando un Aceess.DataRow
    Public Function GetEntityObject(ByVal Row As DataRow) As CLS_PermissionInfo
        ' When Row is Nothing, no object is built and the function falls through, returning
        ' Nothing without raising an error.
        Try
            If Row IsNot Nothing Then
                Dim PermissionInfo As New CLS_PermissionInfo
                With PermissionInfo
                    ' Description is not checked for DBNull, because DBNull.ToString yields an
                    ' empty string. A null description therefore becomes "" after Trim.
                    .Description = Row(DORVOVIK.SCRIPTS.F_Description).ToString.Trim
                    ' Id is converted without a DBNull check. A null Id raises an error here, and
                    ' the Catch below wraps it.
                    .Id = CInt(Row(DORVOVIK.SCRIPTS.F_Id))
                    ' Index and SystemId are optional columns. When either is DBNull, the property
                    ' keeps its default value instead of failing.
                    If Not IsDBNull(Row(DORVOVIK.SCRIPTS.F_Index)) Then .Index = CInt(Row(DORVOVIK.SCRIPTS.F_Index))
                    If Not IsDBNull(Row(DORVOVIK.SCRIPTS.F_SystemId)) Then .SystemId = CInt(Row(DORVOVIK.SCRIPTS.F_SystemId))
                End With
                Return PermissionInfo
            End If
        Catch ex As Exception
            ' Every failure is re-thrown as a plain Exception whose text is the formatted message.
            ' Callers see only the message, not the original exception type.
            Dim msg As String = String.Format(CORP.MESSAGES.EXCEPTION_GET_DATATABLE, ex.Message)
            Console.WriteLine(msg)
            Throw New Exception(msg)
        End Try
    End Function

    ' Obtiene EntityObject utilizando un Id
    Public Function GetEntityObject(ByVal Id As Integer) As CLS_PermissionInfo
        ' Id is formatted directly into the query. Only the first returned row is mapped. An empty
        ' or missing table returns Nothing.
        Try
            ' Creamos la consulta
            Dim sql As String = String.Format(DORVOVIK.SQL.SELECT_PERMISSION_BY_FIELD, DORVOVIK.SCRIPTS.F_Id, Id)
            ' Ejecutamos la consulta
            Dim dt As DataTable = SqlHelper.ExecuteDatatable(sql, Me.ConnectionString)
            ' Retornamos nuestro objeto.
            If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then Return Me.GetEntityObject(dt.Rows(0))
        Catch ex As Exception
            Dim msg As String = String.Format(CORP.MESSAGES.EXCEPTION_GET_DATATABLE, ex.Message)
            Console.WriteLine(msg)
            Throw New Exception(msg)
        End Try
    End Function

    ' Obtiene EntityObject utilizando el sistema 
    ' y el indice de la permision.
    Public Function GetEntityObject(ByVal SystemId As Integer, ByVal Index As Integer) _
        As CLS_PermissionInfo
        ' The lookup uses the pair SystemId and Index. For example, SystemId 3 and Index 5 fill
        ' placeholders 0 to 3 with the field name, 3, the field name and 5. If several rows match,
        ' only the first is used.
        Try
            ' Creamos la consulta
            Dim sql As String = String.Format(DORVOVIK.SQL.SELECT_PERMISSION_BY_FIELD_SYSTEM,
                                              DORVOVIK.SCRIPTS.F_SystemId, SystemId,
                                              DORVOVIK.SCRIPTS.F_Index, Index)
            ' Ejecutamos la consulta
            Dim dt As DataTable = SqlHelper.ExecuteDatatable(sql, Me.ConnectionString)
            ' Retornamos nuestro objeto.
            If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then Return Me.GetEntityObject(dt.Rows(0))
        Catch ex As Exception
            Dim msg As String = String.Format(CORP.MESSAGES.EXCEPTION_GET_DATATABLE, ex.Message)
            Console.WriteLine(msg)
            Throw New Exception(msg)
        End Try
    End Function

#End Region

#Region " Script Methods "

    ' Obtiene el script de insertcion del objeto
    Public Function GetInsertScript(ByVal PermissionInfo As CLS_PermissionInfo) As String
        Try
            ' Verificaciones
            If PermissionInfo IsNot Nothing Then
                ' The script has three parts in a fixed order: the existence check for the
                ' SystemId/Index pair, the insert column list, then the values. The values must
                ' follow the column list directly.
                Dim sql As New StringBuilder
                ' Obtiene el script de verificacion de existencia
                sql.AppendLine(String.Format(DORVOVIK.SQL.VERIFY_PERMISSION_BY_INDEX_SYSTEM,
                                             DORVOVIK.SCRIPTS.F_SystemId, PermissionInfo.SystemId,
                                             DORVOVIK.SCRIPTS.F_Index, PermissionInfo.Index))
                ' Obtiene el script de insercion del item del menu
                sql.AppendLine(String.Format(DORVOVIK.SQL.FORMAT_INSERT_PERMISSION,
                                             DORVOVIK.SCRIPTS.F_Index,
                                             DORVOVIK.SCRIPTS.F_Description,
                                             DORVOVIK.SCRIPTS.F_SystemId))

                ' Single quotes in Description are doubled so the text stays one SQL literal; for
                ' example, Don't becomes Don''t. Index and SystemId are numbers and are inserted
                ' as they are. Append adds no trailing line break, so callers add their own.
                sql.Append(String.Format(DORVOVIK.VALUES.FORMAT_INSERT_PERMISSION,
                                         PermissionInfo.Index,
                                         Replace(PermissionInfo.Description, "'", "''"),
                                         PermissionInfo.SystemId))
                ' Retonra el script.
                Return sql.ToString
            Else
                ' This error is caught by the Catch below and wrapped again, so the final message
                ' contains the not-found text inside the script-error template.
                Throw New Exception(CORP.MESSAGES.EOBJECT_NOT_FOUND)
            End If
        Catch ex As Exception
            Dim msg As String = String.Format(CORP.MESSAGES.EXCEPTION_GET_SCRIPT, ex.Message)
            Console.WriteLine(msg)
            Throw New Exception(msg)
        End Try
    End Function

    ' Obtiene el script de actualizacion del objeto
    Public Function GetUpdateScript(ByVal PermissionInfo As CLS_PermissionInfo) As String
        Try
            ' Verificaciones
            If PermissionInfo IsNot Nothing Then
                ' The statement is built from four fragments in order: Index through the X
                ' template, Description and SystemId through the Y template, and Id through the Z
                ' template last. Reordering the fragments changes the generated SQL.
                Dim sql As New StringBuilder
                sql.Append(String.Format(DORVOVIK.SQL.X_SENTENCE_FOR_UPDATE,
                                         DORVOVIK.SCRIPTS.F_Index, PermissionInfo.Index))
                sql.Append(String.Format(DORVOVIK.SQL.Y_SENTENCE_FOR_UPDATE,
                                         DORVOVIK.SCRIPTS.F_Description, Replace(PermissionInfo.Description, "'", "''")))
                sql.Append(String.Format(DORVOVIK.SQL.Y_SENTENCE_FOR_UPDATE,
                                         DORVOVIK.SCRIPTS.F_SystemId, PermissionInfo.SystemId))
                sql.Append(String.Format(DORVOVIK.SQL.Z_SENTENCE_FOR_UPDATE,
                                         DORVOVIK.SCRIPTS.F_Id, PermissionInfo.Id))
                Return sql.ToString
            Else
                Throw New Exception(CORP.MESSAGES.EOBJECT_NOT_FOUND)
            End If
        Catch ex As Exception
            ' Failures building the update script are reported with the
            ' EXCEPTION_GET_INSERT_SCRIPT template.
            Dim msg As String = String.Format(CORP.MESSAGES.EXCEPTION_GET_INSERT_SCRIPT, ex.Message)
            Console.WriteLine(msg)
            Throw New Exception(msg)
        End Try
    End Function

#End Region

#Region " Persistence Methods "

    ' Inserta esensamente el item de menu. 
    Public Function Insert(ByVal PermissionInfo As CLS_PermissionInfo) As Integer
        Try
            If PermissionInfo IsNot Nothing Then
                ' The insert script and the CORP Id field name are placed into the
                ' FORMAT_INSERT_ID wrapper. The scalar result is converted with CInt and returned
                ' by assigning to the function name.
                Insert = CInt(SqlHelper.ExecuteScalar(
                                String.Format(DORVOVIK.SQL.FORMAT_INSERT_ID,
                                              Me.GetInsertScript(PermissionInfo),
                                              CORP.SCRIPTS.F_Id), Me.ConnectionString))
            Else
                ' This null check runs before GetInsertScript is called, so a Nothing argument
                ' here is wrapped only once, with the insert-method template.
                Throw New Exception(CORP.MESSAGES.EOBJECT_NOT_FOUND)
            End If
        Catch ex As Exception
            Dim msg As String = String.Format(CORP.MESSAGES.EXCEPTION_INSERT_METHOD, ex.Message)
            Console.WriteLine(msg)
            Throw New Exception(msg)
        End Try
    End Function

    ' Actualiza esensamente el item de menu. 
    Public Function Update(ByVal PermissionInfo As CLS_PermissionInfo) As Integer
        Try
            ' There is no null check of its own. A Nothing argument reaches GetUpdateScript, and
            ' its already wrapped message is wrapped again with the update template. The same
            ' FORMAT_INSERT_ID wrapper as Insert is used.
            Update = CInt(SqlHelper.ExecuteScalar(
                String.Format(DORVOVIK.SQL.FORMAT_INSERT_ID,
                              Me.GetUpdateScript(PermissionInfo),
                              CORP.SCRIPTS.F_Id), Me.ConnectionString))
        Catch ex As Exception
            Dim msg As String = String.Format(CORP.MESSAGES.EXCEPTION_UPDATE_METHOD, ex.Message)
            Console.WriteLine(msg)
            Throw New Exception(msg)
        End Try
    End Function

    ' Crea una nueva permision en el sistema
    Public Function CreateSystemPermission(ByVal SystemId As Integer,
                                           ByVal Index As Integer,
                                           ByVal Description As String,
                                           ByVal UserDefault As Boolean) As Integer
        Try
            ' SystemId must be positive, Index zero or greater, and Description non-empty. If any
            ' check fails, no SQL runs and the function returns 0, the Integer default. For
            ' example, SystemId 0 returns 0.
            If SystemId > 0 AndAlso Index >= 0 AndAlso Not String.IsNullOrEmpty(Description) Then
                ' Creamos el objeto para obtener los script de insercion del item del menu.
                Dim permission As New CLS_PermissionInfo With {
                    .SystemId = SystemId,
                    .Index = Index,
                    .Description = Description
                }
                ' Creamos la transaccion de creacion. 
                Dim sql As New StringBuilder(DORVOVIK.SQL.CREATE_PERMISSION_INI)
                ' The batch runs in this order: opening block, not-listed check on the
                ' SystemId/Index pair, INI2, the full insert script (with its own existence
                ' check), INI3, optional default-user lines, SCRIPT_END, then the last-permission
                ' query. The whole batch goes to the database in one ExecuteScalar call.
                sql.AppendLine()
                sql.AppendLine(String.Format(DORVOVIK.SQL.VERIFY_PERMISSION_NOT_LIST,
                                             DORVOVIK.SCRIPTS.F_Id,
                                             DORVOVIK.SCRIPTS.F_SystemId, SystemId,
                                             DORVOVIK.SCRIPTS.F_Index, Index))
                sql.AppendLine(DORVOVIK.SQL.CREATE_PERMISSION_INI2)
                sql.AppendLine(Me.GetInsertScript(permission))
                sql.AppendLine(DORVOVIK.SQL.CREATE_PERMISSION_INI3)
                ' Verificamos si el usuario por defecto debe contener la permision.
                If UserDefault Then
                    ' These two lines are added only when UserDefault is True. The verification
                    ' template receives SystemId and Index as placeholders 0 and 1.
                    sql.AppendLine(DORVOVIK.SQL.EXECUTE_INSERT_DEFAULT_USER_PERMISSION)
                    sql.AppendLine(String.Format(DORVOVIK.SQL.SELECT_VERIFY_DEFAULT_USER_PERMISSION,
                                                 SystemId, Index))
                End If
                sql.AppendLine(CORP.SQL.SCRIPT_END)
                ' The last-permission query comes after SCRIPT_END. Its result is the scalar
                ' converted with CInt and returned.
                sql.AppendLine(DORVOVIK.SQL.GET_LAST_SYSTEM_PERMISSION)
                ' Realizamos la insercion
                Return CInt(SqlHelper.ExecuteScalar(sql.ToString(), Me.ConnectionString))
            End If
        Catch ex As Exception
            Dim msg As String = String.Format(CORP.MESSAGES.EXCEPTION_PERMISSION_CREATE, ex.Message)
            Console.WriteLine(msg)
            Throw New Exception(msg)
        End Try
    End Function

#End Region

#End Region

End Class
End Namespace
