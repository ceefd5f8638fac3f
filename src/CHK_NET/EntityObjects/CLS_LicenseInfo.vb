Namespace CHK_NET.EntityObjects
    ''' <summary>The licence data pushed to the Minetra database.</summary>
    Public Class CLS_LicenseInfo
        Public Property SerialKey As String
        Public Property MaximumProjects As Integer
        Public Property MaximumUsers As Integer
        Public Property ExpirationDate As Date
    End Class
End Namespace
