Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.DataAccess.SQL
Imports LORVAVEX.PROCNASA.DataAccess
Imports System.Data
Imports System.Data.SqlClient

Namespace Common.DataLayer.DataAccess.SQL
Public Class SQLFunctions

#Region "Funciones más usadas"

    Public Shared Function GetLastAssignedKey(ByVal TableName As String, ByVal FieldName As String, ByVal SQLFilter As String, ByVal ConnectionString As String) As Object

        Try

            If (Not String.IsNullOrEmpty(TableName)) AndAlso (Not String.IsNullOrEmpty(FieldName)) AndAlso (Not String.IsNullOrEmpty(ConnectionString)) Then

                Dim sSQL As String

                If Not String.IsNullOrEmpty(SQLFilter) Then
                    sSQL = String.Format("SELECT MAX({0}) FROM {1} WHERE {2}", FieldName, TableName, SQLFilter)

                Else
                    sSQL = String.Format("SELECT MAX({0}) FROM {1}", FieldName, TableName)
                End If

                Return SQLDisconectedSchema.ExecuteScalar(sSQL, ConnectionString)

            Else
                Throw New Exception(SQLErrorMessages.InvalidGetLastKey)
            End If

        Catch ex As Exception
            Dim msgException As String = String.Format(SQLErrorMessages.GetLastKey, ex.Message)

            Console.WriteLine(msgException)
            Throw New Exception(msgException)
        End Try

    End Function

#End Region

