Namespace DORVOVIK.EntityObjects
    ''' <summary>An internal message or flag between users of the Pass database.</summary>
    Public Class CLS_MessageInfo

        ''' <summary>
        ''' msgNormal is 0, so a new message is normal until MessageType is set.
        ''' </summary>
        Public Enum eMessageType
            msgNormal
            msgFlag
        End Enum

        ''' <summary>
        ''' NoLeido is 0, so a new message starts unread.
        ''' </summary>
        Public Enum eStatus
            NoLeido
            Leido
        End Enum

        Public Property Id As Integer
        Public Property MessageType As eMessageType
        Public Property Status As eStatus
        Public Property DestinationId As Integer
        Public Property SenderId As Integer
        Public Property SenderName As String
        Public Property Message As String
        Public Property Asunto As String
        Public Property Ubicacion As String
        Public Property ScheduleCode As String
        Public Property HTMLField As String
        Public Property ActivityId As Integer
        ''' <summary>
        ''' NeedReadConfirmation starts False, and IdConfirmationMessage and the IdHelp fields start
        ''' at 0.
        ''' </summary>
        Public Property NeedReadConfirmation As Boolean
        Public Property IdConfirmationMessage As Integer
        Public Property DestinoMails As String
        Public Property CreationDate As Date
        ''' <summary>
        ''' Hours are held as text apart from their Date fields, and FinalDate has no hour field
        ''' beside it.
        ''' </summary>
        Public Property CreationHour As String
        Public Property InitialDate As Date
        Public Property InitialHour As String
        Public Property FinalDate As Date
        Public Property IdHelp1 As Integer
        Public Property IdHelp2 As Integer
        Public Property IdHelp3 As Integer
        Public Property Ayuda1 As String
        Public Property Ayuda2 As String
        Public Property Ayuda3 As String

    End Class
End Namespace
