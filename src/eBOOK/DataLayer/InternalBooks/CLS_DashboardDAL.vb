' Reads and writes dashboard configuration records for the book named by BookName, mapping between
' DataRow objects and CLS_DashboardInfo. Most operations first resolve the book's physical header
' table at run time and then build SQL text against it, executed through SqlHelper with the
' instance's connection string. The Id overload of GetEntityObject and FindBy pass each row
' through the DataRow overload, so column-to-property mapping lives in one place. Insert runs
' ValidationsOK before handing a field list to the book helper, while Update sends the same list
' plus the Id without that check.
Imports System.Text
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.InternalBooks
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer
Namespace eBOOK.DataLayer.InternalBooks
Public Class CLS_DashboardDAL
    ''' <summary>
    ''' Logical book name handed to the header-table lookups; the actual table name is resolved from
    ''' it on each call rather than stored here.
    ''' </summary>
    Public Const BookName As String = "eDashboard_Sist"
    Property ConnectionString As String

    Sub New()
        ' When the global configuration is missing or its system connection string is empty, the
        ' property stays Nothing and every later query receives that value.
        If LORVAVEX.PROCNASA.GLOBAL.CONFIG IsNot Nothing AndAlso Not String.IsNullOrEmpty(LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString) Then
            ' Writes the auto-property's backing field directly, so the property and
            ' _ConnectionString always hold the same value.
            _ConnectionString = LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString
        End If
    End Sub

    Sub New(ConnectionString As String)
        _ConnectionString = ConnectionString
    End Sub

    ''' <summary>
    ''' Returns Nothing, not an empty object, when the lookup yields no table name or no row matches
    ''' the Id.
    ''' </summary>
    Public Function GetEntityObject(Id As Long) As CLS_DashboardInfo
        Dim entObject As CLS_DashboardInfo = Nothing
        Try
            Dim HeaderTable = Functions.GetHeaderTableName(BookName, _ConnectionString)

            If Not String.IsNullOrEmpty(HeaderTable) Then
                ' Id is a Long, so it is formatted straight into the SQL text as a number.
                Dim dt As DataTable = LORVAVEX.PROCNASA.DataAccess.SqlHelper.ExecuteDatatable(String.Format("SELECT * FROM {0} WHERE {1}={2}",
                                                                                                        HeaderTable, _
                                                                                                        CLS_DashboardInfo.FldId,
                                                                                                        Id), _ConnectionString)
                If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
                    ' Only the first row is mapped; any further rows with the same Id are ignored.
                    Dim row As DataRow = dt.Rows(0)
                    entObject = GetEntityObject(row)
                End If
            End If
        Catch ex As Exception
            Console.WriteLine(String.Format("Error {0}", ex.Message))
            Throw ex
        End Try
        Return entObject
    End Function

    ''' <summary>
    ''' Builds a new entity from one row; a Nothing row throws instead of returning an empty object.
    ''' </summary>
    Public Function GetEntityObject(Row As DataRow) As CLS_DashboardInfo
        Try
            Dim entObject As New CLS_DashboardInfo
            If Row IsNot Nothing Then
                With entObject
                    ' Id, UpdateByChk, DashboardType and ReloadInterval are guarded against
                    ' DBNull, so a null column leaves the property at the default set by
                    ' CLS_DashboardInfo's constructor.
                    If Not IsDBNull(Row(CLS_DashboardInfo.FldId)) Then
                        .Id = Row(CLS_DashboardInfo.FldId)
                    End If
                    ' Text columns are not guarded: a DBNull value converts to an empty string
                    ' through ToString before trimming.
                    .Description = Row(CLS_DashboardInfo.FldDescription).ToString.Trim
                    .Name = Row(CLS_DashboardInfo.FldDashboardName).ToString.Trim
                    .XMLContent = Row(CLS_DashboardInfo.FldXMLContent).ToString.Trim
                    .XMLName = Row(CLS_DashboardInfo.FldXMLName).ToString.Trim()
                    If Not IsDBNull(Row(CLS_DashboardInfo.FldUpdateByChk)) Then
                        .UpdateByChk = Row(CLS_DashboardInfo.FldUpdateByChk)
                    End If
                    If Not IsDBNull(Row(CLS_DashboardInfo.FldDashboardType)) Then
                        .DashboardType = Row(CLS_DashboardInfo.FldDashboardType)
                    End If

                    If Not IsDBNull(Row(CLS_DashboardInfo.FldReloadInterval)) Then
                        .ReloadInterval = Row(CLS_DashboardInfo.FldReloadInterval)
                    End If
                End With
            Else
                Throw New Exception("GetEntityObject: El DataRow viene NOTHING")
            End If
            Return entObject
        Catch ex As Exception
            Console.WriteLine(String.Format("Error {0}", ex.Message))
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Fails through ValidationsOK with an exception when the name is blank or already stored; Id
    ''' is not sent, only the descriptive columns.
    ''' </summary>
    Public Function Insert(DashboardCfgInfo As CLS_DashboardInfo) As Integer
        Try
            If ValidationsOK(DashboardCfgInfo) Then
                Dim Prms As New List(Of CLS_FieldValues)
                With DashboardCfgInfo
                    Prms.Add(New CLS_FieldValues(CLS_DashboardInfo.FldDescription, .Description, FieldType.Texto))
                    Prms.Add(New CLS_FieldValues(CLS_DashboardInfo.FldDashboardName, .Name, FieldType.Texto))
                    Prms.Add(New CLS_FieldValues(CLS_DashboardInfo.FldXMLContent, .XMLContent, FieldType.Texto))
                    Prms.Add(New CLS_FieldValues(CLS_DashboardInfo.FldXMLName, .XMLName, FieldType.Texto))
                    ' The Boolean is stored as 1 or 0 and the dashboard type as its integer value,
                    ' because both go in as numeric fields.
                    Prms.Add(New CLS_FieldValues(CLS_DashboardInfo.FldUpdateByChk, If(.UpdateByChk, 1, 0), FieldType.Numero))
                    Prms.Add(New CLS_FieldValues(CLS_DashboardInfo.FldDashboardType, CInt(.DashboardType), FieldType.Numero))
                    Prms.Add(New CLS_FieldValues(CLS_DashboardInfo.FldReloadInterval, .ReloadInterval, FieldType.Numero))
                End With
                ' Returns whatever InsertinBook returns; the Nothing argument is passed in the
                ' same position in Update.
                Return Functions.InsertinBook(BookName, Prms, Nothing, ConnectionString)
            End If
        Catch ex As Exception
            Console.WriteLine(String.Format("Error al Insertar el eDashboard COMPLETO!!! ): {0}", ex.Message))
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Unlike the other methods, failures are swallowed here: the error is written to the console
    ''' and -1 comes back, so callers must test the result.
    ''' </summary>
    Public Function Update(DashboardCfgInfo As CLS_DashboardInfo) As Long
        Try
            Dim Prms As New List(Of CLS_FieldValues)
            With DashboardCfgInfo
                ' Id appears both as a field and as the key argument below, so the row is matched
                ' by the object's current Id.
                Prms.Add(New CLS_FieldValues(CLS_DashboardInfo.FldId, .Id, FieldType.Numero))
                Prms.Add(New CLS_FieldValues(CLS_DashboardInfo.FldDescription, .Description, FieldType.Texto))
                Prms.Add(New CLS_FieldValues(CLS_DashboardInfo.FldDashboardName, .Name, FieldType.Texto))
                Prms.Add(New CLS_FieldValues(CLS_DashboardInfo.FldXMLContent, .XMLContent, FieldType.Texto))
                Prms.Add(New CLS_FieldValues(CLS_DashboardInfo.FldXMLName, .XMLName, FieldType.Texto))
                Prms.Add(New CLS_FieldValues(CLS_DashboardInfo.FldUpdateByChk, If(.UpdateByChk, 1, 0), FieldType.Numero))
                Prms.Add(New CLS_FieldValues(CLS_DashboardInfo.FldDashboardType, CInt(.DashboardType), FieldType.Numero))
                Prms.Add(New CLS_FieldValues(CLS_DashboardInfo.FldReloadInterval, .ReloadInterval, FieldType.Numero))
                Return Functions.UpdateinBook(BookName, Prms, Nothing, .Id, _ConnectionString)
            End With
        Catch ex As Exception
            Console.WriteLine(String.Format("Error {0}", ex.Message))
            Return -1
        End Try
    End Function

    ''' <summary>
    ''' Resolves the table through CLS_MAESTRA instead of Functions, and has no Try block, so lookup
    ''' or SQL errors reach the caller unchanged.
    ''' </summary>
    Public Function Delete(Id As Integer) As Boolean
        Dim HfO As New CLS_MAESTRA With {.ConnectionString = ConnectionString}
        Dim HeaderTable = HfO.GetHeaderTableName(BookName)

        If Not String.IsNullOrEmpty(HeaderTable) Then
            ' The key column is written literally here instead of coming from
            ' CLS_DashboardInfo.FldId.
            Dim Sql As String = String.Format("DELETE FROM {0} WHERE idDashboard={1}", HeaderTable, Id)
            LORVAVEX.PROCNASA.DataAccess.SqlHelper.ExecuteNonQuery(Sql, ConnectionString)
        Else
            Throw New Exception(String.Format("No se puede borrar registro de tabla perteneciente al Libro {0}", BookName))
        End If
        ' True only means no exception occurred; it does not report whether any row was deleted.
        Return True
    End Function

    ''' <summary>
    ''' Builds an AND-joined equality filter from only those fields that differ from a freshly
    ''' constructed CLS_DashboardInfo, so default-valued fields act as wildcards.
    ''' </summary>
    Public Function FindBy(DashboardCfgInfo As CLS_DashboardInfo) As List(Of CLS_DashboardInfo)
        Dim listaEntidades As List(Of CLS_DashboardInfo) = Nothing
        Try
            If DashboardCfgInfo IsNot Nothing Then
                Dim HeaderTable = Functions.GetHeaderTableName(BookName, _ConnectionString)
                If Not String.IsNullOrEmpty(HeaderTable) Then
                    ' Anterior supplies the default values; a field is filtered only when its
                    ' trimmed, upper-cased value differs from this default.
                    Dim Anterior As New CLS_DashboardInfo
                    Dim sb = New StringBuilder()
                    With DashboardCfgInfo
                        ' The comparison ignores case and surrounding spaces, but the SQL receives
                        ' the escaped value as given, untrimmed.
                        If .Description.Trim.ToUpper <> Anterior.Description.Trim.ToUpper Then
                            ' Each clause checks whether text already exists so that AND is
                            ' written only between clauses.
                            If sb.ToString.Trim <> String.Empty Then sb.Append(" AND ")
                            sb.Append(String.Format("{0} ='{1}'", CLS_DashboardInfo.FldDescription, LORVAVEX.PROCNASA.Funciones.sqlEscape(.Description)))
                        End If
                        If .Id <> Anterior.Id Then
                            If sb.ToString.Trim <> String.Empty Then sb.Append(" AND ")
                            sb.Append(String.Format("{0}={1}", CLS_DashboardInfo.FldId, .Id))
                        End If
                        If .Name.Trim.ToUpper <> Anterior.Name.Trim.ToUpper Then
                            If sb.ToString.Trim <> String.Empty Then sb.Append(" AND ")
                            sb.Append(String.Format("{0} ='{1}'", CLS_DashboardInfo.FldDashboardName, LORVAVEX.PROCNASA.Funciones.sqlEscape(.Name)))
                        End If
                        If .XMLContent.Trim.ToUpper <> Anterior.XMLContent.Trim.ToUpper Then
                            If sb.ToString.Trim <> String.Empty Then sb.Append(" AND ")
                            sb.Append(String.Format("{0} ='{1}'", CLS_DashboardInfo.FldXMLContent, LORVAVEX.PROCNASA.Funciones.sqlEscape(.XMLContent)))
                        End If
                        If .XMLName.Trim.ToUpper <> Anterior.XMLName.Trim.ToUpper Then
                            If sb.ToString.Trim <> String.Empty Then sb.Append(" AND ")
                            sb.Append(String.Format("{0} ='{1}'", CLS_DashboardInfo.FldXMLName, LORVAVEX.PROCNASA.Funciones.sqlEscape(.XMLName)))
                        End If
                    End With
                    If sb.ToString.Trim <> String.Empty Then
                        sb.Append(" AND ")
                    End If
                    ' The positive-Id condition is always added, so with no other differences the
                    ' query becomes WHERE FldId>0 and returns every such row; with only Name set
                    ' to Sales it becomes FldDashboardName ='Sales' AND FldId>0.
                    sb.Append(String.Format(" {0}>0 ", CLS_DashboardInfo.FldId))

                    Dim dt As DataTable = LORVAVEX.PROCNASA.DataAccess.SqlHelper.ExecuteDatatable(String.Format("SELECT * FROM {0} WHERE {1}",
                                                                                                    HeaderTable, sb.ToString), _ConnectionString)
                    ' No matching rows leaves the result as Nothing rather than an empty list.
                    If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
                        Dim lst As New List(Of CLS_DashboardInfo)
                        For Each row As DataRow In dt.Rows
                            lst.Add(GetEntityObject(row))
                        Next
                        listaEntidades = lst
                    End If
                Else
                    Throw New Exception(String.Format("No se puede consultar tabla perteneciente al Libro {0}", BookName))
                End If
            Else
                Throw New Exception("No se puede realizar la busqueda. Parametro Nulo")
            End If

        Catch ex As Exception
            Dim message As String = String.Format("BuscarConfiguracionesDB  |  Error al buscar la Configuración!!! ): {0}", ex.Message)
            Console.WriteLine(message)
            ' A new exception carrying only the message is thrown, so the original exception type
            ' is not passed on.
            Throw New Exception(message)
        End Try

        Return listaEntidades
    End Function

    ''' <summary>
    ''' Returns just the Id and name columns of every row in the header table, with no filter.
    ''' </summary>
    Public Function GetSimpleHelpTable() As DataTable
        Try
            Dim HeaderTable = Functions.GetHeaderTableName(BookName, _ConnectionString)

            If Not String.IsNullOrEmpty(HeaderTable) Then
                Dim qry As String = String.Format("SELECT {0},{1} FROM {2}", CLS_DashboardInfo.FldId,
                                                  CLS_DashboardInfo.FldDashboardName,
                                                  HeaderTable)
                Return LORVAVEX.PROCNASA.DataAccess.SqlHelper.ExecuteDatatable(qry, _ConnectionString)
            Else
                Throw New Exception(String.Format("No se puede consultar tabla perteneciente a la Tabla {0}", BookName))
            End If
        Catch ex As Exception
            Dim message As String = String.Format("GetSimpleHeloTable [DashboardCfg]  |  Error al buscar la Tabla: {0}", ex.Message)
            Console.WriteLine(message)
            Throw New Exception(message)
        End Try
    End Function

    Public Function GetSimpleTable() As DataTable
        Dim HeaderTable = Functions.GetHeaderTableName(BookName, _ConnectionString)
        Dim dt As DataTable
        ' Uses IsNullOrWhiteSpace, so a table name made only of spaces also throws here, unlike
        ' the other lookups.
        If Not String.IsNullOrWhiteSpace(HeaderTable) Then
            Dim qry As String = String.Format("SELECT * FROM {0}", HeaderTable)
            dt = LORVAVEX.PROCNASA.DataAccess.SqlHelper.ExecuteDatatable(qry, _ConnectionString)
        Else
            Throw New Exception(String.Format("No se puede consultar tabla perteneciente a la Tabla {0}", BookName))
        End If
        Return dt
    End Function

    ''' <summary>
    ''' Gives the highest Id stored under the given name; ISNULL turns a missing name into 0.
    ''' </summary>
    Public Function GetId(DashboardName As String) As Integer
        Try
            Dim HeaderTable = Functions.GetHeaderTableName(BookName, _ConnectionString)

            ' When the lookup returns no table name, execution leaves the Try and the function
            ' returns Integer's default 0.
            If Not String.IsNullOrEmpty(HeaderTable) Then
                Dim sb As New StringBuilder
                sb.AppendLine(String.Format("SELECT ISNULL(MAX({0}), 0)", CLS_DashboardInfo.FldId))
                sb.AppendLine(String.Format("FROM {0} WHERE {1}='{2}'", HeaderTable, CLS_DashboardInfo.FldDashboardName, LORVAVEX.PROCNASA.Funciones.sqlEscape(DashboardName)))
                Return CInt(LORVAVEX.PROCNASA.DataAccess.SqlHelper.ExecuteScalar(sb.ToString, ConnectionString))
            End If
        Catch ex As Exception
            Dim message As String = String.Format("GetId [Dashboard]  |  Error al buscar el Dashboard!!! ): {0}", ex.Message)
            Console.WriteLine(message)
            Throw New Exception(message)
        End Try
    End Function

    Private Function ValidationsOK(DashboardInfo As CLS_DashboardInfo) As Boolean
        With DashboardInfo
            ' A blank or space-only name is rejected before any database access.
            If .Name.Trim = String.Empty Then Throw New Exception("Debe Ingresar el Nombre del Dashboard")

            ' Queries a literally named table instead of the resolved header table, and raises the
            ' duplicate error only when the count equals exactly 1.
            If CInt(LORVAVEX.PROCNASA.DataAccess.SqlHelper.ExecuteScalar(String.Format("SELECT Count(*) FROM INT_DashboardsCfgHdr WHERE [NAME]='{0}'", LORVAVEX.PROCNASA.Funciones.sqlEscape(.Name)), ConnectionString)) = 1 Then
                Throw New Exception(String.Format("La Dashboard {0} ya existe. No se puede volver a registrarla.", .Name.Trim))
            End If

        End With
        ' Returns True on every path that does not throw, so Insert's check depends on the
        ' exceptions above.
        Return True
    End Function

End Class
End Namespace
