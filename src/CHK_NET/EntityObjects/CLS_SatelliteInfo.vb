Namespace CHK_NET.EntityObjects
    ''' <summary>An installed satellite program with its licence data.</summary>
    Public Class CLS_SatelliteInfo
        Public Property ProgramCode As String
        Public Property SerialKey As String
        Public Property CreationDate As Date
        ''' <summary>
        ''' IsActive and LicenseEnabled are separate flags, and both start False.
        ''' </summary>
        Public Property IsActive As Boolean
        ''' <summary>
        ''' An ExpirationDate or VerificationDate left unset holds Date.MinValue.
        ''' </summary>
        Public Property ExpirationDate As Date
        Public Property VerificationDate As Date
        Public Property Version As String
        Public Property LicenseEnabled As Boolean
    End Class
End Namespace
