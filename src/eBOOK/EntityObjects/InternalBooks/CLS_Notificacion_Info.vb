Namespace eBook.EntityObjects.InternalBooks

    ''' <summary>
    ''' A notification definition (internal book Notificaciones; notificacion in the Minetra database).
    ''' </summary>
    Public Class CLS_Notificacion_Info

        ''' <summary>Stored by its name in Id_Medio_Envio.</summary>
        Public Enum eSendingMethod
            ''' <summary>
            ''' The member's name is what gets stored, so renaming a member such as Emeail would
            ''' stop existing rows from matching it. None is also what SendingMethod holds on a new
            ''' instance.
            ''' </summary>
            None
            Emeail
            SMS
            WhatsApp
        End Enum

        Public Property Id As Integer
        Public Property NotificationCode As String = String.Empty
        Public Property ProcessCode As String = String.Empty
        Public Property Name As String = String.Empty
        Public Property Description As String = String.Empty
        Public Property SendingMethod As eSendingMethod
        Public Property EmailTemplateName As String = String.Empty
        ''' <summary>
        ''' VariableId and NumberFieldsToDisplay start at 0. The Table*, GroupFieldDetails, Sender
        ''' and SendingRule strings start empty rather than Nothing.
        ''' </summary>
        Public Property VariableId As Integer
        Public Property AttachResult As Boolean
        Public Property TableFields As String = String.Empty
        Public Property TableFieldsdetails As String = String.Empty
        Public Property Sender As String = String.Empty
        Public Property SendingRule As String = String.Empty
        Public Property GroupFieldDetails As String = String.Empty
        Public Property NumberFieldsToDisplay As Integer

    End Class

End Namespace
