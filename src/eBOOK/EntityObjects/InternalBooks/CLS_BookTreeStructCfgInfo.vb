Namespace eBook.EntityObjects.InternalBooks

    ''' <summary>
    ''' A tree-view configuration of the internal book TreeStructCfg_Sist over a user book.
    ''' </summary>
    Public Class CLS_BookTreeStructCfgInfo

        Public Property Id As Integer
        Public Property BookId As Integer
        Public Property Code As String = String.Empty
        Public Property Title As String = String.Empty
        Public Property ParentFieldName As String = String.Empty
        Public Property BookCategoryId As Integer
        Public Property IsAccountingCatalog As Boolean
        Public Property AccountCaracterNumber As Integer
        ''' <summary>
        ''' The six Allow* flags start as True, so a configuration built in code allows every
        ''' operation until something turns one off. Unlike IsAccountingCatalog, these flags must be
        ''' set to False explicitly.
        ''' </summary>
        Public Property AllowAddNew As Boolean = True
        Public Property AllowEdit As Boolean = True
        Public Property AllowExportExcel As Boolean = True
        Public Property AllowMoveTree As Boolean = True
        Public Property AllowPrintPreview As Boolean = True
        Public Property AllowDelete As Boolean = True
        ''' <summary>
        ''' FieldCfg has no initializer, so it is Nothing until a list is assigned. Code must check
        ''' for Nothing before it iterates.
        ''' </summary>
        Public Property FieldCfg As List(Of CLS_BookTreeStructFieldInfo)

    End Class

End Namespace
