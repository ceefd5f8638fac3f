Namespace eBook.EntityObjects.InternalBooks

    ''' <summary>
    ''' The position of a field in an import layout (book eLayoutFieldConfig).
    ''' </summary>
    Public Class CLS_eLayoutFieldConfig_Info

        Public Property Id As Integer
        Public Property eLayoutBookConfigId As Integer
        Public Property FieldName As String = String.Empty
        Public Property ValueIndex As Integer
        Public Property ValueLenght As Integer
        Public Property IsMandatory As Boolean

    End Class

End Namespace
