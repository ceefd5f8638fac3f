Namespace eBook.EntityObjects.InternalBooks

    ''' <summary>
    ''' An integrador screen of the internal book iIntegradorConfig: its book and view, and which
    ''' operations the system (Sys*) and the user (No*) allow.
    ''' </summary>
    Public Class CLS_IntegradorConfigInfo

        Public Property Id As Integer
        Public Property Clave As String = String.Empty
        Public Property Nombre As String = String.Empty
        Public Property Descripcion As String = String.Empty
        Public Property UsarAgenda As Boolean
        Public Property BookId As Integer
        Public Property ViewId As Integer
        Public Property ScheduleId As Integer
        Public Property ShowEmailButton As Boolean
        Public Property SysAdd As Integer
        Public Property NoAdd As Integer
        Public Property SysEdit As Integer
        Public Property NoEdit As Integer
        Public Property SysDelete As Integer
        Public Property NoDelete As Integer
        Public Property SysTracing As Integer
        Public Property NoTracing As Integer
        Public Property SysTools As Integer
        Public Property NoTools As Integer
        Public Property AutoSummaryTypeNum As Boolean

    End Class

End Namespace
