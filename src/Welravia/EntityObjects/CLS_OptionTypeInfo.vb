Namespace Welravia.EntityObjects
    ''' <summary>A type of menu option.</summary>
    Public Class CLS_OptionTypeInfo
        Public Enum eMinetraElement
            Menu
            Form
            Report
        End Enum
    End Class
End Namespace
