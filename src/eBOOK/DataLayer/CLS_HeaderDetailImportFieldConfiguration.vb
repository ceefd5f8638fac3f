Namespace eBOOK.DataLayer
    ''' <summary>
    ''' Plain holder of three string properties, each Nothing until set, with no validation.
    ''' </summary>
    Public Class CLS_HeaderDetailImportFieldConfiguration
        Public Property ConfigType As String
        Public Property SourceField As String
        Public Property TargetField As String
    End Class
End Namespace
