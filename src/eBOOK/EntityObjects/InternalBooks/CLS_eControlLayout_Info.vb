Namespace eBook.EntityObjects.InternalBooks

    ''' <summary>
    ''' A saved screen layout (book eControlLayout).
    ''' </summary>
    Public Class CLS_eControlLayout_Info

        ''' <summary>
        ''' The book's columns, each named as its member.
        ''' </summary>
        Public Enum EnumFields
            Id
            FormName
            LayoutName
            ExtraKey
            LayoutXml
            IsDefault
        End Enum

        Public Property Id As Integer
        Public Property FormName As String = String.Empty
        Public Property LayoutName As String = String.Empty
        Public Property ExtraKey As String = String.Empty
        Public Property LayoutXml As String = String.Empty
        Public Property IsDefault As Boolean

    End Class

End Namespace
