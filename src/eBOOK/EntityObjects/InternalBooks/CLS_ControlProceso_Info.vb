Namespace eBook.EntityObjects.InternalBooks

    ''' <summary>
    ''' The control record of one process run (book ControlProcesos, or the Minetra table of that name).
    ''' </summary>
    Public Class CLS_ControlProceso_Info

        Public Property Id As Integer
        Public Property ExecutionKey As String = String.Empty
        Public Property StartDate As Date
        Public Property EndDate As Date
        Public Property Finished As Boolean
        Public Property NotificationSent As Boolean
        Public Property MultiCompany As Boolean

    End Class

End Namespace
