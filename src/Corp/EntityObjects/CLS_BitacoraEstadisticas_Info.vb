Namespace CORP.EntityObjects
    ''' <summary>A usage-statistics event waiting to be sent.</summary>
    Public Class CLS_BitacoraEstadisticas_Info
        Public Property Id As Integer
        Public Property UserId As Integer
        Public Property CreationDate As Date
        ''' <summary>
        ''' LogType is a plain Integer here, while Welravia's CLS_BitacoraInfo uses its eType enum,
        ''' so values cross between them by number.
        ''' </summary>
        Public Property LogType As Integer
        Public Property Message As String
        Public Property Station As String
        Public Property ModuBita As String
        Public Property FormBita As String
        Public Property UsriniBita As String
        Public Property UsrNameBita As String
        ''' <summary>
        ''' License and ProjectId are what this entry has over CLS_BitacoraInfo, which carries SCC
        ''' instead.
        ''' </summary>
        Public Property License As String
        Public Property ElmtBita As Integer
        Public Property ProjectId As Integer
        ''' <summary>
        ''' On a new object Enviado starts False and SendAttempts starts at 0.
        ''' </summary>
        Public Property Enviado As Boolean
        Public Property Version As String
        Public Property SendAttempts As Integer
    End Class
End Namespace
