Namespace eBook.EntityObjects.InternalBooks

    ''' <summary>
    ''' A recipient of a notification (book DestinatariosNotificacion, or the Minetra table Encabezado.DestinatariosNotificacion).
    ''' </summary>
    Public Class CLS_DestinatariosNotificacion_Info

        ''' <summary>
        ''' Stored as its name: U user, R role, A address; NA for any other stored value.
        ''' </summary>
        Public Enum eReceiverType
            NA
            U
            R
            A
        End Enum

        Public Property Id As Integer
        Public Property NotificationCode As String = String.Empty
        Public Property ReceiverCode As String = String.Empty
        Public Property ReceiverType As eReceiverType
        Public Property ReceiverName As String = String.Empty

    End Class

End Namespace
