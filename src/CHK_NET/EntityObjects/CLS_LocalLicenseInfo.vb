Namespace CHK_NET.EntityObjects
    ''' <summary>The local licence record (kept encrypted).</summary>
    Public Class CLS_LocalLicenseInfo
        Public Property ClientId As String
        Public Property ClientType As String
        Public Property ExpirationDate As Date
        ''' <summary>
        ''' LastVerification is kept apart from ExpirationDate. Either one left unset holds
        ''' Date.MinValue.
        ''' </summary>
        Public Property LastVerification As Date
        Public Property IsLibrary As Boolean
        Public Property LicenseCode As String
        Public Property LicenseId As String
        Public Property LicenseStatus As String
        Public Property LicenseType As String
        ''' <summary>
        ''' MaxProjects and MaxUsers are text here, while CLS_LicenseInfo holds Integer
        ''' MaximumProjects and MaximumUsers, so moving values between the two needs a conversion.
        ''' </summary>
        Public Property MaxProjects As String
        Public Property MaxUsers As String
        Public Property ProductVersion As String
        Public Property ProjectId As Integer
        Public Property ProjectName As String
        Public Property Enabled As Boolean
    End Class
End Namespace
