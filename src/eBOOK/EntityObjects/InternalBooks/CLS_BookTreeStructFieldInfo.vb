Namespace eBook.EntityObjects.InternalBooks

    ''' <summary>
    ''' A field that a tree-view configuration shows, of the internal book TreeStructFields_Sist.
    ''' </summary>
    Public Class CLS_BookTreeStructFieldInfo

        Public Property Id As Integer
        Public Property TreeCfgId As Integer
        Public Property FieldName As String = String.Empty
        Public Property FieldDescription As String = String.Empty
        Public Property Order As Integer

    End Class

End Namespace
