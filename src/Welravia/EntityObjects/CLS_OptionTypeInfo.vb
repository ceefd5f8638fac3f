Namespace Welravia.EntityObjects

    ''' <summary>
    ''' An option type of the Minetra menus.
    ''' </summary>
    Public Class CLS_OptionTypeInfo

        ''' <summary>
        ''' The kind of Minetra element an option opens.
        ''' </summary>
        Public Enum eMinetraElement
            None = 0
            Program = 1
            Report = 2
        End Enum

    End Class

End Namespace
