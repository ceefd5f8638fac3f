' Reads and writes message records by filling resource-string SQL templates with String.Format and
' running them through SqlHelper, using the connection string copied from the global configuration
' when the object is built. Read methods return either raw DataTables, some with integer status
' columns added in memory, or lists of CLS_MessageInfo built row by row by LoadEntity. LoadEntity
' relies on the private enum helpers to turn stored codes into eStatus and eMessageType values.
' Writes are a two-step path: GetInsertScript or GetUpdateString builds the statement, then Insert
' or Update appends a trailing select from the general resources and returns the scalar it yields.
' Most methods print a failure message to the console and throw a new Exception that carries only
' that text, so the inner exception's type and stack trace are dropped.
Imports System.Text
Imports LORVAVEX.PROCNASA
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.PROCNASA.Funciones
Imports LORVAVEX.MINETRA.CoreFoundation.DORVOVIK.EntityObjects

Namespace DORVOVIK.DataLayer
Public Class CLS_Message

    ''' <summary>
    ''' Stays Nothing when the configuration is absent or holds an empty value, so a caller in that
    ''' case must set it before any query method runs.
    ''' </summary>
    Public Property ConnectionString As String
    ''' <summary>
    ''' Both checks are needed: CONFIG is tested for Nothing before its property is read, and an
    ''' empty configured value leaves the property untouched rather than blanking it.
    ''' </summary>
    Sub New()
        If [GLOBAL].CONFIG IsNot Nothing Then
            If Not String.IsNullOrEmpty([GLOBAL].CONFIG.PassConnectionString) Then
                ConnectionString = [GLOBAL].CONFIG.PassConnectionString
            End If
        End If
    End Sub

    ''' <summary>
    ''' The Object from ExecuteScalar is converted implicitly to Integer on return, and UserId is
    ''' the template's only format argument.
    ''' </summary>
    Public Function GetNewMessageCount(UserId As Integer) As Integer
        Try
            Return SqlHelper.ExecuteScalar(String.Format(My.Resources.Message.GetNewMessageCount, UserId), ConnectionString)
        Catch ex As Exception
            Dim msg As String = String.Format(My.Resources.Message.FindByFailure, ex.Message)
            Console.WriteLine(msg)
            Throw New Exception(msg)
        End Try
    End Function

    Public Function GetNewFlagsCount(UserId As Integer) As Integer
        Dim count As Integer

        Try

            ' Hour, minute and second are each formatted with FormatNumber2Digit and joined
            ' through CurrentTimeFormat, so the current time travels to the query as text rather
            ' than as a DateTime.
            Dim curHora As String = String.Format(My.Resources.Message.CurrentTimeFormat, Format(DateTime.Now.TimeOfDay.Hours, My.Resources.Message.FormatNumber2Digit), Format(DateTime.Now.TimeOfDay.Minutes, My.Resources.Message.FormatNumber2Digit), Format(DateTime.Now.TimeOfDay.Seconds, My.Resources.Message.FormatNumber2Digit))
            ' Template arguments, in order: UserId, today's date formatted with FormatDateTime,
            ' and the time string built above.
            count = SqlHelper.ExecuteScalar(String.Format(My.Resources.Message.GetNewFlagsCount, UserId, Format(DateTime.Now, My.Resources.Message.FormatDateTime), curHora), ConnectionString)
        Catch ex As Exception
            Dim msg As String = String.Format(My.Resources.Message.FindByFailure, ex.Message)
            Console.WriteLine(msg)
            Throw New Exception(msg)
        End Try
        Return count
    End Function

    ''' <summary>
    ''' Filters by UserId and by today's date formatted with FormatDate, with no time part. Returns
    ''' an empty list, never Nothing, when the table is Nothing or has no rows.
    ''' </summary>
    Public Function GetNewFlags(UserId As Integer) As List(Of CLS_MessageInfo)
        Try
            Dim dt As DataTable = SqlHelper.ExecuteDatatable(String.Format(My.Resources.Message.GetNewFlags, UserId, Format(DateTime.Now, My.Resources.Message.FormatDate)), ConnectionString)

            Dim lst As New List(Of CLS_MessageInfo)

            If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
                For Each dr As DataRow In dt.Rows
                    lst.Add(LoadEntity(dr))
                Next
            End If

            Return lst
        Catch ex As Exception
            Dim msg As String = String.Format(My.Resources.Message.FindByFailure, ex.Message)
            Console.WriteLine(msg)
            Throw New Exception(msg)
        End Try
    End Function

    ''' <summary>
    ''' Returns Nothing when no row matches; if several rows come back, only the first is mapped.
    ''' </summary>
    Public Function GetMessage(Id As Integer) As CLS_MessageInfo
        Dim _model As CLS_MessageInfo = Nothing
        Try

            Dim dt As DataTable = SqlHelper.ExecuteDatatable(String.Format(My.Resources.Message.GetMessage, Id), ConnectionString)

            If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
                _model = LoadEntity(dt.Rows(0))
            End If

        Catch ex As Exception
            ' Unlike the other reads, failures here are reported through the general LoadFailure
            ' template.
            Dim msg As String = String.Format(My.Resources.General.LoadFailure, ex.Message)
            Console.WriteLine(msg)
            Throw New Exception(msg)
        End Try
        Return _model
    End Function

    ''' <summary>
    ''' Every column named below must exist in the row, or the DataRow indexer throws and the error
    ''' is rewrapped as LoadFailure. Nullable columns are tested with IsDBNull so the entity keeps
    ''' its default value for them. Columns read with ToString turn DBNull into an empty string.
    ''' </summary>
    Private Function LoadEntity(dr As DataRow) As CLS_MessageInfo
        Try
            If dr IsNot Nothing Then
                Dim o As New CLS_MessageInfo
                With o
                    If Not IsDBNull(dr(My.Resources.Message.fieldCreationDate)) Then
                        .CreationDate = dr(My.Resources.Message.fieldCreationDate)
                    End If
                    ' The creation hour is trimmed, so padded fixed-width values come back without
                    ' trailing spaces.
                    .CreationHour = dr(My.Resources.Message.fieldCreationHour).ToString.Trim
                    If Not IsDBNull(dr(My.Resources.Message.fieldDestinationId)) Then
                        .DestinationId = dr(My.Resources.Message.fieldDestinationId)
                    End If

                    If Not IsDBNull(dr(My.Resources.Message.fieldFinalDate)) Then
                        .FinalDate = dr(My.Resources.Message.fieldFinalDate)
                    End If

                    If Not IsDBNull(dr(My.Resources.Message.fieldInitialDate)) Then
                        .InitialDate = dr(My.Resources.Message.fieldInitialDate)
                    End If

                    If Not IsDBNull(dr(My.Resources.Message.fieldId)) Then
                        .Id = dr(My.Resources.Message.fieldId)
                    End If

                    ' The three stored parts of the text are joined through msgPartialFormat.
                    .Message = String.Format(My.Resources.Message.msgPartialFormat, dr(My.Resources.Message.fieldMessage), dr(My.Resources.Message.fieldMensaje2), dr(My.Resources.Message.fieldLocation))
                    ' An empty or DBNull type value makes the helper throw, so a row with no
                    ' message type fails the whole load.
                    .MessageType = LoadEntityEnum(dr(My.Resources.Message.fieldMessageType).ToString)

                    If Not IsDBNull(dr(My.Resources.Message.fieldNeedReadConfirmation)) Then
                        .NeedReadConfirmation = dr(My.Resources.Message.fieldNeedReadConfirmation)
                    End If

                    If Not IsDBNull(dr(My.Resources.Message.fieldSenderId)) Then
                        .SenderId = dr(My.Resources.Message.fieldSenderId)
                    End If
                    .SenderName = dr(My.Resources.Message.fieldSenderName).ToString
                    ' An empty or unrecognised status does not throw here; the helper returns the
                    ' enum's zero value.
                    .Status = LoadEntityStatusEnum(dr(My.Resources.Message.fieldStatus).ToString)
                    ' Asunto is read from fieldMensaje1 and Ubicacion from fieldsubject;
                    ' GetUpdateString writes them back to those same columns, so the pairing must
                    ' be changed in both places together.
                    .Asunto = dr(My.Resources.Message.fieldMensaje1).ToString
                    .Ubicacion = dr(My.Resources.Message.fieldsubject).ToString

                    .ScheduleCode = dr(My.Resources.Message.fieldScheduleCode).ToString

                    If Not IsDBNull(dr(My.Resources.Message.HTMLField)) Then
                        .HTMLField = dr(My.Resources.Message.HTMLField)
                    End If
                    If Not IsDBNull(dr(My.Resources.Message.ActivityId)) Then
                        .ActivityId = dr(My.Resources.Message.ActivityId)
                    End If
                    If Not IsDBNull(dr(My.Resources.Message.fieldIdRead1)) Then
                        .IdConfirmationMessage = dr(My.Resources.Message.fieldIdRead1)
                    End If

                    If Not IsDBNull(dr(My.Resources.Message.fielddstmail)) Then
                        .DestinoMails = dr(My.Resources.Message.fielddstmail)
                    End If

                    If Not IsDBNull(dr(My.Resources.Message.fieldtimei)) Then
                        .InitialHour = dr(My.Resources.Message.fieldtimei)
                    End If

                End With
                Return o
            Else
                ' Thrown inside the Try, so the caller sees NullDataRow wrapped a second time
                ' inside the LoadFailure text.
                Throw New Exception(My.Resources.General.NullDataRow)
            End If

        Catch ex As Exception
            Dim msg As String = String.Format(My.Resources.General.LoadFailure, ex.Message)
            Console.WriteLine(msg)
            Throw New Exception(msg)
        End Try
    End Function

    ''' <summary>
    ''' Builds a query-by-example filter. Each property of MessageInfo is compared with a freshly
    ''' constructed CLS_MessageInfo, and only values that differ add a condition after
    ''' ConditionTrue. A criterion equal to the default therefore cannot be searched for. For
    ''' example, with Id = 42 and every other property at its default, the only condition added is
    ''' FilterNumberFormat(fieldId, 42). Returns Nothing for a Nothing argument and an empty list
    ''' when nothing matches. There is no Try here, so helper errors propagate unchanged.
    ''' </summary>
    Public Function FindBy(MessageInfo As CLS_MessageInfo) As List(Of CLS_MessageInfo)
        Dim _lst As List(Of CLS_MessageInfo) = Nothing
        If MessageInfo IsNot Nothing Then
            Dim conditions As String = My.Resources.General.ConditionTrue
            With New CLS_MessageInfo
                Dim e As CLS_MessageInfo = MessageInfo

                If e.ActivityId <> .ActivityId Then
                    conditions &= String.Format(My.Resources.General.FilterNumberFormat, My.Resources.Message.ActivityId, e.ActivityId)
                End If
                ' The comparison ignores case, so a text that differs from the default only in
                ' letter case adds no filter. Text values pass through sqlEscape before insertion,
                ' while numeric ones are formatted directly.
                If String.Compare(e.Asunto, .Asunto, True) <> 0 Then
                    conditions &= String.Format(My.Resources.General.FilterChar, My.Resources.Message.fieldMensaje1, sqlEscape(e.Asunto))
                End If
                If e.DestinationId <> .DestinationId Then
                    conditions &= String.Format(My.Resources.General.FilterNumberFormat, My.Resources.Message.fieldDestinationId, e.DestinationId)
                End If
                If e.Id <> .Id Then
                    conditions &= String.Format(My.Resources.General.FilterNumberFormat, My.Resources.Message.fieldId, e.Id)
                End If
                If String.Compare(e.Message, .Message, True) <> 0 Then
                    conditions &= String.Format(My.Resources.General.FilterChar, My.Resources.Message.fieldMessage, sqlEscape(e.Message))
                End If
                If e.MessageType <> .MessageType Then
                    conditions &= String.Format(My.Resources.General.FilterChar, My.Resources.Message.fieldMessageType, e.MessageType)
                End If
                If e.SenderId <> .SenderId Then
                    conditions &= String.Format(My.Resources.General.FilterNumberFormat, My.Resources.Message.fieldSenderId, e.SenderId)
                End If
                If e.Status <> .Status Then
                    conditions &= String.Format(My.Resources.General.FilterChar, My.Resources.Message.fieldStatus, e.Status)
                End If
                If String.Compare(e.ScheduleCode, .ScheduleCode, True) <> 0 Then
                    conditions &= String.Format(My.Resources.General.FilterChar, My.Resources.Message.fieldScheduleCode, sqlEscape(e.ScheduleCode))
                End If
                If String.Compare(e.HTMLField, .HTMLField, True) <> 0 Then
                    conditions &= String.Format(My.Resources.General.FilterChar, My.Resources.Message.HTMLField, sqlEscape(e.HTMLField))
                End If
            End With
            ' FindByQuery receives the message source from fromMessage and the accumulated
            ' condition string as its two arguments.
            Dim dt As DataTable = SqlHelper.ExecuteDatatable(String.Format(My.Resources.General.FindByQuery, My.Resources.Message.fromMessage, conditions), ConnectionString)

            _lst = New List(Of CLS_MessageInfo)
            If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
                For Each dr As DataRow In dt.Rows
                    _lst.Add(LoadEntity(dr))
                Next
            End If
        End If

        Return _lst
    End Function

    ''' <summary>
    ''' Returns the user's messages with three integer columns added for display. If the helper
    ''' returns Nothing, the first Columns access throws, and the error is reported through
    ''' GetAllMessageFailure.
    ''' </summary>
    Public Function GetAllMessageByUser(UserId As Integer) As DataTable
        Dim dt As DataTable = Nothing
        Try
            dt = SqlHelper.ExecuteDatatable(String.Format(My.Resources.Message.GetAllMessageByUser, UserId), ConnectionString)


            ' Create columns for adding status data
            Dim colReadState As New DataColumn(My.Resources.Message.fieldAuxIsRead, GetType(Integer))
            Dim colWasReadConfirmated As New DataColumn(My.Resources.Message.fieldWasReadConfirmated, GetType(Integer))
            Dim colNeedsReadConfirmation As New DataColumn(My.Resources.Message.fieldAuxNeedsReadConfirmation, GetType(Integer))


            ' Add mapping column for status data 
            colWasReadConfirmated.DefaultValue = 0
            dt.Columns.Add(colReadState)
            dt.Columns.Add(colWasReadConfirmated)
            dt.Columns.Add(colNeedsReadConfirmation)


            ' Load status Data
            For Each dr As DataRow In dt.Rows

                ' fieldAuxIsRead is 1 when the stored status equals the isNew code and 0
                ' otherwise. Despite its name, 1 marks a new message.
                If dr(My.Resources.Message.fieldStatus) = My.Resources.Message.isNew Then
                    dr(My.Resources.Message.fieldAuxIsRead) = 1
                Else
                    dr(My.Resources.Message.fieldAuxIsRead) = 0
                End If

                ' Sets 1 only when the stored flag equals readConfirmationRequired, and 0 for any
                ' other value.
                If dr(My.Resources.Message.fieldNeedReadConfirmation) = My.Resources.Message.readConfirmationRequired Then
                    dr(My.Resources.Message.fieldAuxNeedsReadConfirmation) = 1
                Else
                    dr(My.Resources.Message.fieldAuxNeedsReadConfirmation) = 0
                End If

            Next

            Return dt
        Catch ex As Exception
            Dim msg As String = String.Format(My.Resources.Message.GetAllMessageFailure, ex.Message)
            Console.WriteLine(msg)
            Throw New Exception(msg)
        End Try
    End Function

    ''' <summary>
    ''' The extra column is added only when rows exist, so an empty result comes back without
    ''' fieldAuxIsRead and callers must allow for that. The column is created without a type and
    ''' seeded with 0 for existing rows through its default value.
    ''' </summary>
    Public Function GetAllSendedMessageByUser(SenderId As Integer) As DataTable
        Try
            Dim dt As DataTable = SqlHelper.ExecuteDatatable(String.Format(My.Resources.Message.GetAllSendedMessageByUser, SenderId), ConnectionString)

            ' Create columns for adding status data 
            If dt IsNot Nothing AndAlso dt.Rows.Count <> 0 Then
                Dim colReadState As New DataColumn(My.Resources.Message.fieldAuxIsRead)

                colReadState.DefaultValue = 0

                dt.Columns.Add(colReadState)
            End If

            Return dt
        Catch ex As Exception
            Dim msg As String = String.Format(My.Resources.Message.GetAllMessageFailure, ex.Message)
            Console.WriteLine(msg)
            Throw New Exception(msg)
        End Try
    End Function

    ''' <summary>
    ''' Returns the flag rows exactly as the helper gives them, with no extra columns; Nothing
    ''' passes straight through.
    ''' </summary>
    Public Function GetAllFlagsByUser(UserId As Integer) As DataTable
        Dim dt As DataTable = Nothing
        Try
            dt = SqlHelper.ExecuteDatatable(String.Format(My.Resources.Message.GetAllFlagsByUser, UserId), ConnectionString)

        Catch ex As Exception
            Dim msg As String = String.Format(My.Resources.Message.GetAllFlagsFailure, ex.Message)
            Console.WriteLine(msg)
            Throw New Exception(msg)
        End Try
        Return dt
    End Function

    ''' <summary>
    ''' Reuses GetAllFlagsByUser and maps each row. Without its own Try, failures arrive already
    ''' wrapped by that method or by LoadEntity.
    ''' </summary>
    Public Function GetFlagsByUser(UserId As Integer) As List(Of CLS_MessageInfo)
        Dim dt As DataTable = GetAllFlagsByUser(UserId)

        Dim lst As New List(Of CLS_MessageInfo)

        If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
            For Each dr As DataRow In dt.Rows
                lst.Add(LoadEntity(dr))
            Next
        End If

        Return lst
    End Function

    ''' <summary>
    ''' Returns an empty string for a Nothing argument. Otherwise it returns the Insert header plus
    ''' one line built from InsertFormat, whose placeholders run 0 to 24 in the argument order
    ''' below. The message text is cut into three 80-character slices with Mid. A 100-character
    ''' message yields characters 1–80, 81–100 and an empty third slice, and any text past character
    ''' 240 is dropped. A date later than 1 January 1950 is formatted through DateFormat; any
    ''' earlier date, including an unset Date, is replaced with the OracleSysDate resource text. The
    ''' current time is passed as argument 3, apart from the entity's own CreationHour at the end.
    ''' </summary>
    Public Function GetInsertScript(MessageInfo As CLS_MessageInfo) As String
        Dim _strQuery As String = String.Empty
        Try
            If MessageInfo IsNot Nothing Then
                Dim e As CLS_MessageInfo = MessageInfo
                Dim _strScript As New StringBuilder(My.Resources.Message.Insert)
                _strScript.AppendLine()
                _strScript.AppendLine(String.Format(My.Resources.Message.InsertFormat, _
                                                   LoadEntityEnum(e.MessageType), _
                                                   e.DestinationId, _
                                                   sqlEscape(e.SenderName), _
                                                   Now.ToShortTimeString, _
                                                   e.SenderId, _
                                                   IIf(e.NeedReadConfirmation, 1, 0), _
                                                   sqlEscape(Mid(e.Message, 1, 80)), _
                                                   sqlEscape(Mid(e.Message, 81, 80)), _
                                                   sqlEscape(Mid(e.Message, 161, 80)), _
                                                   IIf(e.InitialDate > New Date(1950, 1, 1), String.Format(My.Resources.Message.DateFormat, Format(e.InitialDate, My.Resources.Message.FormatDate)), My.Resources.Message.OracleSysDate), _
                                                   IIf(e.FinalDate > New Date(1950, 1, 1), String.Format(My.Resources.Message.DateFormat, Format(e.FinalDate, My.Resources.Message.FormatDate)), My.Resources.Message.OracleSysDate), _
                                                   sqlEscape(e.Asunto), _
                                                   sqlEscape(e.Ubicacion), _
                                                   sqlEscape(e.ScheduleCode), _
                                                   e.ActivityId, _
                                                   sqlEscape(e.HTMLField), _
                                                   e.IdConfirmationMessage, _
                                                   sqlEscape(e.DestinoMails), _
                                                   e.IdHelp1, _
                                                   e.IdHelp2, _
                                                   e.IdHelp3, _
                                                   sqlEscape(e.Ayuda1), _
                                                   sqlEscape(e.Ayuda2), _
                                                   sqlEscape(e.Ayuda3), _
                                                   sqlEscape(e.CreationHour)))

                _strQuery = _strScript.ToString
            End If

        Catch ex As Exception
            Dim msg As String = String.Format(My.Resources.Message.InsertFailure, ex.Message)
            Console.WriteLine(msg)
            Throw New Exception(msg)
        End Try
        Return _strQuery
    End Function

    Public Function Insert(MessageInfo As CLS_MessageInfo) As Integer
        Try
            ' The scalar is whatever InsertSelect returns once the insert has run. For a Nothing
            ' argument the script is empty, so only InsertSelect executes.
            Return SqlHelper.ExecuteScalar(GetInsertScript(MessageInfo) & My.Resources.General.InsertSelect, ConnectionString)
        Catch ex As Exception
            Dim msg As String = String.Format(My.Resources.Message.InsertExecuteFailure, ex.Message)
            Console.WriteLine(msg)
            Throw New Exception(msg)
        End Try
    End Function

    ''' <summary>
    ''' Emits one assignment line per column through FieldFormatChar, FieldFormatDate or
    ''' FieldFormatNumber, then UpdateWhereId with the entity's Id. Status becomes isNew for
    ''' NoLeido, wasReadConfirmated for Leido, and an empty string for any other value. Dates follow
    ''' the same 1950 cutoff as the insert. ActivityId, NeedReadConfirmation and
    ''' IdConfirmationMessage are converted implicitly so they can pass through sqlEscape. Returns
    ''' Nothing for a Nothing argument.
    ''' </summary>
    Public Function GetUpdateString(MessageInfo As CLS_MessageInfo) As String
        Dim _query As String = Nothing
        Try
            If MessageInfo IsNot Nothing Then
                With MessageInfo
                    Dim _strScript As New StringBuilder(My.Resources.Message.UpdateData)
                    _strScript.AppendLine()
                    _strScript.AppendLine(String.Format(My.Resources.Message.FieldFormatChar, My.Resources.Message.fieldStatus, LoadEntityEnum(.Status)))
                    ' Uses the same three 80-character slices as GetInsertScript: fieldMessage,
                    ' fieldMensaje2 and fieldLocation.
                    _strScript.AppendLine(String.Format(My.Resources.Message.FieldFormatChar, My.Resources.Message.fieldMessage, sqlEscape(Mid(.Message, 1, 80))))
                    _strScript.AppendLine(String.Format(My.Resources.Message.FieldFormatChar, My.Resources.Message.fieldMensaje2, sqlEscape(Mid(.Message, 81, 80))))
                    _strScript.AppendLine(String.Format(My.Resources.Message.FieldFormatChar, My.Resources.Message.fieldLocation, sqlEscape(Mid(.Message, 161, 80))))
                    _strScript.AppendLine(String.Format(My.Resources.Message.FieldFormatDate, My.Resources.Message.fieldInitialDate, IIf(.InitialDate > New Date(1950, 1, 1), String.Format(My.Resources.Message.DateFormat, Format(.InitialDate, My.Resources.Message.FormatDate)), My.Resources.Message.OracleSysDate)))
                    _strScript.AppendLine(String.Format(My.Resources.Message.FieldFormatChar, My.Resources.Message.fieldMensaje1, sqlEscape(.Asunto)))
                    _strScript.AppendLine(String.Format(My.Resources.Message.FieldFormatChar, My.Resources.Message.fieldsubject, sqlEscape(.Ubicacion)))
                    _strScript.AppendLine(String.Format(My.Resources.Message.FieldFormatChar, My.Resources.Message.fieldScheduleCode, sqlEscape(.ScheduleCode)))
                    _strScript.AppendLine(String.Format(My.Resources.Message.FieldFormatChar, My.Resources.Message.ActivityId, sqlEscape(.ActivityId)))
                    _strScript.AppendLine(String.Format(My.Resources.Message.FieldFormatDate, My.Resources.Message.fieldFinalDate, IIf(.FinalDate > New Date(1950, 1, 1), String.Format(My.Resources.Message.DateFormat, Format(.FinalDate, My.Resources.Message.FormatDate)), My.Resources.Message.OracleSysDate)))
                    _strScript.AppendLine(String.Format(My.Resources.Message.FieldFormatChar, My.Resources.Message.HTMLField, sqlEscape(.HTMLField)))
                    _strScript.AppendLine(String.Format(My.Resources.Message.FieldFormatChar, My.Resources.Message.fieldNeedReadConfirmation, sqlEscape(.NeedReadConfirmation)))
                    _strScript.AppendLine(String.Format(My.Resources.Message.FieldFormatNumber, My.Resources.Message.fieldIdRead1, sqlEscape(.IdConfirmationMessage)))
                    _strScript.AppendLine(String.Format(My.Resources.Message.UpdateWhereId, .Id))
                    _query = _strScript.ToString
                End With
            End If
        Catch ex As Exception
            Dim msg As String = String.Format(My.Resources.Message.UpdateScriptFailure, ex.Message)
            Console.WriteLine(msg)
            Throw New Exception(msg)
        End Try
        Return _query
    End Function

    Public Function Update(MessageInfo As CLS_MessageInfo) As Integer
        Try
            ' A Nothing script concatenates as an empty string, so for a Nothing argument only
            ' UpdateSelect executes.
            Return SqlHelper.ExecuteScalar(GetUpdateString(MessageInfo) & My.Resources.General.UpdateSelect, ConnectionString)

        Catch ex As Exception
            Dim msg As String = String.Format(My.Resources.Message.UpdateFailure, ex.Message)
            Console.WriteLine(msg)
            Throw New Exception(msg)
        End Try
    End Function

    Public Function Delete(MessageId As Integer) As Integer
        Try
            ' Returns whatever scalar the DeleteSingle template produces for MessageId.
            Return SqlHelper.ExecuteScalar(String.Format(My.Resources.Message.DeleteSingle, MessageId), ConnectionString)
        Catch ex As Exception
            Dim msg As String = String.Format(My.Resources.Message.DeleteFailure, ex.Message)
            Console.WriteLine(msg)
            Throw New Exception(msg)
        End Try
    End Function

#Region "Enum methods"
    ''' <summary>
    ''' Converts a status to its stored code: NoLeido gives isNew and Leido gives
    ''' wasReadConfirmated. Any other value returns an empty string rather than throwing.
    ''' </summary>
    Private Function LoadEntityEnum(value As CLS_MessageInfo.eStatus) As String
        Try
            Dim s As String = String.Empty
            With value
                Select Case value
                    Case .NoLeido
                        s = My.Resources.Message.isNew
                    Case .Leido
                        s = My.Resources.Message.wasReadConfirmated
                End Select
            End With
            Return s
        Catch ex As Exception
            Dim msg As String = String.Format(My.Resources.Message.LoadEntityEnum, ex.Message)
            Console.WriteLine(msg)
            Throw New Exception(msg)
        End Try
    End Function

    ''' <summary>
    ''' Converts a message type to its stored code, msgNormal or msgFlag. Any other value returns an
    ''' empty string.
    ''' </summary>
    Private Function LoadEntityEnum(value As CLS_MessageInfo.eMessageType) As String
        Try
            Dim s As String = String.Empty
            With value
                Select Case value
                    Case .msgNormal
                        s = My.Resources.Message.msgNormal
                    Case .msgFlag
                        s = My.Resources.Message.msgFlag
                End Select
            End With
            Return s
        Catch ex As Exception
            Dim msg As String = String.Format(My.Resources.Message.LoadEntityEnum, ex.Message)
            Console.WriteLine(msg)
            Throw New Exception(msg)
        End Try
    End Function

    ''' <summary>
    ''' An empty or Nothing code throws MessageStatusEmptyError, which reaches the caller wrapped in
    ''' LoadEntityEnumFailure. A non-empty code matching neither resource falls out of the Select
    ''' and returns the enum's zero value.
    ''' </summary>
    Private Function LoadEntityEnum(ByVal value As String) As CLS_MessageInfo.eMessageType
        Try
            If Not String.IsNullOrEmpty(value) Then
                Select Case value
                    Case My.Resources.Message.msgNormal
                        Return CLS_MessageInfo.eMessageType.msgNormal
                    Case My.Resources.Message.msgFlag
                        Return CLS_MessageInfo.eMessageType.msgFlag
                End Select
            Else
                Throw New Exception(My.Resources.Message.MessageStatusEmptyError)
            End If
        Catch ex As Exception
            Dim msg As String = String.Format(My.Resources.Message.LoadEntityEnumFailure, ex.Message)
            Console.WriteLine(msg)
            Throw New Exception(msg)
        End Try
    End Function

    ''' <summary>
    ''' Unlike the message-type parser, an empty code does not throw. Empty and unrecognised codes
    ''' both return the enum's zero value.
    ''' </summary>
    Private Function LoadEntityStatusEnum(ByVal value As String) As CLS_MessageInfo.eStatus
        Try
            If Not String.IsNullOrEmpty(value) Then
                Select Case value
                    Case My.Resources.Message.wasReadConfirmated
                        Return CLS_MessageInfo.eStatus.Leido
                    Case My.Resources.Message.isNew
                        Return CLS_MessageInfo.eStatus.NoLeido
                End Select
            End If
        Catch ex As Exception
            Dim msg As String = String.Format(My.Resources.Message.LoadEntityStatusEnumFailure, ex.Message)
            Console.WriteLine(msg)
            Throw New Exception(msg)
        End Try
    End Function
