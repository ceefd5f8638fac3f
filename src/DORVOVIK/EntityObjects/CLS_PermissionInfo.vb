Namespace DORVOVIK.EntityObjects
    ''' <summary>A permission definition of a system.</summary>
    Public Class CLS_PermissionInfo
        Public Property Id As Integer
        Public Property Index As Integer
        Public Property Description As String
        Public Property SystemId As Integer
    End Class
End Namespace
