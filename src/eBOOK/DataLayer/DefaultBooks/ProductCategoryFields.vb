Namespace eBOOK.DataLayer.DefaultBooks

    ''' <summary>
    ''' Columns that every master book has: key, active and deleted flags.
    ''' </summary>
    Public NotInheritable Class FO
        Public Const INT_ID As String = "Id"
        Public Const BOOL_ACTIVE As String = "Estado"
        Public Const BOOL_DELETE As String = "Deleted"
    End Class

    ''' <summary>
    ''' Columns of the product category book.
    ''' </summary>
    Public NotInheritable Class FI
        Public Const ProductCategoryCode As String = "Codigo"
        Public Const ProductCategoryName As String = "Nombre"
        Public Const ProductCategoryDescription As String = "Descripcion"
        Public Const ProductCategoryParentId As String = "IdPadre"
    End Class

End Namespace
