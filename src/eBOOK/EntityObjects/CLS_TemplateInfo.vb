Namespace eBook.EntityObjects

    ''' <summary>
    ''' A template (a row of CONF_DOC); the data layer uses only its type.
    ''' </summary>
    Public Class CLS_TemplateInfo

        ''' <summary>TIPO_DOC, stored as its number; the code names no value.</summary>
        Public Enum eType
            Template = 0
        End Enum

    End Class

End Namespace
