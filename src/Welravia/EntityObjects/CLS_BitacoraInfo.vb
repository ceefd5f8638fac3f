Namespace Welravia.EntityObjects
    ''' <summary>An entry of a log (bitácora).</summary>
    Public Class CLS_BitacoraInfo
        Public Enum eType
            Information
            Warning
            [Error]
        End Enum
    End Class
End Namespace
