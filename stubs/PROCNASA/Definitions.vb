' Stand-in for the maker's framework LORVAVEX.PROCNASA (not the real one): names and constants.
Namespace LORVAVEX.PROCNASA

    Public NotInheritable Class Common
        Public Const ERR_NULL_ENTITY As String = "The entity object is Nothing."
        Public Const ERR_NULL_QUERY As String = "The query could not be run: "
    End Class

    Public NotInheritable Class Constants
        Public NotInheritable Class Caracteres
            Public Const CRLF2 As String = vbCrLf & vbCrLf
        End Class
        Public NotInheritable Class Textos
            ' Compared with a template field's type text, so its members are strings.
            Public NotInheritable Class eBookTemplateFieldTypes
                Public Const GRL01 As String = "GRL01"
            End Class
        End Class
    End Class

End Namespace

Namespace LORVAVEX.PROCNASA.Definitions
    Public Enum StandardFields
        Clave
        Description
        Login
        Name
    End Enum
End Namespace

Namespace LORVAVEX.PROCNASA.eBook
    Public NotInheritable Class BaseEntity
        Public Const FIELD_ID As String = "FIELD_ID"
    End Class
End Namespace

Namespace LORVAVEX.PROCNASA.Services.ModuleBasics
    Public NotInheritable Class CLS_Constantes
        Public Enum BooksNames
            RetentionSeries
        End Enum
    End Class
End Namespace