#End Region

    Public Function SetNotReaded(Id As Integer) As Integer
        Try
            ' The template receives the status column name and the message Id, in that order.
            Return SqlHelper.ExecuteScalar(String.Format(My.Resources.Message.SetNotReaded, My.Resources.Message.fieldStatus, Id), ConnectionString)
        Catch ex As Exception
            Dim msg As String = String.Format(My.Resources.Message.UpdateFailure, ex.Message)
            Console.WriteLine(msg)
            Throw New Exception(msg)
        End Try
    End Function

    Public Sub DeleteAllMessage()
        Try
            ' String.Format is called with no arguments, but it still parses the template, so
            ' literal braces in DeleteAll must be doubled. The scalar result is discarded.
            SqlHelper.ExecuteScalar(String.Format(My.Resources.Message.DeleteAll), ConnectionString)
        Catch ex As Exception
            Dim msg As String = String.Format(My.Resources.Message.UpdateFailure, ex.Message)
            Console.WriteLine(msg)
            Throw New Exception(msg)
        End Try
    End Sub



    Public Function DeleteSendedMail(Id As Integer) As Integer
        Try
            ' Runs the UpdateHideSendedMessage template for Id. Unlike the other methods, it
            ' writes nothing to the console and rethrows only the original message text.
            Return SqlHelper.ExecuteScalar(String.Format(My.Resources.Message.UpdateHideSendedMessage, Id), ConnectionString)
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Function
End Class
End Namespace
