Namespace CRM.EntityObjects
    ''' <summary>The CRM settings record.</summary>
    Public Class CLS_GeneralConfigInfo
        Public Property Id As Integer
        ''' <summary>
        ''' The next client code is kept as text, so any arithmetic on it needs a conversion.
        ''' </summary>
        Public Property ClientNextCode As String
        Public Property AllowFrontReplication As Boolean
    End Class
End Namespace
