' Reads and writes semaphore configuration records that live in the header table of the internal
' book named by BookName. Every query method first asks CLS_MAESTRA for that table's name using
' the current ConnectionString, then builds SQL text against it. Rows come back through
' GetEntityObject(DataRow), the single place that maps columns onto CLS_SemaphoreConfigInfo
' properties. Insert and Update build a matching column list and pass it to the shared book
' routines in Functions. ConnectionString must be set before any call, either by the constructor
' from global configuration or by the caller afterwards.
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.InternalBooks
Imports LORVAVEX.MINETRA.CoreFoundation.Common
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer

Namespace eBOOK.DataLayer.InternalBooks

    Public Class CLS_SemaphoreConfigDAL

        ''' <summary>
        ''' Internal book name shared by every method; CLS_MAESTRA resolves it to the physical
        ''' header table on each call, and InsertinBook and UpdateinBook receive it directly.
        ''' </summary>
        Public Const BookName As String = "iSemaphoreConfig"

        ''' <summary>
        ''' Passed unchanged to CLS_MAESTRA, SqlHelper and the Functions routines, so every
        ''' operation of one instance targets the same database.
        ''' </summary>
        Public Property ConnectionString As String

        ''' <summary>
        ''' Copies the system connection string only when global configuration exists and holds a
        ''' non-empty value; otherwise ConnectionString stays Nothing until the caller assigns it.
        ''' </summary>
        Public Sub New()
            If PROCNASA.[GLOBAL].CONFIG IsNot Nothing AndAlso Not String.IsNullOrEmpty(PROCNASA.[GLOBAL].CONFIG.SystemConnectionString) Then
                Me.ConnectionString = PROCNASA.[GLOBAL].CONFIG.SystemConnectionString
            End If
        End Sub

        ''' <summary>
        ''' Returns the mapped row whose id equals Id, or Nothing when no row matches; rows are not
        ''' filtered by HEADER_ERROR here, unlike FindBy and GetSimpleReport.
        ''' </summary>
        Public Function GetEntityObject(Id As Integer) As CLS_SemaphoreConfigInfo
            Dim Result As CLS_SemaphoreConfigInfo = Nothing
            Try
                Dim HeaderTable = New CLS_MAESTRA With {
                    .ConnectionString = ConnectionString
                }.GetHeaderTableName(BookName)
                If Not String.IsNullOrEmpty(HeaderTable) Then

                    ' Id is an Integer, so it is formatted straight into the SQL without quotes;
                    ' for Id 7 the clause reads "WHERE id = 7".
                    Dim dtDatos As DataTable = PROCNASA.DataAccess.SqlHelper.ExecuteDatatable(String.Format("SELECT * FROM {0} WHERE id = {1}", HeaderTable, Id), ConnectionString)
                    If dtDatos IsNot Nothing AndAlso dtDatos.Rows.Count > 0 Then
                        Result = GetEntityObject(dtDatos.Rows(0))
                    End If
                Else
                    ' This throw sits inside the Try, so the caller receives it rewrapped, e.g.
                    ' "Error al obtener la Configuración del Semáforo: No se ha encontrado la
                    ' tabla del libro interno iSemaphoreConfig".
                    Throw New Exception(String.Format("No se ha encontrado la tabla del libro interno {0}", BookName))
                End If
            Catch Ex As Exception
                Dim msg As String = String.Format("Error al obtener la Configuración del Semáforo: {0}", Ex.Message)
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try
            Return Result
        End Function

        ''' <summary>
        ''' Same lookup as the Id overload but keyed on the scode column; a Nothing code becomes an
        ''' empty string before escaping, and only the first returned row is mapped if several share
        ''' the code.
        ''' </summary>
        Public Function GetEntityObject(Code As String) As CLS_SemaphoreConfigInfo
            Dim Result As CLS_SemaphoreConfigInfo = Nothing
            Try
                Dim HeaderTable = New CLS_MAESTRA With {
                    .ConnectionString = ConnectionString
                }.GetHeaderTableName(BookName)
                If Not String.IsNullOrEmpty(HeaderTable) Then

                    Dim dtDatos As DataTable = PROCNASA.DataAccess.SqlHelper.ExecuteDatatable(String.Format("SELECT * FROM {0} WHERE {1} = '{2}'", HeaderTable, "scode", PROCNASA.Funciones.sqlEscape(If(Code, String.Empty))), ConnectionString)
                    If dtDatos IsNot Nothing AndAlso dtDatos.Rows.Count > 0 Then
                        Result = GetEntityObject(dtDatos.Rows(0))
                    End If
                Else
                    Throw New Exception(String.Format("No se ha encontrado la tabla del libro interno {0}", BookName))
                End If
            Catch Ex As Exception
                Dim msg As String = String.Format("Error al obtener la Configuración del Semáforo: {0}", Ex.Message)
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try
            Return Result
        End Function

        ''' <summary>
        ''' Central mapper used by both lookups and by FindBy. Nullable numeric, description and
        ''' flag columns are assigned only when not DBNull, so those properties keep whatever
        ''' default CLS_SemaphoreConfigInfo gives them.
        ''' </summary>
        Public Function GetEntityObject(Row As DataRow) As CLS_SemaphoreConfigInfo
            Try
                If Row IsNot Nothing Then
                    Dim item As New CLS_SemaphoreConfigInfo
                    With item
                        ' A DBNull id leaves Id at its default instead of failing in CInt.
                        If Not IsDBNull(Row("id")) Then .Id = CInt(Row("id"))
                        ' scode, sname and sdescripcion are read with ToString and Trim without a
                        ' DBNull check; a DBNull value yields an empty string, and surrounding
                        ' spaces are removed, so " S1 " becomes "S1".
                        .Code = Row("scode").ToString.Trim
                        .Name = Row("sname").ToString.Trim
                        .Description = Row("sdescripcion").ToString.Trim
                        If Not IsDBNull(Row("id_programacion")) Then .ScheduleId = CInt(Row("id_programacion"))
                        If Not IsDBNull(Row(ModEnums.MasterFieldName.masterInternalID_5)) Then .WorkspaceId = CInt(Row(ModEnums.MasterFieldName.masterInternalID_5))
                        If Not IsDBNull(Row(ModEnums.MasterFieldName.masterInternalID_6)) Then .YellowFilterId = CInt(Row(ModEnums.MasterFieldName.masterInternalID_6))
                        If Not IsDBNull(Row(ModEnums.MasterFieldName.masterInternalID_7)) Then .GreenFilterId = CInt(Row(ModEnums.MasterFieldName.masterInternalID_7))
                        If Not IsDBNull(Row(ModEnums.MasterFieldName.masterInternalID_8)) Then .RedFilterId = CInt(Row(ModEnums.MasterFieldName.masterInternalID_8))
                        If Not IsDBNull(Row("id_informe_verde")) Then .ReportGreenId = CInt(Row("id_informe_verde"))
                        If Not IsDBNull(Row("id_informe_amarillo")) Then .ReportYellowId = CInt(Row("id_informe_amarillo"))
                        If Not IsDBNull(Row("id_informe_rojo")) Then .ReportRedId = CInt(Row("id_informe_rojo"))
                        If Not IsDBNull(Row("id_informe_semaforo_principal")) Then .PrincipalReportId = CInt(Row("id_informe_semaforo_principal"))
                        ' The three colour descriptions use CStr and are not trimmed, so stored
                        ' spacing is kept as is, unlike the three text columns above.
                        If Not IsDBNull(Row("sdescripcion_verde")) Then .DescriptionGreen = CStr(Row("sdescripcion_verde"))
                        If Not IsDBNull(Row("sdescripcion_rojo")) Then .DescriptionRed = CStr(Row("sdescripcion_rojo"))
                        If Not IsDBNull(Row("sdescripcion_amarillo")) Then .DescriptionYellow = CStr(Row("sdescripcion_amarillo"))
                        ' busar_agenda is stored as a number by Insert and Update (1 or 0); CBool
                        ' maps any non-zero value to True.
                        If Not IsDBNull(Row("busar_agenda")) Then .UsarAgenda = CBool(Row("busar_agenda"))
                    End With
                    Return item
                Else
                    ' A missing row is reported through the same wrapping path, so callers see it
                    ' with the "Error al recuperar" prefix.
                    Throw New Exception("EL objeto DataRow no ha sido establecido")
                End If
            Catch ex As Exception
                Dim msg As String = String.Format("Error al recuperar la Configuración del Semáforo: {0}", ex.Message)
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try
        End Function

        ''' <summary>
        ''' Unlike the other lookups this method has no Try block, so errors from table lookup, the
        ''' query or the CInt conversion reach the caller unwrapped.
        ''' </summary>
        Public Function GetId(Code As String) As Integer
            Dim Result As Integer
            Dim HeaderTable = New CLS_MAESTRA With {
                    .ConnectionString = ConnectionString
                }.GetHeaderTableName(BookName)
            If Not String.IsNullOrEmpty(HeaderTable) Then
                ' Takes the first column of the first result row and converts it with CInt; Code
                ' is escaped and quoted the same way as in GetEntityObject(Code).
                Result = CInt(PROCNASA.DataAccess.SqlHelper.ExecuteScalar(String.Format("SELECT id FROM {0} WHERE {1}='{2}'", HeaderTable, "scode", PROCNASA.Funciones.sqlEscape(If(Code, String.Empty))), ConnectionString))
            Else
                Throw New Exception(String.Format("No se ha encontrado la tabla del libro interno {0}", BookName))
            End If

            Return Result
        End Function

        ''' <summary>
        ''' Id is not sent, so the book routine decides the new row's key; the method returns
        ''' whatever InsertinBook returns. A null argument is rejected inside the Try and therefore
        ''' surfaces with the "Error al insertar" prefix.
        ''' </summary>
        Public Function Insert(Additional As CLS_SemaphoreConfigInfo) As Integer
            Try
                If Additional IsNot Nothing Then
                    With Additional
                        Dim lista As New List(Of CLS_FieldValues)
                        ' scode is the only entry typed Clave; every other column is typed Texto
                        ' or Numero, which tells the book routine how to treat each value.
                        lista.Add(New CLS_FieldValues("scode", .Code, ModEnums.FieldType.Clave))
                        lista.Add(New CLS_FieldValues("sdescripcion", .Description, ModEnums.FieldType.Texto))
                        lista.Add(New CLS_FieldValues("sname", .Name, ModEnums.FieldType.Texto))
                        ' Numeric properties are turned into strings with CStr before being
                        ' listed, e.g. ScheduleId 12 becomes "12", because each entry carries its
                        ' value as text plus a type marker.
                        lista.Add(New CLS_FieldValues("id_programacion", CStr(.ScheduleId), ModEnums.FieldType.Numero))
                        lista.Add(New CLS_FieldValues(ModEnums.MasterFieldName.masterInternalID_5, CStr(.WorkspaceId), ModEnums.FieldType.Numero))
                        lista.Add(New CLS_FieldValues(ModEnums.MasterFieldName.masterInternalID_6, CStr(.YellowFilterId), ModEnums.FieldType.Numero))
                        lista.Add(New CLS_FieldValues(ModEnums.MasterFieldName.masterInternalID_7, CStr(.GreenFilterId), ModEnums.FieldType.Numero))
                        lista.Add(New CLS_FieldValues(ModEnums.MasterFieldName.masterInternalID_8, CStr(.RedFilterId), ModEnums.FieldType.Numero))
                        lista.Add(New CLS_FieldValues("id_informe_verde", CStr(.ReportGreenId), ModEnums.FieldType.Numero))
                        lista.Add(New CLS_FieldValues("id_informe_amarillo", CStr(.ReportYellowId), ModEnums.FieldType.Numero))
                        lista.Add(New CLS_FieldValues("id_informe_rojo", CStr(.ReportRedId), ModEnums.FieldType.Numero))
                        lista.Add(New CLS_FieldValues("id_informe_semaforo_principal", CStr(.PrincipalReportId), ModEnums.FieldType.Numero))
                        lista.Add(New CLS_FieldValues("sdescripcion_verde", .DescriptionGreen, ModEnums.FieldType.Texto))
                        lista.Add(New CLS_FieldValues("sdescripcion_rojo", .DescriptionRed, ModEnums.FieldType.Texto))
                        lista.Add(New CLS_FieldValues("sdescripcion_amarillo", .DescriptionYellow, ModEnums.FieldType.Texto))
                        ' The Boolean flag is stored as "1" for True and "0" for False, matching
                        ' how GetEntityObject(DataRow) reads it back with CBool.
                        lista.Add(New CLS_FieldValues("busar_agenda", CStr(IIf(.UsarAgenda, 1, 0)), ModEnums.FieldType.Numero))
                        Return Functions.InsertinBook(BookName, lista, Nothing, ConnectionString)
                    End With
                Else
                    Throw New Exception("No se permite un objeto nulo")
                End If
            Catch ex As Exception
                Dim msg As String = String.Format("Error al insertar la Configuración del Semáforo: {0}", ex.Message)
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try
        End Function

        ''' <summary>
        ''' Sends the same columns as Insert plus id as the first entry, and also passes .Id
        ''' separately to UpdateinBook to identify the row; the return value comes straight from
        ''' UpdateinBook.
        ''' </summary>
        Public Function Update(Additional As CLS_SemaphoreConfigInfo) As Integer
            Try
                If Additional IsNot Nothing Then
                    With Additional
                        Dim lista As New List(Of CLS_FieldValues)
                        lista.Add(New CLS_FieldValues("id", CStr(.Id), ModEnums.FieldType.Numero))
                        lista.Add(New CLS_FieldValues("scode", .Code, ModEnums.FieldType.Clave))
                        lista.Add(New CLS_FieldValues("sdescripcion", .Description, ModEnums.FieldType.Texto))
                        lista.Add(New CLS_FieldValues("sname", .Name, ModEnums.FieldType.Texto))
                        lista.Add(New CLS_FieldValues("id_programacion", CStr(.ScheduleId), ModEnums.FieldType.Numero))
                        lista.Add(New CLS_FieldValues(ModEnums.MasterFieldName.masterInternalID_5, CStr(.WorkspaceId), ModEnums.FieldType.Numero))
                        lista.Add(New CLS_FieldValues(ModEnums.MasterFieldName.masterInternalID_6, CStr(.YellowFilterId), ModEnums.FieldType.Numero))
                        lista.Add(New CLS_FieldValues(ModEnums.MasterFieldName.masterInternalID_7, CStr(.GreenFilterId), ModEnums.FieldType.Numero))
                        lista.Add(New CLS_FieldValues(ModEnums.MasterFieldName.masterInternalID_8, CStr(.RedFilterId), ModEnums.FieldType.Numero))
                        lista.Add(New CLS_FieldValues("id_informe_verde", CStr(.ReportGreenId), ModEnums.FieldType.Numero))
                        lista.Add(New CLS_FieldValues("id_informe_amarillo", CStr(.ReportYellowId), ModEnums.FieldType.Numero))
                        lista.Add(New CLS_FieldValues("id_informe_rojo", CStr(.ReportRedId), ModEnums.FieldType.Numero))
                        lista.Add(New CLS_FieldValues("id_informe_semaforo_principal", CStr(.PrincipalReportId), ModEnums.FieldType.Numero))
                        lista.Add(New CLS_FieldValues("sdescripcion_verde", .DescriptionGreen, ModEnums.FieldType.Texto))
                        lista.Add(New CLS_FieldValues("sdescripcion_rojo", .DescriptionRed, ModEnums.FieldType.Texto))
                        lista.Add(New CLS_FieldValues("sdescripcion_amarillo", .DescriptionYellow, ModEnums.FieldType.Texto))
                        lista.Add(New CLS_FieldValues("busar_agenda", CStr(IIf(.UsarAgenda, 1, 0)), ModEnums.FieldType.Numero))
                        Return Functions.UpdateinBook(BookName, lista, Nothing, .Id, ConnectionString)
                    End With
                Else
                    Throw New Exception("No se permite un objeto nulo")
                End If
            Catch ex As Exception
                Dim msg As String = String.Format("Error al actualizar la Configuración del Semáforo: {0}", ex.Message)
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try
        End Function

        Public Function Delete(ConfigurationID As Integer) As Integer
            Dim Result As Integer
            Dim HeaderTable = New CLS_MAESTRA With {
                    .ConnectionString = ConnectionString
                }.GetHeaderTableName(BookName)
            If Not String.IsNullOrEmpty(HeaderTable) Then
                Result = CInt(PROCNASA.DataAccess.SqlHelper.ExecuteScalar(String.Format("DELETE FROM {0} WHERE {1}={2}; SELECT @@ROWCOUNT", HeaderTable, "id", ConfigurationID), ConnectionString))
            End If
            Return Result
        End Function

        ''' <summary>
        ''' Builds a filter from every property that differs from a freshly constructed
        ''' CLS_SemaphoreConfigInfo, so unset properties impose no condition and a property
        ''' deliberately set to its default value cannot be searched for. Errors are not wrapped
        ''' here.
        ''' </summary>
        Public Function FindBy(SemaphoreConfig As CLS_SemaphoreConfigInfo) As List(Of CLS_SemaphoreConfigInfo)
            If SemaphoreConfig Is Nothing Then Throw New Exception("El objeto {Configuración del Semáforo} no ha definido")
            ' Rows flagged with HEADER_ERROR other than 0 are always excluded; every matched
            ' property is appended with AND, so all given criteria must hold together.
            Dim where As String = "HEADER_ERROR=0"
            Dim defaults As New CLS_SemaphoreConfigInfo
            With SemaphoreConfig
                ' Text properties are compared case-insensitively against the defaults. For
                ' example, Code "S1" and Id 5, with everything else left at its default, yield
                ' "HEADER_ERROR=0 AND scode='S1' AND id=5".
                If String.Compare(.Code, defaults.Code, True) <> 0 Then
                    where = String.Concat(where, String.Format(" AND {0}='{1}'", "scode", PROCNASA.Funciones.sqlEscape(SemaphoreConfig.Code)))
                End If
                If String.Compare(.Description, defaults.Description, True) <> 0 Then
                    where = String.Concat(where, String.Format(" AND {0}='{1}'", "sdescripcion", PROCNASA.Funciones.sqlEscape(SemaphoreConfig.Description)))
                End If
                If .GreenFilterId <> defaults.GreenFilterId Then
                    where = String.Concat(where, String.Format(" AND {0}={1}", ModEnums.MasterFieldName.masterInternalID_7, SemaphoreConfig.GreenFilterId))
                End If
                If .YellowFilterId <> defaults.YellowFilterId Then
                    where = String.Concat(where, String.Format(" AND {0}={1}", ModEnums.MasterFieldName.masterInternalID_6, SemaphoreConfig.YellowFilterId))
                End If
                If .RedFilterId <> defaults.RedFilterId Then
                    where = String.Concat(where, String.Format(" AND {0}={1}", ModEnums.MasterFieldName.masterInternalID_8, SemaphoreConfig.RedFilterId))
                End If
                If .Id <> defaults.Id Then
                    where = String.Concat(where, String.Format(" AND {0}={1}", "id", SemaphoreConfig.Id))
                End If
                If String.Compare(.Name, defaults.Name, True) <> 0 Then
                    where = String.Concat(where, String.Format(" AND {0}='{1}'", "sname", PROCNASA.Funciones.sqlEscape(SemaphoreConfig.Name)))
                End If
                If .WorkspaceId <> defaults.WorkspaceId Then
                    ' From here on, numeric criteria are written inside quotes, e.g.
                    ' masterInternalID_5 = '3', whereas the three filter ids and id above are
                    ' written unquoted.
                    where = String.Concat(where, String.Format(" AND {0}='{1}'", ModEnums.MasterFieldName.masterInternalID_5, SemaphoreConfig.WorkspaceId))
                End If
                If .ScheduleId <> defaults.ScheduleId Then
                    where = String.Concat(where, String.Format(" AND {0}='{1}'", "id_programacion", SemaphoreConfig.ScheduleId))
                End If
                If .ReportGreenId <> defaults.ReportGreenId Then
                    where = String.Concat(where, String.Format(" AND {0}='{1}'", "id_informe_verde", SemaphoreConfig.ReportGreenId))
                End If
                If .ReportRedId <> defaults.ReportRedId Then
                    where = String.Concat(where, String.Format(" AND {0}='{1}'", "id_informe_rojo", SemaphoreConfig.ReportRedId))
                End If
                If .ReportYellowId <> defaults.ReportYellowId Then
                    where = String.Concat(where, String.Format(" AND {0}='{1}'", "id_informe_amarillo", SemaphoreConfig.ReportYellowId))
                End If
                If .PrincipalReportId <> defaults.PrincipalReportId Then
                    where = String.Concat(where, String.Format(" AND {0}='{1}'", "id_informe_semaforo_principal", SemaphoreConfig.PrincipalReportId))
                End If
                If String.Compare(.DescriptionGreen, defaults.DescriptionGreen, True) <> 0 Then
                    where = String.Concat(where, String.Format(" AND {0}='{1}'", "sdescripcion_verde", PROCNASA.Funciones.sqlEscape(SemaphoreConfig.DescriptionGreen)))
                End If
                If String.Compare(.DescriptionRed, defaults.DescriptionRed, True) <> 0 Then
                    where = String.Concat(where, String.Format(" AND {0}='{1}'", "sdescripcion_rojo", PROCNASA.Funciones.sqlEscape(SemaphoreConfig.DescriptionRed)))
                End If
                If String.Compare(.DescriptionYellow, defaults.DescriptionYellow, True) <> 0 Then
                    where = String.Concat(where, String.Format(" AND {0}='{1}'", "sdescripcion_amarillo", PROCNASA.Funciones.sqlEscape(SemaphoreConfig.DescriptionYellow)))
                End If
                If .UsarAgenda <> defaults.UsarAgenda Then
                    ' IIf converts the flag to 1 or 0 so the filter matches the numeric form that
                    ' Insert and Update store.
                    where = String.Concat(where, String.Format(" AND {0}='{1}'", "busar_agenda", IIf(SemaphoreConfig.UsarAgenda, 1, 0)))
                End If
            End With

            Dim HeaderTable = New CLS_MAESTRA With {
                .ConnectionString = ConnectionString
            }.GetHeaderTableName(BookName)
            ' The filter text is built before the table is resolved, so a null argument is
            ' rejected without touching the database.
            If String.IsNullOrEmpty(HeaderTable) Then Throw New Exception(String.Format("No se ha encontrado la tabla del libro {0}", BookName))

            ' Results are ordered by scode, and each row goes through GetEntityObject(DataRow), so
            ' a mapping failure aborts the whole search with that method's wrapped message.
            Dim dtDatos As DataTable = PROCNASA.DataAccess.SqlHelper.ExecuteDatatable(String.Format("SELECT * FROM {0} WHERE {1} ORDER BY {2}", HeaderTable, where, "scode"), ConnectionString)

            Dim lista As New List(Of CLS_SemaphoreConfigInfo)
            ' An empty or missing result gives an empty list, never Nothing.
            If dtDatos IsNot Nothing AndAlso dtDatos.Rows.Count > 0 Then
                For Each row As DataRow In dtDatos.Rows
                    lista.Add(GetEntityObject(row))
                Next
            End If

            Return lista
        End Function

        ''' <summary>
        ''' Returns a raw DataTable holding only id, scode, sname, sdescripcion, masterInternalID_5,
        ''' id_programacion and the three filter columns. It leaves out report ids, colour
        ''' descriptions and busar_agenda, excludes rows whose HEADER_ERROR is not 0 and orders by
        ''' id.
        ''' </summary>
        Public Function GetSimpleReport() As DataTable
            Try
                Dim HeaderTable = New CLS_MAESTRA With {
                    .ConnectionString = ConnectionString
                }.GetHeaderTableName(BookName)
                If Not String.IsNullOrEmpty(HeaderTable) Then
                    Dim sql As New Text.StringBuilder
                    sql.AppendLine(String.Format("SELECT m1.{0}", "id"))
                    sql.AppendLine(String.Format(", m1.{0}, m1.{1}, m1.{2}", "scode", "sname", "sdescripcion"))
                    sql.AppendLine(String.Format(", m1.{0}, m1.{1}, m1.{2}", ModEnums.MasterFieldName.masterInternalID_5, "id_programacion", ModEnums.MasterFieldName.masterInternalID_7))
                    sql.AppendLine(String.Format(", m1.{0}, m1.{1}", ModEnums.MasterFieldName.masterInternalID_6, ModEnums.MasterFieldName.masterInternalID_8))
                    ' The alias m1 prefixes every column, so any column added to the select list
                    ' must use the same alias.
                    sql.AppendLine(String.Format("FROM {0} m1 ", HeaderTable))
                    sql.AppendLine(String.Format("WHERE m1.HEADER_ERROR=0 ORDER BY m1.{0}", "id"))

                    Return PROCNASA.DataAccess.SqlHelper.ExecuteDatatable(sql.ToString, ConnectionString)
                Else
                    Throw New Exception(String.Format("No se ha encontrado la tabla del libro {0}", BookName))
                End If
            Catch ex As Exception
                Dim msg As String = String.Format("Error al recuperar la lista de semáforos: {0}", ex.Message)
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try

        End Function

    End Class

End Namespace
