Namespace eBook.EntityObjects

    ''' <summary>
    ''' An activity-log entry of CLS_Bitacora.
    ''' </summary>
    Public Class CLS_Bitacora_Info

        Public Property Id As Integer
        ''' <summary>
        ''' Has no initializer, so a new entry holds Date.MinValue (year 1) until a date is
        ''' assigned.
        ''' </summary>
        Public Property LogDate As Date
        Public Property LogType As Integer
        Public Property Message As String = String.Empty
        Public Property UserId As Integer

    End Class

End Namespace