#Region "Respaldo y restauración"

    ''' <summary>
    ''' Hace una copia de seguridad de la BD. 
    ''' </summary>
    ''' <param name="BackupFileFullName">Directorio donde se va a localizar o buscar el respaldo de la BD.</param>
    ''' <param name="Server">Servidor</param>
    ''' <param name="User">Usuario del servidor</param>
    ''' <param name="Password">Contraseña del servidor</param>
    ''' <param name="Database">Base de datos a respaldar</param>
    Public Shared Function BackupDatabase(ByVal BackupFileFullName As String, ByVal Server As String, ByVal User As String, ByVal Password As String, ByVal Database As String) As Boolean
        Try
            Dim Connectionstring As String = SqlHelper.BuildSQLConnectionString(Server, User, Password, Database)
            SQLDisconectedSchema.ExecuteNonQuery(String.Format("BACKUP DATABASE {0} TO DISK ='{1}'", QuoteIdentifier(Database), Replace(BackupFileFullName, "'", "''")), Connectionstring, 0)

            Return True

        Catch ex As Exception
            Dim Msg As String = String.Format(SQLErrorMessages.BackupDB, ex.Message)
            Console.WriteLine(Msg)
            Throw New Exception(Msg)
        End Try
    End Function

    ''' <summary>
    ''' Muestra la información de las versiones de una copia de seguridad
    ''' </summary>
    ''' <param name="archivoBAK">El archivo .BAK </param>
    ''' <returns>Un DataTable con la información del archivo .BAK</returns>
    Public Shared Function InfoBackUpToRestore(ByVal archivoBAK As String) As Data.DataTable
        Try
            Dim Server As String = PROCNASA.GLOBAL.CONFIG.Server
            Dim User As String = PROCNASA.GLOBAL.CONFIG.Username
            Dim Password As String = PROCNASA.GLOBAL.CONFIG.Password
            Dim Connectionstring As String = SqlHelper.BuildSQLConnectionString(Server, User, Password, "master")

            Return SQLDisconectedSchema.ExecuteDatatable("Restore FileListOnly from disk= '" & Replace(archivoBAK, "'", "''") & "'", Connectionstring)

        Catch ex As Exception
            Dim Msg As String = String.Format(SQLErrorMessages.BackupInfo, ex.Message)
            Console.WriteLine(Msg)
            Throw New Exception(Msg)
        End Try
    End Function

    ''' <summary>
    '''  Restaura la BD. 
    ''' </summary>
    ''' <param name="nombreBase">El nombre de la BD a restaurar</param>
    ''' <param name="archivoBAK">El archivo .BAK de donde se va a restaurar la BD</param>
    ''' <param name="directRestauro">Ruta donde se va a restaurar la BD. P.e: C:\P-Dx DB\</param>
    ''' <param name="dtInfoBackUp">El valor devuelto por el método de INFOBACKUPTORESTORE</param>
    Public Shared Function RestoreDatabase(ByVal nombreBase As String, ByVal archivoBAK As String, ByVal directRestauro As String, ByVal dtInfoBackUp As Data.DataTable) As Boolean
        Try
            Dim Server As String = PROCNASA.GLOBAL.CONFIG.Server
            Dim User As String = PROCNASA.GLOBAL.CONFIG.Username
            Dim Password As String = PROCNASA.GLOBAL.CONFIG.Password
            Dim Connectionstring As String = SqlHelper.BuildSQLConnectionString(Server, User, Password, "master")

            Dim sLogicalNameData = dtInfoBackUp.Rows(0).Item("LogicalName").ToString.Trim
            Dim sLogicalNameLog = dtInfoBackUp.Rows(1).Item("LogicalName").ToString.Trim

            SQLDisconectedSchema.ExecuteNonQuery(
                "RESTORE DATABASE " & QuoteIdentifier(nombreBase) &
                                 " FROM DISK= '" & Replace(archivoBAK, "'", "''") & "'" &
                                 " WITH MOVE '" & Replace(sLogicalNameData, "'", "''") & "' TO '" & Replace(directRestauro, "'", "''") & Replace(nombreBase, "'", "''") & ".mdf'," &
                                 " MOVE '" & Replace(sLogicalNameLog, "'", "''") & "' TO '" & Replace(directRestauro, "'", "''") & Replace(nombreBase, "'", "''") & "_log.ldf'", Connectionstring)

            Return True

        Catch ex As Exception
            Dim Msg As String = String.Format(SQLErrorMessages.RestoreDB, ex.Message)
            Console.WriteLine(Msg)
            Throw New Exception(Msg)
        End Try
    End Function

    ''' <summary>
    ''' Devuelve el valor del Sistema Operativo del servidor
    ''' </summary>
    ''' <param name="Server">Servidor</param>
    ''' <param name="User">Usuario del servidor</param>
    ''' <param name="Password">Contraseña del servidor</param>
    ''' <param name="Database">Base de datos</param>
    ''' <returns>El valor del Sistema Operativo del servidor</returns>
    Public Shared Function GetSQLServerName(ByVal Server As String, ByVal User As String, ByVal Password As String, ByVal Database As String) As String
        Dim OSName As String = Nothing

        Try
            Dim Connectionstring As String = SqlHelper.BuildSQLConnectionString(Server, User, Password, Database)

            Dim value = SQLDisconectedSchema.ExecuteScalar("SELECT @@VERSION", Connectionstring)

            If value IsNot Nothing Then
                OSName = value.ToString.Trim
            End If

        Catch ex As Exception
            Dim Msg As String = String.Format(SQLErrorMessages.Version, ex.Message)
            Console.WriteLine(Msg)
            Throw New Exception(Msg)
        End Try

        Return OSName
    End Function

#End Region

    Private Shared Function QuoteIdentifier(ByVal Name As String) As String
        Return "[" & If(Name, String.Empty).Replace("]", "]]") & "]"
    End Function

    Public Shared Function GetSchemaColumnTable(ByVal TableName As String, ByVal ConnectionString As String) As DataTable

        Dim strSelect As String = String.Format("SELECT TOP 0 * FROM {0}", TableName)
        Dim dt As DataTable = SqlHelper.ExecuteDatatable(strSelect, ConnectionString)

        dt.TableName = TableName
        Return dt
    End Function
    Public Shared Function GetSchemaColumnTable(ByVal TableName As String, ByVal Transaction As CLS_SqlCommandWithTransaction) As DataTable
        Dim strSelect As String = String.Format("SELECT TOP 0 * FROM {0}", TableName)
        Dim dt As DataTable = Transaction.ExecuteDatable(strSelect)

        dt.TableName = TableName
        Return dt
    End Function

End Class
End Namespace
