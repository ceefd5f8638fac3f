Namespace eBook.EntityObjects.InternalBooks

    ''' <summary>
    ''' An integrator process configuration of the internal book eIntegratorConfig, with the rows of
    ''' its pages and subsets.
    ''' </summary>
    Public Class CLS_IntegratorConfig_Info

        ''' <summary>
        ''' Unlike CLS_IntegradorConfigInfo, which points to its book, view and schedule by Integer
        ''' Id, this class carries them as the strings BookName, ViewKey and ScheduleKey.
        ''' </summary>
        Public Property Id As Integer
        Public Property Key As String = String.Empty
        Public Property Name As String = String.Empty
        Public Property Description As String = String.Empty
        Public Property ShowEmailButton As Boolean
        Public Property SummaryTypeNum As Boolean
        Public Property UseSchedule As Boolean
        Public Property BookName As String = String.Empty
        Public Property ViewKey As String = String.Empty
        Public Property ScheduleKey As String = String.Empty
        Public Property AddProcessId As Integer
        Public Property EditProcessId As Integer
        Public Property DeleteProcessId As Integer
        Public Property RefreshDataTime As Integer
        Public Property AllowUsercustomization As Boolean
        ''' <summary>
        ''' Pages and Subsets are whole DataTables with no initializer, so they are Nothing until
        ''' assigned. This class fixes none of their columns.
        ''' </summary>
        Public Property Pages As DataTable
        Public Property Subsets As DataTable

    End Class

End Namespace
