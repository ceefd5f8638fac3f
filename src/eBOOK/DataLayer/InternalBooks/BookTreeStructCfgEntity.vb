Namespace eBOOK.DataLayer.InternalBooks

    ''' <summary>
    ''' Column names of the book TreeStructCfg_Sist. Id is also the key column of the user book a tree
    ''' shows; ParentId and Id are the columns of the tree's rows (GetSimpleTreeView, UpdateTreeHierarchy).
    ''' </summary>
    Public NotInheritable Class BookTreeStructCfgEntity
        Public Const BookTreeStructCfgId As String = "Id"
        Public Const BookId As String = "BookId"
        Public Const Code As String = "Code"
        Public Const Title As String = "Title"
        Public Const ParentFieldName As String = "ParentFieldName"
        Public Const BookCategoryId As String = "BookCategoryId"
        Public Const IsAccountingCatalog As String = "IsAccountingCatalog"
        Public Const AccountCaracterNumber As String = "AccountCaracterNumber"
        Public Const AllowAddNew As String = "AllowAddNew"
        Public Const AllowEdit As String = "AllowEdit"
        Public Const AllowExportExcel As String = "AllowExportExcel"
        Public Const AllowMoveTree As String = "AllowMoveTree"
        Public Const AllowPrintPreview As String = "AllowPrintPreview"
        Public Const AllowDelete As String = "AllowDelete"
        Public Const RegisterId As String = "ParentId"
    End Class

    Public NotInheritable Class TreeStructCFGFieldEntity
        Public Const InternalOrder As String = "Id"
    End Class

    ''' <summary>
    ''' SQL pieces of CLS_BookTreeStructCfg. SELECT takes the key column as {0} and the parent column as {1}.
    ''' </summary>
    Public NotInheritable Class SQLTextVar
        Public Const SELECTALL As String = "SELECT *"
        Public Const [SELECT] As String = "SELECT {1} AS ParentId, "
        Public Const FROM As String = " FROM"
        Public Const ORDER_BY As String = " ORDER BY "
        Public Const SQL_AND As String = " AND "
        Public Const SQL_COMMA As String = ", "
        Public Const SQLSELECT As String = "SELECT * FROM {0} WHERE {1}"
        Public Const SQLSELECT_WHERE As String = "SELECT * FROM {0} WHERE {1} = {2}"
        Public Const SQLDELETE_BYID As String = "DELETE FROM {0} WHERE Id = {1}"
        Public Const SQLWHERE As String = "{0} = {1}"
        Public Const SQLWHERE_LIKE As String = "{0} LIKE '%{1}%'"
        Public Const SQLORDER As String = "{0} > 0 ORDER BY {0}"
    End Class

    ''' <summary>
    ''' Re-parents one record of a user book: {0} table, {1} parent column, {2} new parent; CHANGEORDER {0} the record's id.
    ''' </summary>
    Public NotInheritable Class SQLTREENodeInfoNMinetra
        Public Const UPDATEPARENT As String = "UPDATE {0} SET {1} = {2}"
        Public Const CHANGEORDER As String = " WHERE Id = {0};"
    End Class

End Namespace
