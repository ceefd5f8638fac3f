Namespace Welravia.EntityObjects

    ''' <summary>
    ''' An option type (executable) of PROC.OPTIONTYPE. Texts start empty: FindBy filters on what differs from a new object.
    ''' </summary>
    Public Class CLS_OptionTypeInfo

        ''' <summary>The Minetra element an audit entry or a button refers to, stored as its number.</summary>
        Public Enum eMinetraElement
            None = 0
        End Enum

        Public Property Id As Integer
        Public Property OptionType As String = String.Empty
        Public Property Path As String = String.Empty
        Public Property Icon As String = String.Empty

    End Class

End Namespace
