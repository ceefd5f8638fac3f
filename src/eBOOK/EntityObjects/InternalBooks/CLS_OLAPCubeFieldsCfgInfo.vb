Namespace eBook.EntityObjects.InternalBooks

    ''' <summary>
    ''' The layout of one field of an OLAP cube: caption, source field, width, format and area.
    ''' </summary>
    Public Class CLS_OLAPCubeFieldsCfgInfo

        Public Property Id As Integer
        Public Property OLAPCubeId As Integer
        Public Property Caption As String = String.Empty
        Public Property FieldName As String = String.Empty
        Public Property Width As Integer
        Public Property formatString As String = String.Empty
        Public Property formatType As Integer
        Public Property area As Integer

    End Class

End Namespace
