' Stores and retrieves button records in a configuration table whose name is looked up at run time
' from CLS_ButtonInfo.ClassName. SQL text is built from CLS_ButtonCFG templates (aliased CFG),
' with string values passed through Funciones.sqlEscape, and runs through SqlHelper against
' CFG.SystemConnectionString. Every lookup hands its result rows to the DataRow overload of
' GetEntityObject, so that overload is the single mapping from columns to CLS_ButtonInfo. Insert
' and Update build the same ordered CLS_FieldValues list and pass it to InsertinBook and
' UpdateinBook. A separate helper inspects a program executable next to this assembly to report
' which Minetra library it references.
Option Explicit On
Imports System.IO
Imports System.Reflection
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.EntityObjects.InternalBooks
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.Welravia.EntityObjects
Imports LORVAVEX.PROCNASA
Imports LORVAVEX.PROCNASA.DataAccess
Imports CFG = LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.InternalBooks.CLS_ButtonCFG


Namespace eBOOK.DataLayer.InternalBooks
    ''' <summary>
    ''' All members are Shared except Delete, which needs an instance and resolves the table name
    ''' through a CLS_MAESTRA object instead of the unqualified GetHeaderTableName the other methods
    ''' use.
    ''' </summary>
    Public Class CLS_Button

#Region "Constantes"

        Public Const BookName As String = "iProcess"

#End Region

#Region "Consultar Boton"

        ''' <summary>Consulta proceso</summary>
        ''' <param name="Id">Identificador del proceso</param>
        Public Shared Function GetEntityObject(Id As Long) As CLS_ButtonInfo
            ' The result stays Nothing when the table name is blank or no row matches, so callers
            ' must check for Nothing rather than expect an exception.
            Dim ProcessInfo As CLS_ButtonInfo = Nothing
            Try
                Dim HeaderTabla As String = GetHeaderTableName(CLS_ButtonInfo.ClassName)
                If (HeaderTabla IsNot Nothing AndAlso HeaderTabla.Trim() <> String.Empty) Then
                    ' SQL_CONSULTA_PROCESO takes the table name, the Id column name and the Id, in
                    ' that order; only the first returned row is mapped.
                    Dim TablaDatos As DataTable = SqlHelper.ExecuteDatatable(String.Format(CFG.SQL_CONSULTA_PROCESO, HeaderTabla, ModEnums.ConstantesTablas.Id, Id), CFG.SystemConnectionString)
                    If TablaDatos IsNot Nothing AndAlso TablaDatos.Rows.Count > 0 Then
                        ProcessInfo = GetEntityObject(TablaDatos.Rows(0))
                    End If
                End If
            Catch ex As Exception
                ' The error is written to the console and then raised again, so the caller still
                ' sees the failure.
                Console.WriteLine(String.Format(CFG.ERROR_CONSULTAR_PROCESO, ex.Message))
                Throw ex
            End Try
            Return ProcessInfo
        End Function


        ''' <summary>Consulta proceso</summary>
        ''' <param name="ProgramName">Nombre del programa</param>
        Public Shared Function GetEntityObject(ProgramName As String, SectionName As String, Prompt As String) As CLS_ButtonInfo
            ' Returns Nothing when the table name is blank or no row matches the three values.
            Dim ProcessInfo As CLS_ButtonInfo = Nothing
            Try
                Dim HeaderTabla As String = GetHeaderTableName(CLS_ButtonInfo.ClassName)
                If (HeaderTabla IsNot Nothing AndAlso HeaderTabla.Trim() <> String.Empty) Then
                    Dim queryBuilder As New System.Text.StringBuilder
                    ' The WHERE 1 = 1 seed lets every later condition begin with AND, whatever
                    ' filters follow.
                    queryBuilder.AppendLine(String.Format("SELECT {0}.* FROM {0} WHERE 1 = 1", HeaderTabla))
                    ' Program, section and prompt must all match exactly. Each value is escaped
                    ' and placed inside single quotes.
                    queryBuilder.AppendLine(String.Format("AND {0} = '{1}'", CFG.CONFIG_PROGRAMA, Funciones.sqlEscape(ProgramName)))
                    queryBuilder.AppendLine(String.Format("AND {0} = '{1}'", CFG.CONFIG_SECCION, Funciones.sqlEscape(SectionName)))
                    queryBuilder.AppendLine(String.Format("AND {0} = '{1}'", CFG.CONFIG_PROMPT, Funciones.sqlEscape(Prompt)))
                    ' Ordering by Id makes Rows(0) the lowest Id when duplicates exist. For
                    ' example, if Ids 7 and 12 share the same program, section and prompt, the
                    ' record with Id 7 is returned.
                    queryBuilder.AppendLine(String.Format("ORDER BY {0}", ModEnums.ConstantesTablas.Id))
                    Dim TablaDatos As DataTable = SqlHelper.ExecuteDatatable(queryBuilder.ToString, CFG.SystemConnectionString)
                    If TablaDatos IsNot Nothing AndAlso TablaDatos.Rows.Count > 0 Then
                        ProcessInfo = GetEntityObject(TablaDatos.Rows(0))
                    End If
                End If
            Catch ex As Exception
                Console.WriteLine(String.Format(CFG.ERROR_CONSULTAR_PROCESO, ex.Message))
                Throw ex
            End Try
            Return ProcessInfo
        End Function


        ''' <summary>
        ''' Obtiene los datos del proceso
        ''' </summary>
        ''' <param name="Row">Fila de datos</param>
        Public Shared Function GetEntityObject(Row As DataRow) As CLS_ButtonInfo
            ' This is the mapper shared by every lookup in this class. A Nothing row raises
            ' ERROR_SIN_RESULTADOS, which the Catch below logs and raises again.
            Try
                Dim ProcessInfo As New CLS_ButtonInfo
                If Row IsNot Nothing Then
                    With ProcessInfo
                        ' Id, Orden, TipoProceso, TipoOpcionMinetra and the configuration id are
                        ' only assigned when not DBNull; otherwise the CLS_ButtonInfo defaults
                        ' stay.
                        If Not IsDBNull(Row(ModEnums.ConstantesTablas.Id)) Then : .Id = CInt(Row(ModEnums.ConstantesTablas.Id)) : End If
                        ' Text columns use ToString, and ToString turns DBNull into an empty
                        ' string, so a NULL description becomes "" rather than Nothing. These
                        ' columns are read without a Contains check, so a table missing any of
                        ' them raises an exception.
                        .Description = Row(ModEnums.ConstantesTablas.Descripcion).ToString.Trim
                        .ExeFullPath = Row(CFG.CONFIG_EXE_FULL_PATH).ToString.Trim
                        ' CShort fails with an overflow for Orden values outside -32768 to 32767.
                        If Not IsDBNull(Row(ModEnums.ConstantesTablas.Orden)) Then : .Order = CShort(Row(ModEnums.ConstantesTablas.Orden)) : End If
                        ' A CType conversion to an enum does not check that the number is a
                        ' defined member, so unknown process types pass through as raw values.
                        If Not IsDBNull(Row(ModEnums.ConstantesTablas.TipoProceso)) Then : .ProcessType = CType(Row(ModEnums.ConstantesTablas.TipoProceso), CLS_ButtonInfo.eType) : End If
                        .ProgramName = Row(CFG.CONFIG_PROGRAMA).ToString.Trim
                        .ProgramSectionName = Row(CFG.CONFIG_SECCION).ToString.Trim
                        .Prompt = Row(CFG.CONFIG_PROMPT).ToString.Trim
                        .StoredProcedure = Row(CFG.CONFIG_STORE_PROCEDURE).ToString.Trim
                        .IconPath = Row(CFG.CONFIG_ICON_PATH).ToString.Trim
                        .ExeParameters = Row(CFG.CONFIG_EXE_PARAMETERS).ToString.Trim
                        If Not IsDBNull(Row(ModEnums.ConstantesTablas.TipoOpcionMinetra)) Then : .MinetraOptionType = CType(Row(ModEnums.ConstantesTablas.TipoOpcionMinetra), CLS_OptionTypeInfo.eMinetraElement) : End If
                        .OptionTypeId = Row(CFG.CONFIG_OPTION_ID).ToString.Trim
                        If Not IsDBNull(Row(CFG.CONFIG_CONFIGURACION_ID)) Then : .IdConfiguracion = CInt(Row(CFG.CONFIG_CONFIGURACION_ID)) : End If
                        .MinetraParameters = Row(CFG.CONFIG_MINETRA_PARAMTERS).ToString.Trim
                        ' A value of 1 sets the flag to True. Any other non-null value leaves the
                        ' CLS_ButtonInfo default unchanged.
                        If Not IsDBNull(Row(CFG.CONFIG_UPDATE_AFTER_EXE)) AndAlso Row(CFG.CONFIG_UPDATE_AFTER_EXE) = 1 Then : .UpdateAfterExecution = True : End If
                        ' NULL in the column means True, so rows created before the column was
                        ' filled behave as update-after-execution.
                        If IsDBNull(Row(CFG.CONFIG_UPDATE_AFTER_EXE)) Then : .UpdateAfterExecution = True : End If
                        If Not IsDBNull(Row(CFG.CONFIG_ENABLED)) AndAlso Row(CFG.CONFIG_ENABLED) = 1 Then : .Enabled = True : End If
                        ' As with the update flag, a NULL enabled column is read as enabled.
                        If IsDBNull(Row(CFG.CONFIG_ENABLED)) Then : .Enabled = True : End If
                        ' GroupKey and Codigo are the only columns checked with Contains, so
                        ' tables without them still map, and those fields keep their defaults.
                        If Row.Table.Columns.Contains(CFG.CONFIG_GROUP_KEY) AndAlso Not IsDBNull(Row(CFG.CONFIG_GROUP_KEY)) Then
                            .GroupKey = Row(CFG.CONFIG_GROUP_KEY).ToString
                        End If
                        If Row.Table.Columns.Contains(ModEnums.ConstantesTablas.Codigo) AndAlso Not IsDBNull(Row(ModEnums.ConstantesTablas.Codigo)) Then
                            .Code = Row(ModEnums.ConstantesTablas.Codigo).ToString.Trim
                        End If
                    End With
                Else
                    Throw New Exception(CFG.ERROR_SIN_RESULTADOS)
                End If
                Return ProcessInfo
            Catch ex As Exception
                Console.WriteLine(String.Format(CFG.ERROR_CONSULTAR_PROCESO, ex.Message))
                Throw ex
            End Try
        End Function


        ''' <summary>Elimina un proceso</summary>
        ''' <param name="Id">Identificador del proceso</param>
        Public Function Delete(Id As Integer) As Boolean
            ' Always returns True. A failure of the delete statement comes back as an exception
            ' from SqlHelper, not as False.
            Dim obj As New CLS_MAESTRA
            Dim HeaderTabla As String = obj.GetHeaderTableName(CLS_ButtonInfo.ClassName)
            ' ExecuteDatatable is only used to run SQL_BORRAR_PROCESO, formatted with the table
            ' name and Id; its returned table is ignored.
            SqlHelper.ExecuteDatatable(String.Format(CFG.SQL_BORRAR_PROCESO, HeaderTabla, Id), CFG.SystemConnectionString)
            Return True
        End Function

#End Region

#Region "Insertar Boton"

        ''' <summary>
        ''' Ingresa un proceso en la base de datos
        ''' </summary>
        ''' <param name="ProcessInfo">Estructura con la informacion del proceso</param>
        Public Shared Function Insert(ProcessInfo As CLS_ButtonInfo) As Integer
            ' Id is not in the list; the new key comes from InsertinBook's return value. The flags
            ' are stored as 1 or 0, which the mapper reads back, and Code is sent with
            ' FieldType.Clave.
            Dim listaCampos As New List(Of CLS_FieldValues)
            With ProcessInfo
                listaCampos.Add(New CLS_FieldValues(ModEnums.ConstantesTablas.Descripcion, .Description, ModEnums.FieldType.Texto))
                listaCampos.Add(New CLS_FieldValues(CFG.CONFIG_EXE_FULL_PATH, .ExeFullPath, ModEnums.FieldType.Texto))
                listaCampos.Add(New CLS_FieldValues(ModEnums.ConstantesTablas.Orden, .Order, ModEnums.FieldType.Numero))
                listaCampos.Add(New CLS_FieldValues(ModEnums.ConstantesTablas.TipoProceso, .ProcessType, ModEnums.FieldType.Numero))
                listaCampos.Add(New CLS_FieldValues(CFG.CONFIG_PROGRAMA, .ProgramName, ModEnums.FieldType.Texto))
                listaCampos.Add(New CLS_FieldValues(CFG.CONFIG_SECCION, .ProgramSectionName, ModEnums.FieldType.Texto))
                listaCampos.Add(New CLS_FieldValues(CFG.CONFIG_PROMPT, .Prompt, ModEnums.FieldType.Texto))
                listaCampos.Add(New CLS_FieldValues(CFG.CONFIG_STORE_PROCEDURE, .StoredProcedure, ModEnums.FieldType.Texto))
                listaCampos.Add(New CLS_FieldValues(CFG.CONFIG_ICON_PATH, .IconPath, ModEnums.FieldType.Texto))
                listaCampos.Add(New CLS_FieldValues(CFG.CONFIG_EXE_PARAMETERS, .ExeParameters, ModEnums.FieldType.Texto))
                listaCampos.Add(New CLS_FieldValues(ModEnums.ConstantesTablas.TipoOpcionMinetra, .MinetraOptionType, ModEnums.FieldType.Numero))
                listaCampos.Add(New CLS_FieldValues(CFG.CONFIG_OPTION_ID, .OptionTypeId, ModEnums.FieldType.Numero))
                listaCampos.Add(New CLS_FieldValues(CFG.CONFIG_CONFIGURACION_ID, .IdConfiguracion, ModEnums.FieldType.Numero))
                listaCampos.Add(New CLS_FieldValues(CFG.CONFIG_MINETRA_PARAMTERS, .MinetraParameters, ModEnums.FieldType.Texto))
                listaCampos.Add(New CLS_FieldValues(CFG.CONFIG_UPDATE_AFTER_EXE, If(.UpdateAfterExecution, 1, 0), ModEnums.FieldType.Numero))
                listaCampos.Add(New CLS_FieldValues(CFG.CONFIG_ENABLED, If(.Enabled, 1, 0), ModEnums.FieldType.Numero))
                listaCampos.Add(New CLS_FieldValues(CFG.CONFIG_GROUP_KEY, .GroupKey, ModEnums.FieldType.Texto))
                listaCampos.Add(New CLS_FieldValues(ModEnums.ConstantesTablas.Codigo, .Code, ModEnums.FieldType.Clave))
            End With
            ' The third argument is passed as Nothing, and the returned integer is handed straight
            ' back as the new record's Id.
            Dim Id As Integer = InsertinBook(CLS_ButtonInfo.ClassName, listaCampos, Nothing)
            Return Id
        End Function

#End Region

#Region "Actualizar Boton"

        ''' <summary>
        ''' Actualiza la informacion de un proceso
        ''' </summary>
        ''' <param name="ProcessInfo">Estructura con la informacion del proceso</param>
        Public Shared Function Update(ProcessInfo As CLS_ButtonInfo) As Long
            ' Uses the same fields in the same order as Insert, with Id added first.
            ' ProcessInfo.Id is also passed separately to UpdateinBook as the row to change.
            Dim listaCampos As New List(Of CLS_FieldValues)
            With ProcessInfo
                listaCampos.Add(New CLS_FieldValues(ModEnums.ConstantesTablas.Id, .Id, ModEnums.FieldType.Numero))
                listaCampos.Add(New CLS_FieldValues(ModEnums.ConstantesTablas.Descripcion, .Description, ModEnums.FieldType.Texto))
                listaCampos.Add(New CLS_FieldValues(CFG.CONFIG_EXE_FULL_PATH, .ExeFullPath, ModEnums.FieldType.Texto))
                listaCampos.Add(New CLS_FieldValues(ModEnums.ConstantesTablas.Orden, .Order, ModEnums.FieldType.Numero))
                listaCampos.Add(New CLS_FieldValues(ModEnums.ConstantesTablas.TipoProceso, .ProcessType, ModEnums.FieldType.Numero))
                listaCampos.Add(New CLS_FieldValues(CFG.CONFIG_PROGRAMA, .ProgramName, ModEnums.FieldType.Texto))
                listaCampos.Add(New CLS_FieldValues(CFG.CONFIG_SECCION, .ProgramSectionName, ModEnums.FieldType.Texto))
                listaCampos.Add(New CLS_FieldValues(CFG.CONFIG_PROMPT, .Prompt, ModEnums.FieldType.Texto))
                listaCampos.Add(New CLS_FieldValues(CFG.CONFIG_STORE_PROCEDURE, .StoredProcedure, ModEnums.FieldType.Texto))
                listaCampos.Add(New CLS_FieldValues(CFG.CONFIG_ICON_PATH, .IconPath, ModEnums.FieldType.Texto))
                listaCampos.Add(New CLS_FieldValues(CFG.CONFIG_EXE_PARAMETERS, .ExeParameters, ModEnums.FieldType.Texto))
                listaCampos.Add(New CLS_FieldValues(ModEnums.ConstantesTablas.TipoOpcionMinetra, .MinetraOptionType, ModEnums.FieldType.Numero))
                listaCampos.Add(New CLS_FieldValues(CFG.CONFIG_OPTION_ID, .OptionTypeId, ModEnums.FieldType.Numero))
                listaCampos.Add(New CLS_FieldValues(CFG.CONFIG_CONFIGURACION_ID, .IdConfiguracion, ModEnums.FieldType.Numero))
                listaCampos.Add(New CLS_FieldValues(CFG.CONFIG_MINETRA_PARAMTERS, .MinetraParameters, ModEnums.FieldType.Texto))
                listaCampos.Add(New CLS_FieldValues(CFG.CONFIG_UPDATE_AFTER_EXE, If(.UpdateAfterExecution, 1, 0), ModEnums.FieldType.Numero))
                listaCampos.Add(New CLS_FieldValues(CFG.CONFIG_ENABLED, If(.Enabled, 1, 0), ModEnums.FieldType.Numero))
                listaCampos.Add(New CLS_FieldValues(CFG.CONFIG_GROUP_KEY, .GroupKey, ModEnums.FieldType.Texto))
                listaCampos.Add(New CLS_FieldValues(ModEnums.ConstantesTablas.Codigo, .Code, ModEnums.FieldType.Clave))
            End With
            ' Returns whatever UpdateinBook reports, as a Long.
            Return UpdateinBook(CLS_ButtonInfo.ClassName, listaCampos, Nothing, ProcessInfo.Id)
        End Function

#End Region

#Region "Consultar Botones"

        ''' <summary>
        ''' Consulta un proceso
        ''' </summary>
        ''' <param name="ProcessInfo">Estructura con la informacion del proceso</param>
        Public Shared Function FindBy(ProcessInfo As CLS_ButtonInfo) As List(Of CLS_ButtonInfo)
            ' Works as query by example. Each field that differs from a freshly constructed
            ' CLS_ButtonInfo becomes an equality filter, so a field set to its default value
            ' cannot be filtered on.
            Dim lista As List(Of CLS_ButtonInfo) = Nothing
            Try
                If ProcessInfo IsNot Nothing Then
                    Dim HeaderTabla As String = GetHeaderTableName(CLS_ButtonInfo.ClassName)
                    If Not String.IsNullOrEmpty(HeaderTabla) Then
                        ' objtemp is only a source of default values to compare against; it is
                        ' never changed.
                        Dim objtemp As New CLS_ButtonInfo
                        Dim query As New System.Text.StringBuilder
                        With ProcessInfo
                            ' The third argument True makes the string comparisons ignore case, so
                            ' a value that differs from the default only in case is not used as a
                            ' filter.
                            If String.Compare(.Description, objtemp.Description, True) <> 0 Then
                                ' The separator is only added once the query already has a
                                ' condition, so the first filter has no leading CFG.AND_.
                                If query.ToString.Trim <> String.Empty Then : query.Append(CFG.AND_) : End If
                                query.Append(String.Format(CFG.CONSULTA_CAMPO_STRING_, ModEnums.ConstantesTablas.Descripcion, Funciones.sqlEscape(.Description)))
                            End If
                            If String.Compare(.ExeFullPath, objtemp.ExeFullPath, True) <> 0 Then
                                If query.ToString.Trim <> String.Empty Then : query.Append(CFG.AND_) : End If
                                query.Append(String.Format(CFG.CONSULTA_CAMPO_STRING_, CFG.CONFIG_EXE_FULL_PATH, Funciones.sqlEscape(.ExeFullPath)))
                            End If
                            ' Numeric fields are compared with <>, so an Id equal to the default
                            ' Id adds no Id filter.
                            If .Id <> objtemp.Id Then
                                If query.ToString.Trim <> String.Empty Then : query.Append(CFG.AND_) : End If
                                query.Append(String.Format(CFG.CONSULTA_CAMPO_, ModEnums.ConstantesTablas.Id, .Id))
                            End If
                            If .Order <> objtemp.Order Then
                                If query.ToString.Trim <> String.Empty Then : query.Append(CFG.AND_) : End If
                                query.Append(String.Format(CFG.CONSULTA_CAMPO_, ModEnums.ConstantesTablas.Orden, .Order))
                            End If
                            If String.Compare(.ProgramName, objtemp.ProgramName, True) <> 0 Then
                                If query.ToString.Trim <> String.Empty Then : query.Append(CFG.AND_) : End If
                                query.Append(String.Format(CFG.CONSULTA_CAMPO_STRING_, CFG.CONFIG_PROGRAMA, Funciones.sqlEscape(.ProgramName)))
                            End If
                            If String.Compare(.ProgramSectionName, objtemp.ProgramSectionName, True) <> 0 Then
                                If query.ToString.Trim <> String.Empty Then : query.Append(CFG.AND_) : End If
                                query.Append(String.Format(CFG.CONSULTA_CAMPO_STRING_, CFG.CONFIG_SECCION, Funciones.sqlEscape(.ProgramSectionName)))
                            End If
                            If String.Compare(.Prompt, objtemp.Prompt, True) <> 0 Then
                                If query.ToString.Trim <> String.Empty Then : query.Append(CFG.AND_) : End If
                                query.Append(String.Format(CFG.CONSULTA_CAMPO_STRING_, CFG.CONFIG_PROMPT, Funciones.sqlEscape(.Prompt)))
                            End If
                            If String.Compare(.StoredProcedure, objtemp.StoredProcedure, True) <> 0 Then
                                If query.ToString.Trim <> String.Empty Then : query.Append(CFG.AND_) : End If
                                query.Append(String.Format(CFG.CONSULTA_CAMPO_STRING_, CFG.CONFIG_STORE_PROCEDURE, Funciones.sqlEscape(.StoredProcedure)))
                            End If
                            If String.Compare(.IconPath, objtemp.IconPath, True) <> 0 Then
                                If query.ToString.Trim <> String.Empty Then : query.Append(CFG.AND_) : End If
                                query.Append(String.Format(CFG.CONSULTA_CAMPO_STRING_, CFG.CONFIG_ICON_PATH, Funciones.sqlEscape(.IconPath)))
                            End If
                            If String.Compare(.ExeParameters, objtemp.ExeParameters, True) <> 0 Then
                                If query.ToString.Trim <> String.Empty Then : query.Append(CFG.AND_) : End If
                                query.Append(String.Format(CFG.CONSULTA_CAMPO_STRING_, CFG.CONFIG_EXE_PARAMETERS, Funciones.sqlEscape(.ExeParameters)))
                            End If
                            ' OptionTypeId is read as text in the mapper and filtered as an
                            ' escaped string here.
                            If String.Compare(.OptionTypeId, objtemp.OptionTypeId, True) <> 0 Then
                                If query.ToString.Trim <> String.Empty Then : query.Append(CFG.AND_) : End If
                                query.Append(String.Format(CFG.CONSULTA_CAMPO_STRING_, CFG.CONFIG_OPTION_ID, Funciones.sqlEscape(.OptionTypeId)))
                            End If
                            If .MinetraOptionType <> objtemp.MinetraOptionType Then
                                If query.ToString.Trim <> String.Empty Then : query.Append(CFG.AND_) : End If
                                ' MinetraOptionType and IdConfiguracion are numbers, but they go
                                ' through CStr and the quoted string template like the text
                                ' fields.
                                query.Append(String.Format(CFG.CONSULTA_CAMPO_STRING_, ModEnums.ConstantesTablas.TipoOpcionMinetra, Funciones.sqlEscape(CStr(.MinetraOptionType))))
                            End If
                            If .IdConfiguracion <> objtemp.IdConfiguracion Then
                                If query.ToString.Trim <> String.Empty Then : query.Append(CFG.AND_) : End If
                                query.Append(String.Format(CFG.CONSULTA_CAMPO_STRING_, CFG.CONFIG_CONFIGURACION_ID, Funciones.sqlEscape(CStr(.IdConfiguracion))))
                            End If
                            If String.Compare(.GroupKey, objtemp.GroupKey, True) <> 0 Then
                                If query.ToString.Trim <> String.Empty Then : query.Append(CFG.AND_) : End If
                                query.Append(String.Format(CFG.CONSULTA_CAMPO_STRING_, CFG.CONFIG_GROUP_KEY, Funciones.sqlEscape(.GroupKey)))
                            End If
                            If String.Compare(.Code, objtemp.Code, True) <> 0 Then
                                If query.ToString.Trim <> String.Empty Then : query.Append(CFG.AND_) : End If
                                query.Append(String.Format(CFG.CONSULTA_CAMPO_STRING_, ModEnums.ConstantesTablas.Codigo, Funciones.sqlEscape(.Code)))
                            End If
                        End With
                        ' The ACTIVOS clause is always appended, so the WHERE part is never empty.
                        ' For example, an input with only ProgramName and Prompt set produces two
                        ' conditions, then CFG.AND_, then the ACTIVOS clause.
                        If query.ToString.Trim <> String.Empty Then : query.Append(CFG.AND_) : End If
                        query.Append(String.Format(CFG.ACTIVOS, ModEnums.ConstantesTablas.Id))
                        ' SQL_CONSULTA_PROCESOS receives the table, the built condition and the
                        ' Orden column, which sorts the result list.
                        Dim sql As String = String.Format(CFG.SQL_CONSULTA_PROCESOS, HeaderTabla, query.ToString, ModEnums.ConstantesTablas.Orden)
                        Dim TablaDatos As DataTable = SqlHelper.ExecuteDatatable(sql, CFG.SystemConnectionString)
                        ' When nothing matches, the method returns Nothing, not an empty list.
                        If TablaDatos IsNot Nothing AndAlso TablaDatos.Rows.Count > 0 Then
                            Dim listaProcesos As New List(Of CLS_ButtonInfo)
                            For Each fila As DataRow In TablaDatos.Rows
                                listaProcesos.Add(GetEntityObject(fila))
                            Next
                            lista = listaProcesos
                        End If
                    Else
                        ' A blank table name is an error here, whereas the GetEntityObject lookups
                        ' just return Nothing in that case.
                        Throw New Exception(String.Format(CFG.ERROR_HEADER_NOT_FOUND, CLS_ButtonInfo.ClassName))
                    End If
                Else
                    ' A Nothing argument raises ERROR_SIN_RESULTADOS, which the Catch then wraps
                    ' like every other failure.
                    Throw New Exception(CFG.ERROR_SIN_RESULTADOS)
                End If
            Catch ex As Exception
                Dim mensaje As String = String.Format(CFG.ERROR_CONSULTAR_PROCESOS, ex.Message)
                Console.WriteLine(mensaje)
                ' Every failure is re-raised as a plain Exception carrying only the formatted
                ' message, so callers cannot tell failure kinds apart by exception type.
                Throw New Exception(mensaje)
            End Try
            Return lista
        End Function

        ''' <summary>
        ''' Obtiene el identificador de un boton con el codigo
        ''' </summary>
        ''' <param name="Code">Identificador unico del boton</param>
        Public Shared Function GetId(Code As String) As Integer
            ' When the table name is blank, or the scalar is Nothing or DBNull, execution reaches
            ' the end of the function without Return, so VB yields 0.
            Try
                Dim HeaderTabla As String = GetHeaderTableName(CLS_ButtonInfo.ClassName)
                If Not String.IsNullOrWhiteSpace(HeaderTabla) Then
                    ' SQL_CONSULTA_ID_PROCESO takes the table name and the escaped code.
                    Dim objResult As Object = SqlHelper.ExecuteScalar(String.Format(CFG.SQL_CONSULTA_ID_PROCESO, HeaderTabla, Funciones.sqlEscape(Code)), CFG.SystemConnectionString)
                    If objResult IsNot Nothing AndAlso Not IsDBNull(objResult) Then : Return CInt(objResult) : End If
                End If
            Catch ex As Exception
                ' Any failure, including CInt not being able to convert the scalar, is wrapped
                ' with ERROR_OBTENER_ID_.
                Throw New Exception(String.Format(CFG.ERROR_OBTENER_ID_, ex.Message))
            End Try
        End Function

#End Region

#Region "Consultar Identificador Botón"

        ''' <summary>
        ''' Consulta el consecutivo de un proceso
        ''' </summary>
        ''' <param name="ProcessInfo">Estructura con la informacion del proceso</param>
        Public Shared Function FindId(ProcessInfo As CLS_ButtonInfo) As Integer
            ' Unlike GetId, this does not check the table name before building the query.
            Try
                Dim sqlBuilder As New Text.StringBuilder
                Dim HeaderTabla As String = GetHeaderTableName(CLS_ButtonInfo.ClassName)
                ' The template receives five values in this order: table name, IdConfiguracion,
                ' escaped section name, Id and escaped prompt.
                sqlBuilder.AppendFormat(CFG.SQL_CONSULTA_ID_PROCESO_, HeaderTabla, ProcessInfo.IdConfiguracion, Funciones.sqlEscape(ProcessInfo.ProgramSectionName), ProcessInfo.Id, Funciones.sqlEscape(ProcessInfo.Prompt))
                ' CDec turns Nothing into 0 but fails on DBNull. That failure, or an overflow in
                ' Convert.ToInt32 for values outside the Int32 range, ends up in the wrapped
                ' exception below.
                Dim objId As Decimal = CDec(SqlHelper.ExecuteScalar(sqlBuilder.ToString, CFG.SystemConnectionString))
                Return Convert.ToInt32(objId)
            Catch ex As Exception
                Dim mensaje As String = String.Format(CFG.ERROR_CONSULTAR_ID, ex.Message)
                Console.WriteLine(mensaje)
                Throw New Exception(mensaje)
            End Try
        End Function

#End Region


        ''' <summary>
        ''' Returns the file name of the highest-version Minetra.&lt;DllName&gt; assembly referenced
        ''' by ProgramCode.exe, or Nothing on any failure.
        ''' </summary>
        Public Shared Function GetReferenceVersionDll(ProgramCode As String, DllName As String) As String
            Try
                ' CodeBase is a file URI; its local path is this assembly's file on any platform.
                Dim appDirectory As String = Path.GetDirectoryName(New Uri([Assembly].GetExecutingAssembly().GetName().CodeBase).LocalPath)
                ' The executable must sit in the same directory as this assembly. For example, the
                ' code "ABC" resolves to "<that directory><separator>ABC.exe".
                Dim pathFileSat As String = String.Format("{0}{1}{2}.exe", appDirectory, Path.DirectorySeparatorChar, ProgramCode)

                If Not File.Exists(pathFileSat) Then
                    ' This exception is caught by the method's own bare Catch, so the caller
                    ' receives Nothing, not the message.
                    Throw New Exception(String.Format("No existe el programa {0}", ProgramCode))
                End If

                ' LoadFile loads the executable as an assembly into the current process so that
                ' its reference list can be read.
                Dim programAssembly As [Assembly] = Reflection.Assembly.LoadFile(pathFileSat)

                ' This is a prefix match, so DllName "X" also matches references such as
                ' "Minetra.XY". StartsWith here is case-sensitive.
                Dim assemblys As IEnumerable(Of AssemblyName) = programAssembly.GetReferencedAssemblies().Where(Function(s) s.Name.StartsWith(String.Format("Minetra.{0}", DllName)))
                ' When no reference matches, First raises an InvalidOperationException, which also
                ' ends in the Nothing return.
                Dim latest As AssemblyName = assemblys.OrderByDescending(Function(s) s.Version).First()
                ' Only the assembly name with ".dll" appended is returned, not a path. For
                ' example, Minetra.X version 2.1 returns "Minetra.X.dll".
                Dim result As String = latest.Name.ToString()
                ' The ".dll" suffix is only added when the name is not empty.
                If Not String.IsNullOrEmpty(result) Then
                    result &= ".dll"
                End If
                Return result
            Catch
                ' Every failure returns Nothing, whether from a missing file, a load error or no
                ' matching reference, so callers cannot tell these cases apart.
                Return Nothing
            End Try
        End Function


    End Class

End Namespace
