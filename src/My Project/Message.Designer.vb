Option Strict On
Option Explicit On

Namespace My.Resources

    Friend Class Message

        Private Shared ReadOnly ResourceManager As New Global.System.Resources.ResourceManager("LORVAVEX.MINETRA.CoreFoundation.Message", GetType(Message).Assembly)

        Friend Shared ReadOnly Property ActivityId() As String
            Get
                Return ResourceManager.GetString("ActivityId")
            End Get
        End Property

        Friend Shared ReadOnly Property CurrentTimeFormat() As String
            Get
                Return ResourceManager.GetString("CurrentTimeFormat")
            End Get
        End Property

        Friend Shared ReadOnly Property DateFormat() As String
            Get
                Return ResourceManager.GetString("DateFormat")
            End Get
        End Property

        Friend Shared ReadOnly Property DeleteAll() As String
            Get
                Return ResourceManager.GetString("DeleteAll")
            End Get
        End Property

        Friend Shared ReadOnly Property DeleteFailure() As String
            Get
                Return ResourceManager.GetString("DeleteFailure")
            End Get
        End Property

        Friend Shared ReadOnly Property DeleteSingle() As String
            Get
                Return ResourceManager.GetString("DeleteSingle")
            End Get
        End Property

        Friend Shared ReadOnly Property FieldFormatChar() As String
            Get
                Return ResourceManager.GetString("FieldFormatChar")
            End Get
        End Property

        Friend Shared ReadOnly Property FieldFormatDate() As String
            Get
                Return ResourceManager.GetString("FieldFormatDate")
            End Get
        End Property

        Friend Shared ReadOnly Property FieldFormatNumber() As String
            Get
                Return ResourceManager.GetString("FieldFormatNumber")
            End Get
        End Property

        Friend Shared ReadOnly Property FindByFailure() As String
            Get
                Return ResourceManager.GetString("FindByFailure")
            End Get
        End Property

        Friend Shared ReadOnly Property FormatDate() As String
            Get
                Return ResourceManager.GetString("FormatDate")
            End Get
        End Property

        Friend Shared ReadOnly Property FormatDateTime() As String
            Get
                Return ResourceManager.GetString("FormatDateTime")
            End Get
        End Property

        Friend Shared ReadOnly Property FormatNumber2Digit() As String
            Get
                Return ResourceManager.GetString("FormatNumber2Digit")
            End Get
        End Property

        Friend Shared ReadOnly Property GetAllFlagsByUser() As String
            Get
                Return ResourceManager.GetString("GetAllFlagsByUser")
            End Get
        End Property

        Friend Shared ReadOnly Property GetAllFlagsFailure() As String
            Get
                Return ResourceManager.GetString("GetAllFlagsFailure")
            End Get
        End Property

        Friend Shared ReadOnly Property GetAllMessageByUser() As String
            Get
                Return ResourceManager.GetString("GetAllMessageByUser")
            End Get
        End Property

        Friend Shared ReadOnly Property GetAllMessageFailure() As String
            Get
                Return ResourceManager.GetString("GetAllMessageFailure")
            End Get
        End Property

        Friend Shared ReadOnly Property GetAllSendedMessageByUser() As String
            Get
                Return ResourceManager.GetString("GetAllSendedMessageByUser")
            End Get
        End Property

        Friend Shared ReadOnly Property GetMessage() As String
            Get
                Return ResourceManager.GetString("GetMessage")
            End Get
        End Property

        Friend Shared ReadOnly Property GetNewFlags() As String
            Get
                Return ResourceManager.GetString("GetNewFlags")
            End Get
        End Property

        Friend Shared ReadOnly Property GetNewFlagsCount() As String
            Get
                Return ResourceManager.GetString("GetNewFlagsCount")
            End Get
        End Property

        Friend Shared ReadOnly Property GetNewMessageCount() As String
            Get
                Return ResourceManager.GetString("GetNewMessageCount")
            End Get
        End Property

        Friend Shared ReadOnly Property HTMLField() As String
            Get
                Return ResourceManager.GetString("HTMLField")
            End Get
        End Property

        Friend Shared ReadOnly Property Insert() As String
            Get
                Return ResourceManager.GetString("Insert")
            End Get
        End Property

        Friend Shared ReadOnly Property InsertExecuteFailure() As String
            Get
                Return ResourceManager.GetString("InsertExecuteFailure")
            End Get
        End Property

        Friend Shared ReadOnly Property InsertFailure() As String
            Get
                Return ResourceManager.GetString("InsertFailure")
            End Get
        End Property

        Friend Shared ReadOnly Property InsertFormat() As String
            Get
                Return ResourceManager.GetString("InsertFormat")
            End Get
        End Property

        Friend Shared ReadOnly Property LoadEntityEnum() As String
            Get
                Return ResourceManager.GetString("LoadEntityEnum")
            End Get
        End Property

        Friend Shared ReadOnly Property LoadEntityEnumFailure() As String
            Get
                Return ResourceManager.GetString("LoadEntityEnumFailure")
            End Get
        End Property

        Friend Shared ReadOnly Property LoadEntityStatusEnumFailure() As String
            Get
                Return ResourceManager.GetString("LoadEntityStatusEnumFailure")
            End Get
        End Property

        Friend Shared ReadOnly Property MessageStatusEmptyError() As String
            Get
                Return ResourceManager.GetString("MessageStatusEmptyError")
            End Get
        End Property

        Friend Shared ReadOnly Property OracleSysDate() As String
            Get
                Return ResourceManager.GetString("OracleSysDate")
            End Get
        End Property

        Friend Shared ReadOnly Property SetNotReaded() As String
            Get
                Return ResourceManager.GetString("SetNotReaded")
            End Get
        End Property

        Friend Shared ReadOnly Property UpdateData() As String
            Get
                Return ResourceManager.GetString("UpdateData")
            End Get
        End Property

        Friend Shared ReadOnly Property UpdateFailure() As String
            Get
                Return ResourceManager.GetString("UpdateFailure")
            End Get
        End Property

        Friend Shared ReadOnly Property UpdateHideSendedMessage() As String
            Get
                Return ResourceManager.GetString("UpdateHideSendedMessage")
            End Get
        End Property

        Friend Shared ReadOnly Property UpdateScriptFailure() As String
            Get
                Return ResourceManager.GetString("UpdateScriptFailure")
            End Get
        End Property

        Friend Shared ReadOnly Property UpdateWhereId() As String
            Get
                Return ResourceManager.GetString("UpdateWhereId")
            End Get
        End Property

        Friend Shared ReadOnly Property fieldAuxIsRead() As String
            Get
                Return ResourceManager.GetString("fieldAuxIsRead")
            End Get
        End Property

        Friend Shared ReadOnly Property fieldAuxNeedsReadConfirmation() As String
            Get
                Return ResourceManager.GetString("fieldAuxNeedsReadConfirmation")
            End Get
        End Property

        Friend Shared ReadOnly Property fieldCreationDate() As String
            Get
                Return ResourceManager.GetString("fieldCreationDate")
            End Get
        End Property

        Friend Shared ReadOnly Property fieldCreationHour() As String
            Get
                Return ResourceManager.GetString("fieldCreationHour")
            End Get
        End Property

        Friend Shared ReadOnly Property fieldDestinationId() As String
            Get
                Return ResourceManager.GetString("fieldDestinationId")
            End Get
        End Property

        Friend Shared ReadOnly Property fieldFinalDate() As String
            Get
                Return ResourceManager.GetString("fieldFinalDate")
            End Get
        End Property

        Friend Shared ReadOnly Property fieldId() As String
            Get
                Return ResourceManager.GetString("fieldId")
            End Get
        End Property

        Friend Shared ReadOnly Property fieldIdRead1() As String
            Get
                Return ResourceManager.GetString("fieldIdRead1")
            End Get
        End Property

        Friend Shared ReadOnly Property fieldInitialDate() As String
            Get
                Return ResourceManager.GetString("fieldInitialDate")
            End Get
        End Property

        Friend Shared ReadOnly Property fieldLocation() As String
            Get
                Return ResourceManager.GetString("fieldLocation")
            End Get
        End Property

        Friend Shared ReadOnly Property fieldMensaje1() As String
            Get
                Return ResourceManager.GetString("fieldMensaje1")
            End Get
        End Property

        Friend Shared ReadOnly Property fieldMensaje2() As String
            Get
                Return ResourceManager.GetString("fieldMensaje2")
            End Get
        End Property

        Friend Shared ReadOnly Property fieldMessage() As String
            Get
                Return ResourceManager.GetString("fieldMessage")
            End Get
        End Property

        Friend Shared ReadOnly Property fieldMessageType() As String
            Get
                Return ResourceManager.GetString("fieldMessageType")
            End Get
        End Property

        Friend Shared ReadOnly Property fieldNeedReadConfirmation() As String
            Get
                Return ResourceManager.GetString("fieldNeedReadConfirmation")
            End Get
        End Property

        Friend Shared ReadOnly Property fieldScheduleCode() As String
            Get
                Return ResourceManager.GetString("fieldScheduleCode")
            End Get
        End Property

        Friend Shared ReadOnly Property fieldSenderId() As String
            Get
                Return ResourceManager.GetString("fieldSenderId")
            End Get
        End Property

        Friend Shared ReadOnly Property fieldSenderName() As String
            Get
                Return ResourceManager.GetString("fieldSenderName")
            End Get
        End Property

        Friend Shared ReadOnly Property fieldStatus() As String
            Get
                Return ResourceManager.GetString("fieldStatus")
            End Get
        End Property

        Friend Shared ReadOnly Property fieldWasReadConfirmated() As String
            Get
                Return ResourceManager.GetString("fieldWasReadConfirmated")
            End Get
        End Property

        Friend Shared ReadOnly Property fielddstmail() As String
            Get
                Return ResourceManager.GetString("fielddstmail")
            End Get
        End Property

        Friend Shared ReadOnly Property fieldsubject() As String
            Get
                Return ResourceManager.GetString("fieldsubject")
            End Get
        End Property

        Friend Shared ReadOnly Property fieldtimei() As String
            Get
                Return ResourceManager.GetString("fieldtimei")
            End Get
        End Property

        Friend Shared ReadOnly Property fromMessage() As String
            Get
                Return ResourceManager.GetString("fromMessage")
            End Get
        End Property

        Friend Shared ReadOnly Property isNew() As String
            Get
                Return ResourceManager.GetString("isNew")
            End Get
        End Property

        Friend Shared ReadOnly Property msgFlag() As String
            Get
                Return ResourceManager.GetString("msgFlag")
            End Get
        End Property

        Friend Shared ReadOnly Property msgNormal() As String
            Get
                Return ResourceManager.GetString("msgNormal")
            End Get
        End Property

        Friend Shared ReadOnly Property msgPartialFormat() As String
            Get
                Return ResourceManager.GetString("msgPartialFormat")
            End Get
        End Property

        Friend Shared ReadOnly Property readConfirmationRequired() As String
            Get
                Return ResourceManager.GetString("readConfirmationRequired")
            End Get
        End Property

        Friend Shared ReadOnly Property wasReadConfirmated() As String
            Get
                Return ResourceManager.GetString("wasReadConfirmated")
            End Get
        End Property
    End Class
End Namespace
