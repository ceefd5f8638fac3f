' Reads and writes "satellite product" records (name, version, description, URL, executable, icon
' and optional expiration and installation dates) in two databases and maps rows to
' CLS_ProductoSatelliteInfo. The first group of methods works on the system database, using the
' header table name that the constructor resolves through CLS_MAESTRA and the connection string it
' reads from the global configuration; inserts and updates there go through the shared book
' functions. The methods ending in InDbMinetra, plus GetProductosTable, GetEntityObjectByName with
' a project and SaveBitacora, build SQL by hand against the fixed ProductoSatelite and bitacora
' tables on the corporate connection string. Every method that reads rows maps them through
' GetEntityObject(DataRow). Each method replaces any failure with a new Exception whose text is a
' Spanish prefix plus the original message.
Imports LORVAVEX.MINETRA.CoreFoundation.Common
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.InternalBooks

Namespace eBOOK.DataLayer.InternalBooks
    Public Class CLS_ProductoSatelliteDAL
        Public Const BookName As String = "ProductoSatelite"
        ''' <summary>
        ''' Physical table name used by the system-database queries; it stays empty unless the
        ''' constructor finds a configured system database.
        ''' </summary>
        Private Property Table As String = String.Empty
        ''' <summary>
        ''' Connection string for the system database; it is left Nothing when the constructor's
        ''' configuration check fails.
        ''' </summary>
        Public Property ConnectionString As String

        ''' <summary>
        ''' Table and ConnectionString are set only when the global CONFIG exists and names a
        ''' DbSystem. Otherwise the system-database methods build queries with no table name and
        ''' fail inside the data layer, surfacing as the wrapped exception.
        ''' </summary>
        Sub New()
            If Not PROCNASA.GLOBAL.CONFIG Is Nothing AndAlso Not String.IsNullOrEmpty(PROCNASA.GLOBAL.CONFIG.DbSystem) Then
                ConnectionString = PROCNASA.GLOBAL.CONFIG.SystemConnectionString

                Dim ManagerBook As CLS_MAESTRA
                ManagerBook = New CLS_MAESTRA
                Me.Table = ManagerBook.GetHeaderTableName("ProductoSatelite")
            End If
        End Sub

        ''' <summary>
        ''' Doubles every single quote so the value can sit inside a '...' SQL literal; for example
        ''' O'Brien becomes O''Brien. Nothing becomes an empty string. Every text value below is
        ''' passed through this before being embedded in a statement.
        ''' </summary>
        Private Shared Function SqlText(ByVal Value As Object) As String
            If Value Is Nothing Then Return String.Empty
            Return Value.ToString.Replace("'", "''")
        End Function

        ''' <summary>
        ''' Maps one row to an entity. If Row is Nothing, it returns a new, empty entity rather than
        ''' Nothing.
        ''' </summary>
        Public Function GetEntityObject(ByVal Row As DataRow) As CLS_ProductoSatelliteInfo
            Try
                Dim result As New CLS_ProductoSatelliteInfo
                If Not Row Is Nothing Then
                    With result
                        ' Id is left at its default when the column is DBNull; the text columns
                        ' need no such check because DBNull.ToString yields an empty string.
                        If Not IsDBNull(Row("ID")) Then .Id = CInt(Row("ID"))
                        .Name = Row("Nombre").ToString.Trim
                        .Version = Row("Version").ToString.Trim
                        .Description = Row("Descripcion").ToString.Trim
                        .URL = Row("URL").ToString.Trim
                        .ExeFile = Row("ExeFile").ToString.Trim
                        .Icon = Row("Icono").ToString.Trim
                        ' The date columns are read only when both exist in the row's table, so
                        ' rows from a table without them still map, with the dates left at their
                        ' defaults.
                        If Row.Table.Columns.Contains("FechaExpiracion") AndAlso Row.Table.Columns.Contains("FechaInstalacion") Then
                            ' An empty or DBNull value maps to Date.MinValue, which the DbMinetra
                            ' insert and update treat as "no date" and leave out. Non-empty text
                            ' is parsed by CDate, which uses the current culture.
                            .ExpirationDate = If(String.IsNullOrEmpty(Row("FechaExpiracion").ToString), Date.MinValue, CDate(Row("FechaExpiracion").ToString.Trim))
                            .InstallationDate = If(String.IsNullOrEmpty(Row("FechaInstalacion").ToString), Date.MinValue, CDate(Row("FechaInstalacion").ToString.Trim))
                        End If
                    End With
                End If
                Return result
            Catch ex As Exception
                ' Only the message of the original exception is kept; it is not attached as
                ' InnerException, so its type and stack are lost. The same holds for every catch
                ' block in this class.
                Throw New Exception(String.Format("Error al obtener la informacion del producto satelite: {0}", ex.Message))
            End Try
        End Function

        ''' <summary>
        ''' Looks up by ID in the system table and returns Nothing when no row matches; if several
        ''' rows match, only the first is mapped.
        ''' </summary>
        Public Function GetEntityObject(ByVal Id As Integer) As CLS_ProductoSatelliteInfo
            Try
                Dim Query As String = String.Format("SELECT * From {0} Where ID = {1}", Me.Table, Id)
                Dim dt As DataTable = PROCNASA.DataAccess.SqlHelper.ExecuteDatatable(Query, Me.ConnectionString)
                If Not dt Is Nothing AndAlso dt.Rows.Count > 0 Then
                    Return GetEntityObject(dt.Rows(0))
                End If
                Return Nothing
            Catch ex As Exception
                Throw New Exception(String.Format("Error al obtener la informacion del producto satelite: {0}", ex.Message))
            End Try
        End Function

        ''' <summary>
        ''' Matches on the Nombre column exactly and maps only the first row returned, so duplicate
        ''' names yield whichever row the database returns first.
        ''' </summary>
        Public Function GetEntityObjectByName(ByVal Name As String) As CLS_ProductoSatelliteInfo
            Try
                Dim Query As String = String.Format("SELECT * From {0} Where {1}='{2}'", Me.Table, "Nombre", SqlText(Name))
                Dim dt As DataTable = PROCNASA.DataAccess.SqlHelper.ExecuteDatatable(Query, Me.ConnectionString)
                If Not dt Is Nothing AndAlso dt.Rows.Count > 0 Then
                    Return GetEntityObject(dt.Rows(0))
                End If
                Return Nothing
            Catch ex As Exception
                Throw New Exception(String.Format("Error al obtener el producto satelite: {0}", ex.Message))
            End Try
        End Function

        ''' <summary>
        ''' Returns Nothing, not an empty list, when the table has no rows, so callers must check
        ''' for Nothing before iterating.
        ''' </summary>
        Public Function GetProductos() As List(Of CLS_ProductoSatelliteInfo)
            Try
                Dim Query As String = String.Format("SELECT * From {0}", Me.Table)
                Dim dt As DataTable = PROCNASA.DataAccess.SqlHelper.ExecuteDatatable(Query, Me.ConnectionString)
                If Not dt Is Nothing AndAlso dt.Rows.Count > 0 Then
                    Dim lstProductos As New List(Of CLS_ProductoSatelliteInfo)
                    For Each Row As DataRow In dt.Rows
                        lstProductos.Add(GetEntityObject(Row))
                    Next
                    Return lstProductos
                End If
                Return Nothing
            Catch ex As Exception
                Throw New Exception(String.Format("Error al obtener los productos satelites: {0}", ex.Message))
            End Try
        End Function

        ''' <summary>
        ''' Returns the raw DataTable, or Nothing when it is empty, using the same empty-result rule
        ''' as GetProductos.
        ''' </summary>
        Public Function GetProductosAsTable() As DataTable
            Try
                Dim Query As String = String.Format("SELECT * From {0}", Me.Table)
                Dim dt As DataTable = PROCNASA.DataAccess.SqlHelper.ExecuteDatatable(Query, Me.ConnectionString)
                If Not dt Is Nothing AndAlso dt.Rows.Count > 0 Then
                    Return dt
                End If
                Return Nothing
            Catch ex As Exception
                Throw New Exception(String.Format("Error al obtener los productos satelites: {0}", ex.Message))
            End Try
        End Function

        ''' <summary>
        ''' Returns whatever InsertinBook returns. When SateliteInfo is Nothing, no statement runs
        ''' and the function falls through to the Integer default of 0.
        ''' </summary>
        Public Function Insert(ByVal SateliteInfo As CLS_ProductoSatelliteInfo) As Integer
            Try
                If Not SateliteInfo Is Nothing Then
                    With SateliteInfo
                        Dim Tablevalues As New List(Of CLS_FieldValues)
                        Tablevalues.Add(New CLS_FieldValues("Nombre", .Name, FieldType.Texto))
                        Tablevalues.Add(New CLS_FieldValues("Version", .Version, FieldType.Texto))
                        Tablevalues.Add(New CLS_FieldValues("Descripcion", .Description, FieldType.Texto))
                        Tablevalues.Add(New CLS_FieldValues("URL", .URL, FieldType.Texto))
                        Tablevalues.Add(New CLS_FieldValues("ExeFile", .ExeFile, FieldType.Texto))
                        Tablevalues.Add(New CLS_FieldValues("Icono", .Icon, FieldType.Texto))
                        ' Only the six text fields are sent; Id and both dates are not part of the
                        ' field list.
                        Return Functions.InsertinBook("ProductoSatelite", Tablevalues, Nothing, ConnectionString)
                    End With
                End If
            Catch ex As Exception
                Throw New Exception(String.Format("Error al insertar el producto satelite: {0}", ex.Message))
            End Try
        End Function

        ''' <summary>
        ''' Same six fields as Insert, with the row chosen by the entity's Id. A Nothing argument
        ''' returns 0 without touching the database.
        ''' </summary>
        Public Function Update(ByVal SateliteInfo As CLS_ProductoSatelliteInfo) As Integer
            Try
                If Not SateliteInfo Is Nothing Then
                    With SateliteInfo
                        Dim Tablevalues As New List(Of CLS_FieldValues)
                        Tablevalues.Add(New CLS_FieldValues("Nombre", .Name, FieldType.Texto))
                        Tablevalues.Add(New CLS_FieldValues("Version", .Version, FieldType.Texto))
                        Tablevalues.Add(New CLS_FieldValues("Descripcion", .Description, FieldType.Texto))
                        Tablevalues.Add(New CLS_FieldValues("URL", .URL, FieldType.Texto))
                        Tablevalues.Add(New CLS_FieldValues("ExeFile", .ExeFile, FieldType.Texto))
                        Tablevalues.Add(New CLS_FieldValues("Icono", .Icon, FieldType.Texto))
                        Return Functions.UpdateinBook("ProductoSatelite", Tablevalues, Nothing, .Id, ConnectionString)
                    End With
                End If
            Catch ex As Exception
                Throw New Exception(String.Format("Error al actualizar el producto satelite {0}", ex.Message))
            End Try
        End Function

        ''' <summary>
        ''' Writes only Nombre and Version for the entity's Id, leaving the other columns unchanged;
        ''' a Nothing argument returns 0.
        ''' </summary>
        Public Function UpdateVersion(ByVal SateliteInfo As CLS_ProductoSatelliteInfo) As Integer
            Try
                If Not SateliteInfo Is Nothing Then
                    With SateliteInfo
                        Dim Tablevalues As New List(Of CLS_FieldValues)
                        Tablevalues.Add(New CLS_FieldValues("Nombre", .Name, FieldType.Texto))
                        Tablevalues.Add(New CLS_FieldValues("Version", .Version, FieldType.Texto))
                        Return Functions.UpdateinBook("ProductoSatelite", Tablevalues, Nothing, .Id, ConnectionString)
                    End With
                End If
            Catch ex As Exception
                Throw New Exception(String.Format("Error al actualizar el producto satelite {0}", ex.Message))
            End Try
        End Function

        Public Function Delete(ByVal Id As Integer) As Integer
            Try
                ' The trailing SELECT @@ROWCOUNT makes ExecuteScalar return the number of deleted
                ' rows, so 0 means no row had that ID.
                Dim Query As String = String.Format("Delete From {0} Where ID = {1}; SELECT @@ROWCOUNT", Me.Table, Id)
                Return PROCNASA.DataAccess.SqlHelper.ExecuteScalar(Query, Me.ConnectionString)
            Catch ex As Exception
                Throw New Exception(String.Format("Error al eliminar el producto satelite: {0}", ex.Message))
            End Try
        End Function

        ''' <summary>
        ''' Returns the raw first row, or Nothing when no row matches.
        ''' </summary>
        Public Function GetEntityObjectRow(ByVal Id As Integer) As DataRow
            Try
                Dim Query As String = String.Format("SELECT * From {0} Where ID = {1}", Me.Table, Id)
                ' Uses the system-database table name resolved in the constructor but runs against
                ' the corporate connection string, not ConnectionString.
                Dim dt As DataTable = PROCNASA.DataAccess.SqlHelper.ExecuteDatatable(Query, PROCNASA.GLOBAL.CONFIG_CORP.DbMinetraConnectionString)
                If Not dt Is Nothing AndAlso dt.Rows.Count > 0 Then
                    Return dt.Rows(0)
                End If
                Return Nothing
            Catch ex As Exception
                Throw New Exception(String.Format("Error al obtener la informacion del producto satelite: {0}", ex.Message))
            End Try
        End Function

        ''' <summary>
        ''' Corporate-database lookup that narrows the name match by project and by the licence
        ''' serial from the global CONFIG; CONFIG must be set, or the resulting null reference
        ''' surfaces as the wrapped exception.
        ''' </summary>
        Public Function GetEntityObjectByName(ByVal Name As String, ByVal ProjectId As String) As CLS_ProductoSatelliteInfo
            Try
                Dim Query As New System.Text.StringBuilder
                Query.AppendFormat("SELECT * From {0}", "ProductoSatelite")
                Query.AppendFormat(" Where {0}='{1}'", "Nombre", SqlText(Name))
                Query.AppendFormat(" AND ProyectoID ='{0}'", SqlText(ProjectId))
                Query.AppendFormat(" AND Licencia = '{0}'", SqlText(PROCNASA.GLOBAL.CONFIG.LicenseSerial))
                Dim dt As DataTable = PROCNASA.DataAccess.SqlHelper.ExecuteDatatable(Query.ToString, PROCNASA.GLOBAL.CONFIG_CORP.DbMinetraConnectionString)
                If Not dt Is Nothing AndAlso dt.Rows.Count > 0 Then
                    Return GetEntityObject(dt.Rows(0))
                End If
                Return Nothing
            Catch ex As Exception
                Throw New Exception(String.Format("Error al obtener el producto satelite: {0}", ex.Message))
            End Try
        End Function

        ''' <summary>
        ''' Returns the ID it computed and wrote, not a value read back from the database.
        ''' </summary>
        Public Function InsertInDbMinetra(ByVal SateliteInfo As CLS_ProductoSatelliteInfo, ByVal ProjectId As String, ByVal License As String) As Integer
            Try
                Dim sql2 As New System.Text.StringBuilder
                ' The new ID is MAX(ID) + 1 over rows of the given licence and ProjectId. With a
                ' highest ID of 41 it is 42; with no matching rows MAX returns NULL and the ID
                ' starts at 1.
                sql2.AppendFormat("SELECT MAX(ID) As [Id] FROM {0} where Licencia = '{1}' AND ProyectoID = '{2}'", "ProductoSatelite", SqlText(License), SqlText(ProjectId))
                Dim NewId = PROCNASA.DataAccess.SqlHelper.ExecuteScalar(sql2.ToString, PROCNASA.GLOBAL.CONFIG_CORP.DbMinetraConnectionString)
                ' The DBNull test must come first because adding 1 to DBNull would throw; NewId is
                ' an Object, so the addition is resolved at run time.
                NewId = If(IsDBNull(NewId), 1, NewId + 1)
                sql2.Clear()
                sql2.AppendFormat("INSERT INTO {0} ", "ProductoSatelite")

                sql2.Append(" (ID,")
                sql2.AppendFormat("{0},", "Nombre")
                sql2.AppendFormat("{0},", "Version")
                sql2.AppendFormat("{0},", "Descripcion")
                sql2.AppendFormat("{0},", "URL")
                sql2.AppendFormat("{0},", "ExeFile")
                sql2.AppendFormat("{0},", "Icono")
                ' An unset Date equals Nothing, i.e. Date.MinValue, so an empty date leaves its
                ' column out. The same test guards the matching value below, keeping the column
                ' and value counts aligned.
                If Not SateliteInfo.ExpirationDate = Nothing Then
                    sql2.AppendFormat("{0},", "FechaExpiracion")
                End If
                If Not SateliteInfo.InstallationDate = Nothing Then
                    sql2.AppendFormat("{0},", "FechaInstalacion")
                End If
                sql2.Append("ProyectoID,UltimaActualizacion,")
                sql2.AppendFormat("{0}", "Licencia")
                sql2.Append(") VALUES ( ")

                ' Values are positional and must follow the column list exactly; ID is written as
                ' a quoted literal like the text fields.
                sql2.AppendFormat("'{0}',", NewId)
                sql2.AppendFormat("'{0}',", SqlText(SateliteInfo.Name))
                sql2.AppendFormat("'{0}',", SqlText(SateliteInfo.Version))
                sql2.AppendFormat("'{0}',", SqlText(SateliteInfo.Description))
                sql2.AppendFormat("'{0}',", SqlText(SateliteInfo.URL))
                sql2.AppendFormat("'{0}',", SqlText(SateliteInfo.ExeFile))
                sql2.AppendFormat("'{0}',", SqlText(SateliteInfo.Icon))
                If Not SateliteInfo.ExpirationDate = Nothing Then
                    ' The "s" format gives the culture-invariant sortable form
                    ' yyyy-MM-ddTHH:mm:ss.
                    sql2.AppendFormat("'{0}',", SateliteInfo.ExpirationDate.ToString("s"))
                End If
                If Not SateliteInfo.InstallationDate = Nothing Then
                    sql2.AppendFormat("'{0}',", SateliteInfo.InstallationDate.ToString("s"))
                End If
                ' The last three values fill ProyectoID, UltimaActualizacion and Licencia in that
                ' order: the License argument goes to UltimaActualizacion and the entity's License
                ' goes to Licencia.
                sql2.AppendFormat("'{0}',", SqlText(ProjectId))
                sql2.AppendFormat("'{0}',", SqlText(License))
                sql2.AppendFormat("'{0}'", SqlText(SateliteInfo.License))

                sql2.Append(")"c)
                ' The result of this scalar call is ignored; a failed insert shows up only as an
                ' exception.
                PROCNASA.DataAccess.SqlHelper.ExecuteScalar(sql2.ToString, PROCNASA.GLOBAL.CONFIG_CORP.DbMinetraConnectionString)
                Return NewId
            Catch ex As Exception
                Throw New Exception(String.Format("Error al insertar el producto satelite: {0}", ex.Message))
            End Try
        End Function

        Public Function UpdateInDbMinetra(ByVal SateliteInfo As CLS_ProductoSatelliteInfo, ByVal ProjectId As String, ByVal License As String) As Integer
            Try
                Dim strBuilder As New System.Text.StringBuilder
                strBuilder.AppendFormat("UPDATE {0} SET", "ProductoSatelite")
                strBuilder.AppendFormat(" {0} = '{1}',", "Nombre", SqlText(SateliteInfo.Name))
                strBuilder.AppendFormat(" {0} = '{1}',", "Version", SqlText(SateliteInfo.Version))
                strBuilder.AppendFormat(" {0} = '{1}',", "Descripcion", SqlText(SateliteInfo.Description))
                strBuilder.AppendFormat(" {0} = '{1}',", "URL", SqlText(SateliteInfo.URL))
                strBuilder.AppendFormat(" {0} = '{1}',", "ExeFile", SqlText(SateliteInfo.ExeFile))
                strBuilder.AppendFormat(" {0} = '{1}',", "Icono", SqlText(SateliteInfo.Icon))
                ' Dates equal to Date.MinValue are not written, so their stored values are kept
                ' rather than cleared.
                If Not SateliteInfo.ExpirationDate = Nothing Then
                    strBuilder.AppendFormat(" {0} = '{1}',", "FechaExpiracion", SateliteInfo.ExpirationDate.ToString("s"))
                End If
                If Not SateliteInfo.InstallationDate = Nothing Then
                    strBuilder.AppendFormat(" {0} = '{1}',", "FechaInstalacion", SateliteInfo.InstallationDate.ToString("s"))
                End If
                ' UltimaActualizacion receives the License argument, and Licencia is then set to
                ' the entity's License, matching the column order used by InsertInDbMinetra.
                strBuilder.AppendFormat(" UltimaActualizacion = '{0}',", SqlText(License))
                strBuilder.AppendFormat(" {0} = '{1}'", "Licencia", SqlText(SateliteInfo.License))
                strBuilder.AppendFormat(" where ID = {0} AND Licencia = '{1}' AND ProyectoID = '{2}' ; SELECT @@ROWCOUNT", SateliteInfo.Id, SqlText(License), SqlText(ProjectId))
                Return PROCNASA.DataAccess.SqlHelper.ExecuteScalar(strBuilder.ToString, PROCNASA.GLOBAL.CONFIG_CORP.DbMinetraConnectionString)
            Catch ex As Exception
                Throw New Exception(String.Format("Error al actualizar el producto satelite a Corp: {0}", ex.Message))
            End Try
        End Function

        ''' <summary>
        ''' Deletes by ID alone, without the licence or project filter used by the insert and
        ''' update, and returns the affected row count.
        ''' </summary>
        Public Function DeleteInDbMinetra(ByVal Id As Integer) As Integer
            Try
                Dim Query As New System.Text.StringBuilder
                Query.AppendFormat("Delete From {0} Where ID = {1}; SELECT @@ROWCOUNT", "ProductoSatelite", Id)
                Return PROCNASA.DataAccess.SqlHelper.ExecuteScalar(Query.ToString, PROCNASA.GLOBAL.CONFIG_CORP.DbMinetraConnectionString)
            Catch ex As Exception
                Throw New Exception(String.Format("Error al eliminar el producto satelite Corp: {0}", ex.Message))
            End Try
        End Function

        ''' <summary>
        ''' Corporate counterpart of GetProductosAsTable; it returns Nothing when the table is
        ''' empty.
        ''' </summary>
        Public Function GetProductosTable() As DataTable
            Try
                Dim Query As String = String.Format("SELECT * From {0}", "ProductoSatelite")
                Dim dt As DataTable = PROCNASA.DataAccess.SqlHelper.ExecuteDatatable(Query, PROCNASA.GLOBAL.CONFIG_CORP.DbMinetraConnectionString)
                If Not dt Is Nothing AndAlso dt.Rows.Count > 0 Then
                    Return dt
                End If
                Return Nothing
            Catch ex As Exception
                Throw New Exception(String.Format("Error al obtener los productos satelites: {0}", ex.Message))
            End Try
        End Function

        ''' <summary>
        ''' Status is used late-bound, so it must expose FechaInstalacion, ProyectoID, Licencia,
        ''' SystemID, Sistema and Mensaje; a missing member fails at run time and is wrapped.
        ''' Returns the row count from ExecuteNonQuery.
        ''' </summary>
        Public Function SaveBitacora(ByVal Status As Object) As Integer
            Try
                Dim Statement As New Text.StringBuilder("INSERT INTO bitacora")
                Statement.Append(" (fecha,fecha_desde,fecha_hasta,validador,compania_id,integracion_id,cliente_id,sistema,mensaje,estado)")
                Statement.Append(" VALUES (")
                ' fecha and fecha_hasta come from two separate calls to Date.Now, so they can
                ' differ by a tick or a second; fecha_desde is the installation date.
                Statement.AppendFormat("'{0}',", Date.Now.ToString("s"))
                ' CDate throws if FechaInstalacion is Nothing-like text or unparsable, which
                ' aborts the log entry.
                Statement.AppendFormat("'{0}',", CDate(Status.FechaInstalacion).ToString("s"))
                Statement.AppendFormat("'{0}',", Date.Now.ToString("s"))
                ' The validador column gets the current user's initials, or an empty string when
                ' no user is logged in.
                Statement.AppendFormat("'{0}',", SqlText(If(PROCNASA.GLOBAL.gUsuario IsNot Nothing, PROCNASA.GLOBAL.gUsuario.Iniciales, String.Empty)))
                ' compania_id receives ProyectoID, integracion_id receives Licencia and cliente_id
                ' receives SystemID, in the order of the column list.
                Statement.AppendFormat("'{0}',", SqlText(Status.ProyectoID))
                Statement.AppendFormat("'{0}',", SqlText(Status.Licencia))
                Statement.AppendFormat("'{0}',", SqlText(Status.SystemID))
                Statement.AppendFormat("'{0}',", SqlText(Status.Sistema))
                ' The estado column is always written as the fixed value 'Terminado'.
                Statement.AppendFormat("'{0}','Terminado'", SqlText(Status.Mensaje))
                Statement.Append(")")
                Return PROCNASA.DataAccess.SqlHelper.ExecuteNonQuery(Statement.ToString, PROCNASA.GLOBAL.CONFIG_CORP.DbMinetraConnectionString)
            Catch ex As Exception
                Throw New Exception(String.Format("Error al guardar en la bitacora de sincronizacion de datos: {0}", ex.Message))
            End Try
        End Function

    End Class
End Namespace
