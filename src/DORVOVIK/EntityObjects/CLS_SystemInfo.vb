Namespace DORVOVIK.EntityObjects
    ''' <summary>A system record of Tbl_Systems.</summary>
    Public Class CLS_SystemInfo
        ''' <summary>
        ''' None of these text properties has a String.Empty default, so any left unset stay
        ''' Nothing.
        ''' </summary>
        Public Property Id As Integer
        Public Property Code As String
        Public Property Description As String
        Public Property WorkingPath As String
    End Class
End Namespace
