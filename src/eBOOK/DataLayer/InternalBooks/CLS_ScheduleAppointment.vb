Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.DataAccess
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.DataAccess.SQL
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.InternalBooks
Imports System.Text
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer
Imports LORVAVEX.PROCNASA

Namespace eBOOK.DataLayer.InternalBooks
''' <summary>
''' Reads and writes appointment rows in a scheduling book table, picking the book from the optional
''' ScheduleConfigInfo property or, when it is Nothing, from the fixed book name "Agenda_Sistema".
''' Each query first resolves the book's header table name through CLS_MAESTRA, then builds SQL text
''' and runs it against ConnectionString. Rows are mapped to CLS_ScheduleAppointmentInfo by
''' GetEntityObject(Row), which the Id lookup and FindBy both reuse. Writes go the other way: each
''' insert or update turns the object into a list of column/value/type entries and passes it to the
''' shared book functions. Set ConnectionString and, if needed, ScheduleConfigInfo before calling
''' any method, because every method reads both.
''' </summary>
Public Class CLS_ScheduleAppointment
    ''' <summary>
    ''' Used as the book identifier for the table lookup, and as the ScheduleConfigCode filter
    ''' value, whenever ScheduleConfigInfo is Nothing; the insert and update methods pass the same
    ''' text as a literal instead of this constant.
    ''' </summary>
    Public Const BookName = "Agenda_Sistema"

    Public Sub New()
        ' The connection string is copied only when a global configuration exists and holds a
        ' non-empty system connection string; otherwise ConnectionString stays Nothing and the
        ' caller must assign it before any query.
        If [GLOBAL].CONFIG IsNot Nothing AndAlso Not String.IsNullOrEmpty([GLOBAL].CONFIG.SystemConnectionString) Then
            ConnectionString = [GLOBAL].CONFIG.SystemConnectionString
        End If
    End Sub


    ''' <summary>
    ''' Read by every data call in this class, including the CLS_MAESTRA table lookups in most
    ''' methods, so it must be set before the first call.
    ''' </summary>
    Public Property ConnectionString As String

    ''' <summary>
    ''' When set, its BookId selects the table, its Code becomes the ScheduleConfigCode filter, and
    ''' its Code fills an empty ScheduleConfigCode on writes; when Nothing, the "Agenda_Sistema"
    ''' book is used for all of these.
    ''' </summary>
    Public Property ScheduleConfigInfo As CLS_ScheduleConfigInfo

    ''' <summary>
    ''' Returns the single appointment whose Id column equals Id, or Nothing when the table name
    ''' cannot be resolved or no row matches; any failure is written to the console and rethrown.
    ''' </summary>
    Public Function GetEntityObject(ByVal Id As Int64) As CLS_ScheduleAppointmentInfo
        '--
        Dim Mi_CLS_Schedule As CLS_ScheduleAppointmentInfo = Nothing
        '--
        Try
            '--> Se crea el acceso a las tablas de sistema
            Dim lo_SystemCLS As New CLS_MAESTRA With {.ConnectionString = ConnectionString}
            '--
            Dim ls_TableName As String
            '--
            If ScheduleConfigInfo IsNot Nothing Then
                ' A configured book wins over the default book, so the same Id can return a
                ' different row depending on ScheduleConfigInfo.
                ls_TableName = lo_SystemCLS.GetHeaderTableName(ScheduleConfigInfo.BookId)
            Else
                ' The fallback resolves the table from the constant book name rather than from a
                ' configuration object.
                ls_TableName = lo_SystemCLS.GetHeaderTableName(BookName)
            End If
            '--
            If (Not String.IsNullOrEmpty(ls_TableName)) Then
                ' Id is a number, so it is placed in the SQL without quotes; for Id 15 against
                ' table T the text is "Select * from T where Id = 15".
                Dim Mi_DataTable As DataTable = SQLDisconectedSchema.ExecuteDatatable(String.Format("Select * from {0} where {1} = {2}", ls_TableName, "Id", Id), ConnectionString)
                ' Only the first row is mapped; Id is expected to identify one row, so any extra
                ' rows are ignored.
                If ((Mi_DataTable IsNot Nothing) AndAlso (Mi_DataTable.Rows.Count > 0)) Then
                    Dim Mi_DataRow As DataRow = Mi_DataTable.Rows(0)
                    '--
                    Mi_CLS_Schedule = GetEntityObject(Mi_DataRow)
                End If
            End If
        Catch ex As Exception
            Console.WriteLine(String.Format("{0}", ex.Message))
            Throw ex
        End Try
        '--
        Return Mi_CLS_Schedule
    End Function

    ''' <summary>
    ''' Copies one table row into a new CLS_ScheduleAppointmentInfo, column by column; every column
    ''' named here must exist in the row's table, because the DataRow indexer throws when a name is
    ''' missing.
    ''' </summary>
    Public Function GetEntityObject(ByVal Row As DataRow) As CLS_ScheduleAppointmentInfo
        '--
        Try
            ' Fields skipped below keep whatever default the new object gives them, which is what
            ' FindBy compares against to decide which fields were set.
            Dim ScheduleAppointmentInfo As New CLS_ScheduleAppointmentInfo
            '--
            If Row IsNot Nothing Then
                With ScheduleAppointmentInfo
                    ' Nullable numeric and date columns are tested with IsDBNull before conversion
                    ' because CLng and CDate cannot convert DBNull; a NULL leaves the property at
                    ' its default.
                    If Not IsDBNull(Row("Id")) Then .Id = CLng(Row("Id"))
                    If Not IsDBNull(Row("CreationDate")) Then .CreationDate = CDate(Row("CreationDate"))
                    ' Text columns need no null test: DBNull.ToString returns an empty string, so
                    ' a NULL becomes "" and surrounding spaces are trimmed.
                    .ActivityTypeName = Row("ActivityTypeName").ToString().Trim()
                    .AssignedUser = Row("AssignedUser").ToString().Trim()
                    If Not IsDBNull(Row("CancelationDate")) Then .CancelationDate = CDate(Row("CancelationDate"))
                    .Comment = Row("Comment").ToString().Trim()
                    If Not IsDBNull(Row("EndDate")) Then .EndDate = CDate(Row("EndDate"))
                    If Not IsDBNull(Row("EstimatedDate")) Then .EstimatedDate = CDate(Row("EstimatedDate"))
                    .Help1 = Row("Help1").ToString().Trim()
                    If Not IsDBNull(Row("HelpId1")) Then .HelpId1 = CInt(Row("HelpId1"))
                    .Help2 = Row("Help2").ToString().Trim()
                    If Not IsDBNull(Row("HelpId2")) Then .HelpId2 = CInt(Row("HelpId2"))
                    .Help3 = Row("Help3").ToString().Trim()
                    If Not IsDBNull(Row("HelpId3")) Then .HelpId3 = CInt(Row("HelpId3"))
                    .HighPriority = Row("HighPriority").ToString().Trim()
                    If Not IsDBNull(Row("ModificationDate")) Then .ModificationDate = CDate(Row("ModificationDate"))
                    If Not IsDBNull(Row("OriginalDate")) Then .OriginalDate = CDate(Row("OriginalDate"))
                    If Not IsDBNull(Row("ReprogDate")) Then .ReprogDate = CDate(Row("ReprogDate"))
                    If Not IsDBNull(Row("StartDate")) Then .StartDate = CDate(Row("StartDate"))
                    If Not IsDBNull(Row("StartHour")) Then .StartHour = CInt(Row("StartHour"))
                    If Not IsDBNull(Row("StartMinute")) Then .StartMinute = CInt(Row("StartMinute"))
                    ' The stored integer is cast straight to the eStatus enum; a number that
                    ' matches no named member is still accepted as that enum value.
                    If Not IsDBNull(Row("StatusId")) Then .StatusId = CType(Row("StatusId"), CLS_ScheduleAppointmentInfo.eStatus)
                    .SubActivityTypeName = Row("SubActivityTypeName").ToString().Trim()
                    .Supervisor = Row("Supervisor").ToString().Trim()
                    .ScheduleConfigCode = Row("ScheduleConfigCode").ToString().Trim()
                    ' Notify is set only when the column equals 1; NULL, 0 or any other number
                    ' leaves the property at its default. AllDay below follows the same rule.
                    If Not IsDBNull(Row("Notify")) AndAlso Row("Notify") = 1 Then .Notify = True
                    .Resultado = Row("Resultado").ToString().Trim()
                    .Meta = Row("Meta").ToString().Trim()
                    .Supervisor2 = Row("Supervisor2").ToString().Trim()
                    .AsignadoPor = Row("AsignadoPor").ToString().Trim()
                    .Enterado = Row("Enterado").ToString().Trim()
                    '--
                    If Not IsDBNull(Row("AllDay")) AndAlso Row("AllDay") = 1 Then .AllDay = True
                    .Location = Row("Location").ToString().Trim()
                    ' PercentComplete and Type go through ToString and CInt, so a stored value
                    ' that is not a whole number in text form raises a conversion error here.
                    If Not IsDBNull(Row("PercentComplete")) Then .PercentComplete = CInt(Row("PercentComplete").ToString().Trim())
                    '--
                    .ReminderInfo = Row("ReminderInfo").ToString().Trim()
                    If Not IsDBNull(Row("Type")) Then .Type = CInt(Row("Type").ToString().Trim())
                    '--
                End With
            Else
                ' A Nothing row is treated as an error instead of returning an empty object, so
                ' callers never receive a blank appointment.
                Throw New Exception("No se puede llenar el objeto")
            End If
            '--
            Return ScheduleAppointmentInfo
        Catch ex As Exception
            ' Every mapping error, including a missing column or a failed conversion, is logged to
            ' the console and then thrown again to the caller.
            Console.WriteLine(String.Format("{0}", ex.Message))
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Adds a new row for the appointment to the selected book and returns what InsertinBook
    ''' returns. Unlike InsertAppointment, it does not write CancelationDate, EndDate, ReprogDate,
    ''' AllDay, Location, PercentComplete, ReminderInfo or Type.
    ''' </summary>
    Public Function Insert(ByVal SchedulaAppointmentInfo As CLS_ScheduleAppointmentInfo) As Integer
        Try
            Dim Mi_ArrayListColVal As New List(Of CLS_FieldValues)
            '--> CREACIÓN DEL OBJETO DE BASE DE DATOS
            With SchedulaAppointmentInfo
                ' This changes the caller's object: an empty ScheduleConfigCode is filled with the
                ' configured book's Code, both for the stored row and for the caller afterwards.
                If ScheduleConfigInfo IsNot Nothing AndAlso String.IsNullOrEmpty(.ScheduleConfigCode) Then .ScheduleConfigCode = ScheduleConfigInfo.Code
                Mi_ArrayListColVal.Add(New CLS_FieldValues("ActivityTypeName", .ActivityTypeName, ModEnums.FieldType.Texto))
                Mi_ArrayListColVal.Add(New CLS_FieldValues("AssignedUser", .AssignedUser, ModEnums.FieldType.Texto))
                Mi_ArrayListColVal.Add(New CLS_FieldValues("Comment", .Comment, ModEnums.FieldType.Texto))
                ' A date is written only when it is later than 1/1/1901, so an unset Date (year 1)
                ' is left out of the column list and the column is not assigned by this insert.
                If CDate(.EstimatedDate) > #1/1/1901# Then
                    Mi_ArrayListColVal.Add(New CLS_FieldValues("EstimatedDate", CDate(.EstimatedDate), ModEnums.FieldType.Fecha))
                End If
                Mi_ArrayListColVal.Add(New CLS_FieldValues("Help1", .Help1, ModEnums.FieldType.Texto))
                Mi_ArrayListColVal.Add(New CLS_FieldValues("HelpId1", .HelpId1, ModEnums.FieldType.Numero))
                Mi_ArrayListColVal.Add(New CLS_FieldValues("Help2", .Help2, ModEnums.FieldType.Texto))
                Mi_ArrayListColVal.Add(New CLS_FieldValues("HelpId2", .HelpId2, ModEnums.FieldType.Numero))
                Mi_ArrayListColVal.Add(New CLS_FieldValues("Help3", .Help3, ModEnums.FieldType.Texto))
                Mi_ArrayListColVal.Add(New CLS_FieldValues("HelpId3", .HelpId3, ModEnums.FieldType.Numero))
                Mi_ArrayListColVal.Add(New CLS_FieldValues("HighPriority", .HighPriority, ModEnums.FieldType.Texto))
                If CDate(.ModificationDate) > #1/1/1901# Then
                    Mi_ArrayListColVal.Add(New CLS_FieldValues("ModificationDate", CDate(.ModificationDate), ModEnums.FieldType.Fecha))
                End If
                If CDate(.OriginalDate) > #1/1/1901# Then
                    Mi_ArrayListColVal.Add(New CLS_FieldValues("OriginalDate", CDate(.OriginalDate), ModEnums.FieldType.Fecha))
                End If

                If CDate(.StartDate) > #1/1/1901# Then
                    Mi_ArrayListColVal.Add(New CLS_FieldValues("StartDate", CDate(.StartDate), ModEnums.FieldType.Fecha))
                End If
                ' StartHour and StartMinute are declared as text fields here even though they are
                ' read back with CInt; whatever the book function does with Texto values applies
                ' to them.
                Mi_ArrayListColVal.Add(New CLS_FieldValues("StartHour", .StartHour, ModEnums.FieldType.Texto))
                Mi_ArrayListColVal.Add(New CLS_FieldValues("StartMinute", .StartMinute, ModEnums.FieldType.Texto))
                Mi_ArrayListColVal.Add(New CLS_FieldValues("StatusId", .StatusId, ModEnums.FieldType.Numero))
                Mi_ArrayListColVal.Add(New CLS_FieldValues("SubActivityTypeName", .SubActivityTypeName, ModEnums.FieldType.Texto))
                Mi_ArrayListColVal.Add(New CLS_FieldValues("Supervisor", .Supervisor, ModEnums.FieldType.Texto))
                Mi_ArrayListColVal.Add(New CLS_FieldValues("ScheduleConfigCode", .ScheduleConfigCode, ModEnums.FieldType.Texto))
                Mi_ArrayListColVal.Add(New CLS_FieldValues("Resultado", .Resultado, ModEnums.FieldType.Texto))
                '--> Secundario
                Mi_ArrayListColVal.Add(New CLS_FieldValues("AgendaCodeSecundaria", 0, ModEnums.FieldType.Texto))
                ' These secondary reference columns are always written as 0, so an insert cannot
                ' carry secondary links; the same fixed zeros appear in every write method here.
                Mi_ArrayListColVal.Add(New CLS_FieldValues("AppointmentIdSecundaria", 0, ModEnums.FieldType.Numero))
                Mi_ArrayListColVal.Add(New CLS_FieldValues("HelpDocCodeSecundaria", 0, ModEnums.FieldType.Numero))
                Mi_ArrayListColVal.Add(New CLS_FieldValues("HelpDocIdSecundaria", 0, ModEnums.FieldType.Numero))
                Mi_ArrayListColVal.Add(New CLS_FieldValues("HelpDocCodeOriginalSecundaria", 0, ModEnums.FieldType.Numero))
                Mi_ArrayListColVal.Add(New CLS_FieldValues("HelpDocIdOriginalSecundaria", 0, ModEnums.FieldType.Numero))
                Mi_ArrayListColVal.Add(New CLS_FieldValues("AppointmentIdOriginalSecundaria", 0, ModEnums.FieldType.Numero))
                ' Booleans are stored as 1 or 0, matching the "= 1" test that GetEntityObject uses
                ' to read Notify back.
                Mi_ArrayListColVal.Add(New CLS_FieldValues("Notify", IIf(.Notify, 1, 0), ModEnums.FieldType.Numero))
                Mi_ArrayListColVal.Add(New CLS_FieldValues("Meta", .Meta, ModEnums.FieldType.Texto))
                Mi_ArrayListColVal.Add(New CLS_FieldValues("Supervisor2", .Supervisor2, ModEnums.FieldType.Texto))
                Mi_ArrayListColVal.Add(New CLS_FieldValues("AsignadoPor", .AsignadoPor, ModEnums.FieldType.Texto))
                Mi_ArrayListColVal.Add(New CLS_FieldValues("Enterado", .Enterado, ModEnums.FieldType.Texto))

            End With
            '--> GUARDAR EN BASE DE DATOS
            If ScheduleConfigInfo Is Nothing Then
                ' The literal book name here has the same text as BookName, so a row inserted
                ' without configuration lands in the same table that the lookups read.
                Return Functions.InsertinBook("Agenda_Sistema", Mi_ArrayListColVal, Nothing, ConnectionString)
            Else
                Return Functions.InsertinBook(ScheduleConfigInfo.BookId, Mi_ArrayListColVal, Nothing, ConnectionString)
            End If
        Catch ex As Exception
            Console.WriteLine(String.Format("{0} No se pudo insertar los datos del Agenda_Sistema", ex.Message))
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Rewrites the row identified by the object's Id and returns what UpdateinBook returns, or -1
    ''' on any error; errors are logged to the console and not rethrown, so callers must check for
    ''' -1.
    ''' </summary>
    Public Function Update(ByVal ScheduleAppointmentInfo As CLS_ScheduleAppointmentInfo) As Int64
        Try
            Dim Mi_ArrayListColVal As New List(Of CLS_FieldValues)
            '-->
            With ScheduleAppointmentInfo
                If ScheduleConfigInfo IsNot Nothing AndAlso String.IsNullOrEmpty(.ScheduleConfigCode) Then .ScheduleConfigCode = ScheduleConfigInfo.Code
                ' Id is sent among the column values and also passed separately to UpdateinBook as
                ' the row key.
                Mi_ArrayListColVal.Add(New CLS_FieldValues("Id", .Id, ModEnums.FieldType.Numero))
                Mi_ArrayListColVal.Add(New CLS_FieldValues("ActivityTypeName", .ActivityTypeName, ModEnums.FieldType.Texto))
                Mi_ArrayListColVal.Add(New CLS_FieldValues("AssignedUser", .AssignedUser, ModEnums.FieldType.Texto))
                ' The optional dates CancelationDate, EndDate, EstimatedDate, ModificationDate and
                ' ReprogDate use the same after-1901 test as Insert; OriginalDate is not part of
                ' this update.
                If CDate(.CancelationDate) > #1/1/1901# Then
                    Mi_ArrayListColVal.Add(New CLS_FieldValues("CancelationDate", CDate(.CancelationDate), ModEnums.FieldType.Fecha))
                End If
                Mi_ArrayListColVal.Add(New CLS_FieldValues("Comment", .Comment, ModEnums.FieldType.Texto))
                If CDate(.EndDate) > #1/1/1901# Then
                    Mi_ArrayListColVal.Add(New CLS_FieldValues("EndDate", CDate(.EndDate), ModEnums.FieldType.Fecha))
                End If
                If CDate(.EstimatedDate) > #1/1/1901# Then
                    Mi_ArrayListColVal.Add(New CLS_FieldValues("EstimatedDate", CDate(.EstimatedDate), ModEnums.FieldType.Fecha))
                End If
                Mi_ArrayListColVal.Add(New CLS_FieldValues("Help1", .Help1, ModEnums.FieldType.Texto))
                Mi_ArrayListColVal.Add(New CLS_FieldValues("HelpId1", .HelpId1, ModEnums.FieldType.Numero))
                Mi_ArrayListColVal.Add(New CLS_FieldValues("Help2", .Help2, ModEnums.FieldType.Texto))
                Mi_ArrayListColVal.Add(New CLS_FieldValues("HelpId2", .HelpId2, ModEnums.FieldType.Numero))
                Mi_ArrayListColVal.Add(New CLS_FieldValues("Help3", .Help3, ModEnums.FieldType.Texto))
                Mi_ArrayListColVal.Add(New CLS_FieldValues("HelpId3", .HelpId3, ModEnums.FieldType.Numero))
                Mi_ArrayListColVal.Add(New CLS_FieldValues("HighPriority", .HighPriority, ModEnums.FieldType.Texto))
                If CDate(.ModificationDate) > #1/1/1901# Then
                    Mi_ArrayListColVal.Add(New CLS_FieldValues("ModificationDate", CDate(.ModificationDate), ModEnums.FieldType.Fecha))
                End If

                If CDate(.ReprogDate) > #1/1/1901# Then
                    Mi_ArrayListColVal.Add(New CLS_FieldValues("ReprogDate", CDate(.ReprogDate), ModEnums.FieldType.Fecha))
                End If
                ' StartDate is sent without the 1901 test, so an unset StartDate is passed on as
                ' the minimum Date value.
                Mi_ArrayListColVal.Add(New CLS_FieldValues("StartDate", CDate(.StartDate), ModEnums.FieldType.Fecha))
                Mi_ArrayListColVal.Add(New CLS_FieldValues("StartHour", .StartHour, ModEnums.FieldType.Texto))
                Mi_ArrayListColVal.Add(New CLS_FieldValues("StartMinute", .StartMinute, ModEnums.FieldType.Texto))
                Mi_ArrayListColVal.Add(New CLS_FieldValues("StatusId", .StatusId, ModEnums.FieldType.Numero))
                Mi_ArrayListColVal.Add(New CLS_FieldValues("SubActivityTypeName", .SubActivityTypeName, ModEnums.FieldType.Texto))
                Mi_ArrayListColVal.Add(New CLS_FieldValues("Supervisor", .Supervisor, ModEnums.FieldType.Texto))
                Mi_ArrayListColVal.Add(New CLS_FieldValues("ScheduleConfigCode", .ScheduleConfigCode, ModEnums.FieldType.Texto))
                Mi_ArrayListColVal.Add(New CLS_FieldValues("Resultado", .Resultado, ModEnums.FieldType.Texto))
                '--> Secundario
                Mi_ArrayListColVal.Add(New CLS_FieldValues("AgendaCodeSecundaria", 0, ModEnums.FieldType.Texto))
                Mi_ArrayListColVal.Add(New CLS_FieldValues("AppointmentIdSecundaria", 0, ModEnums.FieldType.Numero))
                Mi_ArrayListColVal.Add(New CLS_FieldValues("HelpDocCodeSecundaria", 0, ModEnums.FieldType.Numero))
                Mi_ArrayListColVal.Add(New CLS_FieldValues("HelpDocIdSecundaria", 0, ModEnums.FieldType.Numero))
                Mi_ArrayListColVal.Add(New CLS_FieldValues("HelpDocCodeOriginalSecundaria", 0, ModEnums.FieldType.Numero))
                Mi_ArrayListColVal.Add(New CLS_FieldValues("HelpDocIdOriginalSecundaria", 0, ModEnums.FieldType.Numero))
                Mi_ArrayListColVal.Add(New CLS_FieldValues("AppointmentIdOriginalSecundaria", 0, ModEnums.FieldType.Numero))
                Mi_ArrayListColVal.Add(New CLS_FieldValues("Notify", IIf(.Notify, 1, 0), ModEnums.FieldType.Numero))
                Mi_ArrayListColVal.Add(New CLS_FieldValues("Meta", .Meta, ModEnums.FieldType.Texto))
                Mi_ArrayListColVal.Add(New CLS_FieldValues("Supervisor2", .Supervisor2, ModEnums.FieldType.Texto))
                Mi_ArrayListColVal.Add(New CLS_FieldValues("AsignadoPor", .AsignadoPor, ModEnums.FieldType.Texto))
                Mi_ArrayListColVal.Add(New CLS_FieldValues("Enterado", .Enterado, ModEnums.FieldType.Texto))
            End With
            ' The target table follows the same rule as the read methods, so update an object
            ' through an instance set up with the same ScheduleConfigInfo it was read with.
            If ScheduleConfigInfo Is Nothing Then
                Return Functions.UpdateinBook("Agenda_Sistema", Mi_ArrayListColVal, Nothing, ScheduleAppointmentInfo.Id, ConnectionString)
            Else
                Return Functions.UpdateinBook(ScheduleConfigInfo.BookId, Mi_ArrayListColVal, Nothing, ScheduleAppointmentInfo.Id, ConnectionString)
            End If
        Catch ex As Exception
            Console.WriteLine(String.Format("No se pudo modificar el elemento de la Agenda: {0}", ex.Message))
            ' -1 is the failure signal for this method, distinct from any count or id the book
            ' function returns on success.
            Return -1
        End Try
    End Function

    ''' <summary>
    ''' Query by example: each field of ScheduleAppointment that differs from a freshly created
    ''' CLS_ScheduleAppointmentInfo becomes an equality condition, all joined with AND, and the
    ''' current book's code is always added. Returns Nothing when no row matches, not an empty list.
    ''' </summary>
    Public Function FindBy(ByVal ScheduleAppointment As CLS_ScheduleAppointmentInfo) As List(Of CLS_ScheduleAppointmentInfo)

        ' Stays Nothing unless at least one row is found, so callers must test for Nothing before
        ' iterating.
        Dim MiList_CLS_Schedule As List(Of CLS_ScheduleAppointmentInfo) = Nothing
        Try
            If ScheduleAppointment IsNot Nothing Then
                With ScheduleAppointment
                    '--> Se crea el acceso a las tablas de sistema
                    Dim lo_SystemCLS As New CLS_MAESTRA With {.ConnectionString = ConnectionString}
                    Dim ls_TableName As String
                    Dim BookCode As String = String.Empty
                    ' BookCode is the configured Code, or "Agenda_Sistema" by default, and always
                    ' ends up as the last condition.
                    If ScheduleConfigInfo IsNot Nothing Then
                        ls_TableName = lo_SystemCLS.GetHeaderTableName(ScheduleConfigInfo.BookId)
                        BookCode = ScheduleConfigInfo.Code
                    Else
                        ls_TableName = lo_SystemCLS.GetHeaderTableName(BookName)
                        BookCode = BookName
                    End If
                    '--
                    If (Not String.IsNullOrEmpty(ls_TableName)) Then
                        ' This blank instance supplies the reference values; a field left at its
                        ' default in the example adds no condition, so it cannot be used to search
                        ' for rows that hold that default value.
                        Dim lo_scheduleAppointmentDefault As New CLS_ScheduleAppointmentInfo
                        Dim ls_sqlComplement As New StringBuilder
                        With ScheduleAppointment
                            '--> Crea el complemento para la consulta de la agenda
                            If .ActivityTypeName.Trim.ToUpper <> lo_scheduleAppointmentDefault.ActivityTypeName.Trim.ToUpper Then
                                ' " AND " is added only when a condition already exists, so the
                                ' first condition has no leading joiner; with AssignedUser "user1"
                                ' and StatusId 2 set, the text becomes " AssignedUser = 'user1'
                                ' AND  StatusId = '2' ".
                                If ls_sqlComplement.ToString.Trim <> String.Empty Then ls_sqlComplement.Append(" AND ")
                                ls_sqlComplement.Append(String.Format(" {0} = '{1}' ", "ActivityTypeName", Funciones.sqlEscape(.ActivityTypeName)))
                            End If
                            If .AssignedUser.Trim.ToUpper <> lo_scheduleAppointmentDefault.AssignedUser.Trim.ToUpper Then
                                If ls_sqlComplement.ToString.Trim <> String.Empty Then ls_sqlComplement.Append(" AND ")
                                ls_sqlComplement.Append(String.Format(" {0} = '{1}' ", "AssignedUser", Funciones.sqlEscape(.AssignedUser)))
                            End If
                            ' Dates differing from the default are formatted by sqlDate and
                            ' quoted; the match is exact equality, so a stored time of day must
                            ' match too.
                            If .CancelationDate <> lo_scheduleAppointmentDefault.CancelationDate Then
                                If ls_sqlComplement.ToString.Trim <> String.Empty Then ls_sqlComplement.Append(" AND ")
                                ls_sqlComplement.Append(String.Format(" {0} = '{1}' ", "CancelationDate", sqlDate(.CancelationDate)))
                            End If
                            If .Comment.Trim.ToUpper <> lo_scheduleAppointmentDefault.Comment.Trim.ToUpper Then
                                If ls_sqlComplement.ToString.Trim <> String.Empty Then ls_sqlComplement.Append(" AND ")
                                ls_sqlComplement.Append(String.Format(" {0} = '{1}' ", "Comment", Funciones.sqlEscape(.Comment)))
                            End If
                            If .EndDate <> lo_scheduleAppointmentDefault.EndDate Then
                                If ls_sqlComplement.ToString.Trim <> String.Empty Then ls_sqlComplement.Append(" AND ")
                                ls_sqlComplement.Append(String.Format(" {0} = '{1}' ", "EndDate", sqlDate(.EndDate)))
                            End If
                            If .EstimatedDate <> lo_scheduleAppointmentDefault.EstimatedDate Then
                                If ls_sqlComplement.ToString.Trim <> String.Empty Then ls_sqlComplement.Append(" AND ")
                                ls_sqlComplement.Append(String.Format(" {0} = '{1}' ", "EstimatedDate", sqlDate(.EstimatedDate)))
                            End If
                            If .Help1.Trim.ToUpper <> lo_scheduleAppointmentDefault.Help1.Trim.ToUpper Then
                                If ls_sqlComplement.ToString.Trim <> String.Empty Then ls_sqlComplement.Append(" AND ")
                                ls_sqlComplement.Append(String.Format(" {0} = '{1}' ", "Help1", Funciones.sqlEscape(.Help1)))
                            End If
                            If .HelpId1 <> lo_scheduleAppointmentDefault.HelpId1 Then
                                If ls_sqlComplement.ToString.Trim <> String.Empty Then ls_sqlComplement.Append(" AND ")
                                ls_sqlComplement.Append(String.Format(" {0} = '{1}' ", "HelpId1", .HelpId1))
                            End If
                            If .Help2.Trim.ToUpper <> lo_scheduleAppointmentDefault.Help2.Trim.ToUpper Then
                                If ls_sqlComplement.ToString.Trim <> String.Empty Then ls_sqlComplement.Append(" AND ")
                                ls_sqlComplement.Append(String.Format(" {0} = '{1}' ", "Help2", Funciones.sqlEscape(.Help2)))
                            End If
                            If .HelpId2 <> lo_scheduleAppointmentDefault.HelpId2 Then
                                If ls_sqlComplement.ToString.Trim <> String.Empty Then ls_sqlComplement.Append(" AND ")
                                ls_sqlComplement.Append(String.Format(" {0} = '{1}' ", "HelpId2", .HelpId2))
                            End If
                            If .Help3.Trim.ToUpper <> lo_scheduleAppointmentDefault.Help3.Trim.ToUpper Then
                                If ls_sqlComplement.ToString.Trim <> String.Empty Then ls_sqlComplement.Append(" AND ")
                                ls_sqlComplement.Append(String.Format(" {0} = '{1}' ", "Help3", Funciones.sqlEscape(.Help3)))
                            End If
                            If .HelpId3 <> lo_scheduleAppointmentDefault.HelpId3 Then
                                If ls_sqlComplement.ToString.Trim <> String.Empty Then ls_sqlComplement.Append(" AND ")
                                ls_sqlComplement.Append(String.Format(" {0} = '{1}' ", "HelpId3", .HelpId3))
                            End If
                            If .HighPriority.Trim.ToUpper <> lo_scheduleAppointmentDefault.HighPriority.Trim.ToUpper Then
                                If ls_sqlComplement.ToString.Trim <> String.Empty Then ls_sqlComplement.Append(" AND ")
                                ls_sqlComplement.Append(String.Format(" {0} = '{1}' ", "HighPriority", Funciones.sqlEscape(.HighPriority)))
                            End If
                            ' Id is the only condition written without quotes; the other numeric
                            ' fields such as HelpId1 and StatusId are quoted and left to the
                            ' database to compare.
                            If .Id <> lo_scheduleAppointmentDefault.Id Then
                                If ls_sqlComplement.ToString.Trim <> String.Empty Then ls_sqlComplement.Append(" AND ")
                                ls_sqlComplement.Append(String.Format(" {0} = {1} ", "Id", .Id))
                            End If
                            If .ModificationDate <> lo_scheduleAppointmentDefault.ModificationDate Then
                                If ls_sqlComplement.ToString.Trim <> String.Empty Then ls_sqlComplement.Append(" AND ")
                                ls_sqlComplement.Append(String.Format(" {0} = '{1}' ", "ModificationDate", sqlDate(.ModificationDate)))
                            End If
                            If .OriginalDate <> lo_scheduleAppointmentDefault.OriginalDate Then
                                If ls_sqlComplement.ToString.Trim <> String.Empty Then ls_sqlComplement.Append(" AND ")
                                ls_sqlComplement.Append(String.Format(" {0} = '{1}' ", "OriginalDate", sqlDate(.OriginalDate)))
                            End If
                            If .ReprogDate <> lo_scheduleAppointmentDefault.ReprogDate Then
                                If ls_sqlComplement.ToString.Trim <> String.Empty Then ls_sqlComplement.Append(" AND ")
                                ls_sqlComplement.Append(String.Format(" {0} = '{1}' ", "ReprogDate", sqlDate(.ReprogDate)))
                            End If
                            If .StartDate <> lo_scheduleAppointmentDefault.StartDate Then
                                If ls_sqlComplement.ToString.Trim <> String.Empty Then ls_sqlComplement.Append(" AND ")
                                ls_sqlComplement.Append(String.Format(" {0} = '{1}' ", "StartDate", sqlDate(.StartDate)))
                            End If
                            If .StartHour <> lo_scheduleAppointmentDefault.StartHour Then
                                If ls_sqlComplement.ToString.Trim <> String.Empty Then ls_sqlComplement.Append(" AND ")
                                ls_sqlComplement.Append(String.Format(" {0} = '{1}' ", "StartHour", .StartHour))
                            End If
                            If .StartMinute <> lo_scheduleAppointmentDefault.StartMinute Then
                                If ls_sqlComplement.ToString.Trim <> String.Empty Then ls_sqlComplement.Append(" AND ")
                                ls_sqlComplement.Append(String.Format(" {0} = '{1}' ", "StartMinute", .StartMinute))
                            End If
                            ' The enum is converted to its integer value so the SQL holds the
                            ' stored number, not the member name.
                            If .StatusId <> lo_scheduleAppointmentDefault.StatusId Then
                                If ls_sqlComplement.ToString.Trim <> String.Empty Then ls_sqlComplement.Append(" AND ")
                                ls_sqlComplement.Append(String.Format(" {0} = '{1}' ", "StatusId", CInt(.StatusId)))
                            End If
                            If .SubActivityTypeName.Trim.ToUpper <> lo_scheduleAppointmentDefault.SubActivityTypeName.Trim.ToUpper Then
                                If ls_sqlComplement.ToString.Trim <> String.Empty Then ls_sqlComplement.Append(" AND ")
                                ls_sqlComplement.Append(String.Format(" {0} = '{1}' ", "SubActivityTypeName", Funciones.sqlEscape(.SubActivityTypeName)))
                            End If
                            If .Supervisor.Trim.ToUpper <> lo_scheduleAppointmentDefault.Supervisor.Trim.ToUpper Then
                                If ls_sqlComplement.ToString.Trim <> String.Empty Then ls_sqlComplement.Append(" AND ")
                                ls_sqlComplement.Append(String.Format(" {0} = '{1}' ", "Supervisor", Funciones.sqlEscape(.Supervisor)))
                            End If
                            ' ScheduleConfigCode uses a case-insensitive String.Compare rather
                            ' than Trim, so a Nothing value here does not raise an error the way
                            ' Trim would on the other text fields.
                            If String.Compare(.ScheduleConfigCode, lo_scheduleAppointmentDefault.ScheduleConfigCode, True) <> 0 Then
                                If ls_sqlComplement.ToString.Trim <> String.Empty Then ls_sqlComplement.Append(" AND ")
                                ls_sqlComplement.Append(String.Format(" {0} = '{1}' ", "ScheduleConfigCode", Funciones.sqlEscape(.ScheduleConfigCode)))
                            End If
                        End With
                        '--->
                        If ls_sqlComplement.ToString.Trim <> String.Empty Then ls_sqlComplement.Append(" AND ")
                        ' The book code condition is appended after the example's conditions; if
                        ' the example also set a different ScheduleConfigCode, a row must satisfy
                        ' both, which no single row can.
                        ls_sqlComplement.Append(String.Format("{0} = '{1}'", "ScheduleConfigCode", Funciones.sqlEscape(BookCode)))
                        ' When the example sets no fields, the WHERE clause holds only the book
                        ' code condition and every row of that book is returned.
                        Dim mi_DataTable As DataTable = SQLDisconectedSchema.ExecuteDatatable(String.Format("Select * from {0} where {1} ", ls_TableName, ls_sqlComplement.ToString), ConnectionString)
                        ' Each row is mapped with GetEntityObject(Row), so a mapping error in any
                        ' row aborts the whole search through the catch block.
                        If (mi_DataTable IsNot Nothing) AndAlso (mi_DataTable.Rows.Count > 0) Then
                            MiList_CLS_Schedule = New List(Of CLS_ScheduleAppointmentInfo)
                            For Each mi_DataRow As DataRow In mi_DataTable.Rows
                                MiList_CLS_Schedule.Add(GetEntityObject(mi_DataRow))
                            Next
                        End If
                    Else
                        ' The message names "Agenda_Sistema" even when a configured book was the
                        ' one that failed to resolve.
                        Throw New Exception(String.Format("No existe ningun libro {0} asociado en la configuración", "Agenda_Sistema"))
                    End If
                End With
            Else
                Throw New Exception("No se puede realizar la consulta")
            End If
        Catch ex As Exception
            Dim ls_Message As String = String.Format("Error tratando de obtener una Agenda. {0}", ex.Message)
            Console.WriteLine(ls_Message)
            ' Every failure, including a Nothing example or a Nothing string property hit by Trim,
            ' is rethrown as a new exception whose message carries the original message with a
            ' fixed prefix.
            Throw New Exception(ls_Message)
        End Try
        '--
        Return MiList_CLS_Schedule
    End Function

    ''' <summary>
    ''' Returns every column of the current book's rows that satisfy PredefinedFilter and belong to
    ''' the current book code; the raw DataTable is returned without mapping to objects. Unlike the
    ''' other read methods, there is no try block, so errors reach the caller unchanged.
    ''' </summary>
    Public Function GetSimpleReport(ByVal PredefinedFilter As String) As DataTable
        Dim Mi_DataTable As DataTable = Nothing
        '--> Se crea el acceso a las tablas de sistema
        Dim lo_SystemCLS As New CLS_MAESTRA With {.ConnectionString = ConnectionString}
        Dim ls_TableName As String
        Dim ls_BookCode As String
        '--
        If ScheduleConfigInfo IsNot Nothing Then
            ls_TableName = lo_SystemCLS.GetHeaderTableName(ScheduleConfigInfo.BookId)
            ls_BookCode = ScheduleConfigInfo.Code
        Else
            ls_TableName = lo_SystemCLS.GetHeaderTableName(BookName)
            ls_BookCode = BookName
        End If
        '--
        If (Not String.IsNullOrEmpty(ls_TableName)) Then
            '--> Crea el Filtro
            Dim ls_Filter As New StringBuilder
            ' PredefinedFilter is copied into the WHERE clause verbatim, so it must be a complete
            ' SQL condition over this table's columns; a filter that uses OR should be wrapped in
            ' parentheses by the caller, because the appended AND binds tighter.
            If (Not String.IsNullOrEmpty(PredefinedFilter)) Then
                ls_Filter.Append(PredefinedFilter)
            End If
            '--->
            If Not String.IsNullOrEmpty(ls_Filter.ToString.Trim) Then ls_Filter.Append(" AND ")
            ' With filter "StatusId = 1" and no configuration, the clause becomes "StatusId = 1
            ' AND ScheduleConfigCode = 'Agenda_Sistema'"; with no filter it is only the code
            ' condition.
            ls_Filter.Append(String.Format("{0} = '{1}'", "ScheduleConfigCode", Funciones.sqlEscape(ls_BookCode)))
            '--
            '-->
            Dim ls_sql As New StringBuilder
            ls_sql.Append(String.Format("Select * from {0}", ls_TableName))
            ' The trailing space after the filter is harmless; the statement ends here with no
            ' ORDER BY, so row order is whatever the database returns.
            ls_sql.Append(String.Format(" where {0} ", ls_Filter.ToString))
            '--
            Mi_DataTable = SQLDisconectedSchema.ExecuteDatatable(ls_sql.ToString, ConnectionString)
        Else
            ' An unresolved table raises an error instead of returning Nothing, unlike
            ' GetEntityObject(Id).
            Throw New Exception("No existe una agenda de sistema asociada")
        End If
        '--
        Return Mi_DataTable
    End Function

    ''' <summary>
    ''' Counts the book's rows whose StartDate falls before ReferenceDate, whatever their StatusId.
    ''' This method uses its own ScheduleConfigInfo parameter, which hides the class property of the
    ''' same name, so the instance configuration is ignored here.
    ''' </summary>
    Public Function GetExpiredActivitiesNumber(ByVal ScheduleConfigInfo As CLS_ScheduleConfigInfo, _
                                               ByVal UserLogin As String, _
                                               ByVal ReferenceDate As Date) As Integer
        '--
        '--> Se crea el acceso a las tablas de sistema
        Dim lo_SystemCLS As New CLS_MAESTRA With {.ConnectionString = ConnectionString}
        '-- Se Adiciona el Filtro de agendas
        Dim ls_BookCode As String = String.Empty
        Dim ls_TableName As String
        '--
        If ScheduleConfigInfo IsNot Nothing Then
            ls_TableName = lo_SystemCLS.GetHeaderTableName(ScheduleConfigInfo.BookId)
            ls_BookCode = ScheduleConfigInfo.Code
        Else
            ls_TableName = lo_SystemCLS.GetHeaderTableName(BookName)
            ls_BookCode = BookName
        End If
        '--
        Dim ls_sql As String = String.Format("Select Count(*) From {0} ", ls_TableName)
        '--> Se Adiciona el filtro
        If ScheduleConfigInfo?.IsPublic Then
            ' For a public book every user's rows are counted. ReferenceDate is formatted as
            ' yyyyMMdd without a time part, so the comparison is against midnight of that day and
            ' rows starting earlier that day are excluded.
            ls_sql &= String.Format(" Where StartDate < '{0}' and {1} = '{2}' ", _
                                          Format(ReferenceDate, "yyyyMMdd"), _
                                          "ScheduleConfigCode", _
                                          Funciones.sqlEscape(ls_BookCode))
        Else
            ' This branch is also taken when the parameter is Nothing: the null-conditional
            ' IsPublic then yields Nothing, which If treats as False, so the count is limited to
            ' UserLogin's rows in the default book.
            ls_sql &= String.Format(" Where AssignedUser = '{0}' and StartDate < '{1}' and {2} = '{3}' ", _
                                  Funciones.sqlEscape(UserLogin), _
                                  Format(ReferenceDate, "yyyyMMdd"), _
                                  "ScheduleConfigCode", _
                                  Funciones.sqlEscape(ls_BookCode))
        End If
        '--> Extrae el Número
        Dim Mi_Obj As Object = PROCNASA.DataAccess.SqlHelper.ExecuteScalar(ls_sql, ConnectionString)
        Dim ni_Count As Integer
        ' A Nothing scalar leaves the count at 0, the Integer default.
        If Mi_Obj IsNot Nothing Then
            ni_Count = CInt(Mi_Obj)
        End If
        '--
        Return ni_Count
    End Function

    '--> Fucnions para manejo de Agenda por sistema
    Public Function InsertAppointment(ByVal SchedulaAppointmentInfo As CLS_ScheduleAppointmentInfo) As Integer
        ' Same as Insert, with two differences: it also writes AllDay, Location, PercentComplete,
        ' ReminderInfo and Type, and it writes CancelationDate, EndDate and ReprogDate whenever
        ' they are set.
        Try
            Dim Mi_ArrayListColVal As New List(Of CLS_FieldValues)
            '--> CREACIÓN DEL OBJETO DE BASE DE DATOS
            With SchedulaAppointmentInfo
                If ScheduleConfigInfo IsNot Nothing AndAlso String.IsNullOrEmpty(.ScheduleConfigCode) Then .ScheduleConfigCode = ScheduleConfigInfo.Code
                Mi_ArrayListColVal.Add(New CLS_FieldValues("ActivityTypeName", .ActivityTypeName, ModEnums.FieldType.Texto))
                Mi_ArrayListColVal.Add(New CLS_FieldValues("AssignedUser", .AssignedUser, ModEnums.FieldType.Texto))
                ' This test differs from the 1901 rule: #12:00:00 AM# equals the default Date
                ' value, so any date that has been set is written, including dates before 1901.
                If (CDate(.CancelationDate) <> #12:00:00 AM#) Then Mi_ArrayListColVal.Add(New CLS_FieldValues("CancelationDate", CDate(.CancelationDate), ModEnums.FieldType.Fecha))
                Mi_ArrayListColVal.Add(New CLS_FieldValues("Comment", .Comment, ModEnums.FieldType.Texto))
                If (CDate(.EndDate) <> #12:00:00 AM#) Then Mi_ArrayListColVal.Add(New CLS_FieldValues("EndDate", CDate(.EndDate), ModEnums.FieldType.Fecha))
                If CDate(.EstimatedDate) > #1/1/1901# Then
                    Mi_ArrayListColVal.Add(New CLS_FieldValues("EstimatedDate", CDate(.EstimatedDate), ModEnums.FieldType.Fecha))
                End If
                Mi_ArrayListColVal.Add(New CLS_FieldValues("Help1", .Help1, ModEnums.FieldType.Texto))
                Mi_ArrayListColVal.Add(New CLS_FieldValues("HelpId1", .HelpId1, ModEnums.FieldType.Numero))
                Mi_ArrayListColVal.Add(New CLS_FieldValues("Help2", .Help2, ModEnums.FieldType.Texto))
                Mi_ArrayListColVal.Add(New CLS_FieldValues("HelpId2", .HelpId2, ModEnums.FieldType.Numero))
                Mi_ArrayListColVal.Add(New CLS_FieldValues("Help3", .Help3, ModEnums.FieldType.Texto))
                Mi_ArrayListColVal.Add(New CLS_FieldValues("HelpId3", .HelpId3, ModEnums.FieldType.Numero))
                Mi_ArrayListColVal.Add(New CLS_FieldValues("HighPriority", .HighPriority, ModEnums.FieldType.Texto))
                If CDate(.ModificationDate) > #1/1/1901# Then
                    Mi_ArrayListColVal.Add(New CLS_FieldValues("ModificationDate", CDate(.ModificationDate), ModEnums.FieldType.Fecha))
                End If
                If CDate(.OriginalDate) > #1/1/1901# Then
                    Mi_ArrayListColVal.Add(New CLS_FieldValues("OriginalDate", CDate(.OriginalDate), ModEnums.FieldType.Fecha))
                End If

                ' ReprogDate uses the same set-or-unset test as CancelationDate and EndDate, while
                ' the dates around it keep the 1901 threshold.
                If (CDate(.ReprogDate) <> #12:00:00 AM#) Then Mi_ArrayListColVal.Add(New CLS_FieldValues("ReprogDate", CDate(.ReprogDate), ModEnums.FieldType.Fecha))
                If CDate(.StartDate) > #1/1/1901# Then
                    Mi_ArrayListColVal.Add(New CLS_FieldValues("StartDate", CDate(.StartDate), ModEnums.FieldType.Fecha))
                End If
                Mi_ArrayListColVal.Add(New CLS_FieldValues("StartHour", .StartHour, ModEnums.FieldType.Texto))
                Mi_ArrayListColVal.Add(New CLS_FieldValues("StartMinute", .StartMinute, ModEnums.FieldType.Texto))
                Mi_ArrayListColVal.Add(New CLS_FieldValues("StatusId", .StatusId, ModEnums.FieldType.Numero))
                Mi_ArrayListColVal.Add(New CLS_FieldValues("SubActivityTypeName", .SubActivityTypeName, ModEnums.FieldType.Texto))
                Mi_ArrayListColVal.Add(New CLS_FieldValues("Supervisor", .Supervisor, ModEnums.FieldType.Texto))
                Mi_ArrayListColVal.Add(New CLS_FieldValues("ScheduleConfigCode", .ScheduleConfigCode, ModEnums.FieldType.Texto))
                Mi_ArrayListColVal.Add(New CLS_FieldValues("Resultado", .Resultado, ModEnums.FieldType.Texto))
                '--> Secundario
                Mi_ArrayListColVal.Add(New CLS_FieldValues("AgendaCodeSecundaria", 0, ModEnums.FieldType.Texto))
                Mi_ArrayListColVal.Add(New CLS_FieldValues("AppointmentIdSecundaria", 0, ModEnums.FieldType.Numero))
                Mi_ArrayListColVal.Add(New CLS_FieldValues("HelpDocCodeSecundaria", 0, ModEnums.FieldType.Numero))
                Mi_ArrayListColVal.Add(New CLS_FieldValues("HelpDocIdSecundaria", 0, ModEnums.FieldType.Numero))
                Mi_ArrayListColVal.Add(New CLS_FieldValues("HelpDocCodeOriginalSecundaria", 0, ModEnums.FieldType.Numero))
                Mi_ArrayListColVal.Add(New CLS_FieldValues("HelpDocIdOriginalSecundaria", 0, ModEnums.FieldType.Numero))
                Mi_ArrayListColVal.Add(New CLS_FieldValues("AppointmentIdOriginalSecundaria", 0, ModEnums.FieldType.Numero))
                Mi_ArrayListColVal.Add(New CLS_FieldValues("Notify", IIf(.Notify, 1, 0), ModEnums.FieldType.Numero))
                Mi_ArrayListColVal.Add(New CLS_FieldValues("Meta", .Meta, ModEnums.FieldType.Texto))
                Mi_ArrayListColVal.Add(New CLS_FieldValues("Supervisor2", .Supervisor2, ModEnums.FieldType.Texto))
                Mi_ArrayListColVal.Add(New CLS_FieldValues("AsignadoPor", .AsignadoPor, ModEnums.FieldType.Texto))
                Mi_ArrayListColVal.Add(New CLS_FieldValues("Enterado", .Enterado, ModEnums.FieldType.Texto))
                '--> Espec
                Mi_ArrayListColVal.Add(New CLS_FieldValues("AllDay", IIf(.AllDay, 1, 0), ModEnums.FieldType.Numero))
                ' Location, ReminderInfo, PercentComplete and Type are always written, so their
                ' current values, even defaults, replace nothing but fill the new row.
                Mi_ArrayListColVal.Add(New CLS_FieldValues("Location", .Location, ModEnums.FieldType.Texto))
                Mi_ArrayListColVal.Add(New CLS_FieldValues("PercentComplete", .PercentComplete, ModEnums.FieldType.Numero))
                Mi_ArrayListColVal.Add(New CLS_FieldValues("ReminderInfo", .ReminderInfo, ModEnums.FieldType.Texto))
                Mi_ArrayListColVal.Add(New CLS_FieldValues("Type", .Type, ModEnums.FieldType.Numero))
                '--> GUARDAR EN BASE DE DATOS
            End With
            ' The insert goes to the same table that GetEntityObject and FindBy read for this
            ' configuration, and the InsertinBook result is returned as is.
            If ScheduleConfigInfo Is Nothing Then
                Return Functions.InsertinBook("Agenda_Sistema", Mi_ArrayListColVal, Nothing, ConnectionString)
            Else
                Return Functions.InsertinBook(ScheduleConfigInfo.BookId, Mi_ArrayListColVal, Nothing, ConnectionString)
            End If
        Catch ex As Exception
            Console.WriteLine(String.Format("{0} No se pudo insertar los datos del Agenda_Sistema", ex.Message))
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Full update that also rewrites AllDay, Location, PercentComplete, ReminderInfo and Type;
    ''' like Update, it returns -1 after logging any error instead of throwing.
    ''' </summary>
    Public Function UpdateAppointment(ByVal ScheduleAppointmentInfo As CLS_ScheduleAppointmentInfo) As Int64
        Try
            Dim Mi_ArrayListColVal As New List(Of CLS_FieldValues)
            '-->
            With ScheduleAppointmentInfo
                If ScheduleConfigInfo IsNot Nothing AndAlso String.IsNullOrEmpty(.ScheduleConfigCode) Then .ScheduleConfigCode = ScheduleConfigInfo.Code
                Mi_ArrayListColVal.Add(New CLS_FieldValues("Id", .Id, ModEnums.FieldType.Numero))
                Mi_ArrayListColVal.Add(New CLS_FieldValues("ActivityTypeName", .ActivityTypeName, ModEnums.FieldType.Texto))
                Mi_ArrayListColVal.Add(New CLS_FieldValues("AssignedUser", .AssignedUser, ModEnums.FieldType.Texto))
                ' Here CancelationDate, EndDate and ReprogDate go back to the 1901 threshold, so a
                ' date set by InsertAppointment before 1901 is not rewritten by this update.
                If CDate(.CancelationDate) > #1/1/1901# Then
                    Mi_ArrayListColVal.Add(New CLS_FieldValues("CancelationDate", CDate(.CancelationDate), ModEnums.FieldType.Fecha))
                End If
                Mi_ArrayListColVal.Add(New CLS_FieldValues("Comment", .Comment, ModEnums.FieldType.Texto))

                If CDate(.EndDate) > #1/1/1901# Then
                    Mi_ArrayListColVal.Add(New CLS_FieldValues("EndDate", CDate(.EndDate), ModEnums.FieldType.Fecha))
                End If
                If CDate(.EstimatedDate) > #1/1/1901# Then
                    Mi_ArrayListColVal.Add(New CLS_FieldValues("EstimatedDate", CDate(.EstimatedDate), ModEnums.FieldType.Fecha))
                End If
                Mi_ArrayListColVal.Add(New CLS_FieldValues("Help1", .Help1, ModEnums.FieldType.Texto))
                Mi_ArrayListColVal.Add(New CLS_FieldValues("HelpId1", .HelpId1, ModEnums.FieldType.Numero))
                Mi_ArrayListColVal.Add(New CLS_FieldValues("Help2", .Help2, ModEnums.FieldType.Texto))
                Mi_ArrayListColVal.Add(New CLS_FieldValues("HelpId2", .HelpId2, ModEnums.FieldType.Numero))
                Mi_ArrayListColVal.Add(New CLS_FieldValues("Help3", .Help3, ModEnums.FieldType.Texto))
                Mi_ArrayListColVal.Add(New CLS_FieldValues("HelpId3", .HelpId3, ModEnums.FieldType.Numero))
                Mi_ArrayListColVal.Add(New CLS_FieldValues("HighPriority", .HighPriority, ModEnums.FieldType.Texto))
                If CDate(.ModificationDate) > #1/1/1901# Then
                    Mi_ArrayListColVal.Add(New CLS_FieldValues("ModificationDate", CDate(.ModificationDate), ModEnums.FieldType.Fecha))
                End If
                If CDate(.ReprogDate) > #1/1/1901# Then
                    Mi_ArrayListColVal.Add(New CLS_FieldValues("ReprogDate", CDate(.ReprogDate), ModEnums.FieldType.Fecha))
                End If
                ' StartDate is always sent, even when unset, exactly as in Update.
                Mi_ArrayListColVal.Add(New CLS_FieldValues("StartDate", CDate(.StartDate), ModEnums.FieldType.Fecha))
                Mi_ArrayListColVal.Add(New CLS_FieldValues("StartHour", .StartHour, ModEnums.FieldType.Texto))
                Mi_ArrayListColVal.Add(New CLS_FieldValues("StartMinute", .StartMinute, ModEnums.FieldType.Texto))
                Mi_ArrayListColVal.Add(New CLS_FieldValues("StatusId", .StatusId, ModEnums.FieldType.Numero))
                Mi_ArrayListColVal.Add(New CLS_FieldValues("SubActivityTypeName", .SubActivityTypeName, ModEnums.FieldType.Texto))
                Mi_ArrayListColVal.Add(New CLS_FieldValues("Supervisor", .Supervisor, ModEnums.FieldType.Texto))
                Mi_ArrayListColVal.Add(New CLS_FieldValues("ScheduleConfigCode", .ScheduleConfigCode, ModEnums.FieldType.Texto))
                Mi_ArrayListColVal.Add(New CLS_FieldValues("Resultado", .Resultado, ModEnums.FieldType.Texto))
                '--> Secundario
                Mi_ArrayListColVal.Add(New CLS_FieldValues("AgendaCodeSecundaria", 0, ModEnums.FieldType.Texto))
                Mi_ArrayListColVal.Add(New CLS_FieldValues("AppointmentIdSecundaria", 0, ModEnums.FieldType.Numero))
                Mi_ArrayListColVal.Add(New CLS_FieldValues("HelpDocCodeSecundaria", 0, ModEnums.FieldType.Numero))
                Mi_ArrayListColVal.Add(New CLS_FieldValues("HelpDocIdSecundaria", 0, ModEnums.FieldType.Numero))
                Mi_ArrayListColVal.Add(New CLS_FieldValues("HelpDocCodeOriginalSecundaria", 0, ModEnums.FieldType.Numero))
                Mi_ArrayListColVal.Add(New CLS_FieldValues("HelpDocIdOriginalSecundaria", 0, ModEnums.FieldType.Numero))
                Mi_ArrayListColVal.Add(New CLS_FieldValues("AppointmentIdOriginalSecundaria", 0, ModEnums.FieldType.Numero))
                Mi_ArrayListColVal.Add(New CLS_FieldValues("Notify", IIf(.Notify, 1, 0), ModEnums.FieldType.Numero))
                Mi_ArrayListColVal.Add(New CLS_FieldValues("Meta", .Meta, ModEnums.FieldType.Texto))
                Mi_ArrayListColVal.Add(New CLS_FieldValues("Supervisor2", .Supervisor2, ModEnums.FieldType.Texto))
                Mi_ArrayListColVal.Add(New CLS_FieldValues("AsignadoPor", .AsignadoPor, ModEnums.FieldType.Texto))
                Mi_ArrayListColVal.Add(New CLS_FieldValues("Enterado", .Enterado, ModEnums.FieldType.Texto))
                '--> Espec
                Mi_ArrayListColVal.Add(New CLS_FieldValues("AllDay", IIf(.AllDay, 1, 0), ModEnums.FieldType.Numero))
                Mi_ArrayListColVal.Add(New CLS_FieldValues("Location", .Location, ModEnums.FieldType.Texto))
                Mi_ArrayListColVal.Add(New CLS_FieldValues("PercentComplete", .PercentComplete, ModEnums.FieldType.Numero))
                Mi_ArrayListColVal.Add(New CLS_FieldValues("ReminderInfo", .ReminderInfo, ModEnums.FieldType.Texto))
                Mi_ArrayListColVal.Add(New CLS_FieldValues("Type", .Type, ModEnums.FieldType.Numero))
                '--> GUARDAR EN BASE DE DATOS
            End With
            ' The row key is the object's Id; the same Id also appears first in the column list.
            If ScheduleConfigInfo Is Nothing Then
                Return Functions.UpdateinBook("Agenda_Sistema", Mi_ArrayListColVal, Nothing, ScheduleAppointmentInfo.Id, ConnectionString)
            Else
                Return Functions.UpdateinBook(ScheduleConfigInfo.BookId, Mi_ArrayListColVal, Nothing, ScheduleAppointmentInfo.Id, ConnectionString)
            End If
        Catch ex As Exception
            Console.WriteLine(String.Format("No se pudo modificar el elemento de la Agenda: {0}", ex.Message))
            Return -1
        End Try
    End Function
    ''' <summary>
    ''' Removes an appointment by rewriting its Id column to the negative of its value through
    ''' UpdateinBook, so the row stays in the table; deleting Id 42 stores -42, after which lookups
    ''' by 42 no longer find it.
    ''' </summary>
    Public Function DeleteAppointment(ByVal Id As Integer) As Int64
        Try
            Dim Mi_ArrayListColVal As New List(Of CLS_FieldValues)
            '-->
            Mi_ArrayListColVal.Add(New CLS_FieldValues("Id", -Id, ModEnums.FieldType.Numero))
            '--> GUARDAR EN BASE DE DATOS
            If ScheduleConfigInfo Is Nothing Then
                ' The positive Id is the row key for the update, while the negative value is the
                ' new content of the Id column.
                Return Functions.UpdateinBook("Agenda_Sistema", Mi_ArrayListColVal, Nothing, Id, ConnectionString)
            Else
                Return Functions.UpdateinBook(ScheduleConfigInfo.BookId, Mi_ArrayListColVal, Nothing, Id, ConnectionString)
            End If
        Catch ex As Exception
            Console.WriteLine(String.Format(" No se pudo eliminar la activdad de la Agenda del Sistema: {0}", ex.Message))
            ' Failures are logged and reported as -1, matching the update methods.
            Return -1
        End Try
    End Function


    ''' <summary>
    ''' Returns one DataTable combining UserLogin's rows from every book in SchedulesConfig, each
    ''' book filtered by its own Code. Returns Nothing when the list is Nothing or empty, or when
    ''' UserLogin is Nothing or empty.
    ''' </summary>
    Public Function GetAppointments(ByVal UserLogin As String, ByVal SchedulesConfig As List(Of CLS_ScheduleConfigInfo)) As DataTable
        Dim MiDt_result As DataTable = Nothing
        Dim Mi_Sql As String
        Try
            ' Exit Function returns the function's implicit value, which is Nothing for a
            ' DataTable, so the assignment before it is what callers see only by coincidence of
            ' that default.
            If SchedulesConfig Is Nothing OrElse SchedulesConfig.Count <= 0 Then
                MiDt_result = Nothing
                Exit Function
            End If

            If UserLogin Is Nothing OrElse String.IsNullOrEmpty(UserLogin) Then
                MiDt_result = Nothing
                Exit Function
            End If

            '--> GET HEADER TABLE NAME
            Dim Mi_SystemCLS As New CLS_MAESTRA
            Dim ls_TableName As String
            ls_TableName = Mi_SystemCLS.GetHeaderTableName("Agenda_Sistema")

            '--> GET  SCHIEDULE LIST FOR CONSULT SQL 
            Mi_Sql = String.Empty
            '--> Union from der data book_code for consult
            For Each Schedule As CLS_ScheduleConfigInfo In SchedulesConfig
                ' Each configuration's BookId is resolved to its own table, so the books may live
                ' in different tables.
                Dim ls_BookId = Mi_SystemCLS.GetHeaderTableName(Schedule.BookId)
                ' UNION is inserted only between parts, never before the first. UNION removes
                ' duplicate rows, and every table must return the same number and compatible types
                ' of columns for the combined statement to run.
                If (Not String.IsNullOrEmpty(Mi_Sql)) Then
                    Mi_Sql &= String.Format(" {0} ", "UNION")
                End If
                Mi_Sql &= String.Format(" SELECT * ", "UNION")
                Mi_Sql &= String.Format(" from ", "UNION")
                Mi_Sql &= String.Format(" {0} ", ls_BookId, ls_TableName, "UNION")
                ' For configs A and B and user u, the statement reads roughly "SELECT * from TA
                ' where ScheduleConfigCode = 'A' and AssignedUser = 'u' UNION SELECT * from TB
                ' where ScheduleConfigCode = 'B' and AssignedUser = 'u'".
                Mi_Sql &= String.Format(" where ScheduleConfigCode = '{0}' and AssignedUser = '{1}' ", Funciones.sqlEscape(Schedule.Code), Funciones.sqlEscape(UserLogin))
            Next

            ' This call goes through PROCNASA's SqlHelper rather than SQLDisconectedSchema, which
            ' the other read methods use.
            MiDt_result = PROCNASA.DataAccess.SqlHelper.ExecuteDatatable(Mi_Sql, ConnectionString)
        Catch ex As Exception
            ' Any failure is rethrown as a new exception carrying only the original message with a
            ' fixed prefix.
            Throw New Exception(String.Format("Error al consultar las actividades: {0}", ex.Message))
        End Try
        Return MiDt_result
    End Function

End Class
End Namespace
