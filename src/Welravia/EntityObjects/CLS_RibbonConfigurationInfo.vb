Namespace Welravia.EntityObjects

    ''' <summary>
    ''' A ribbon element of F_CFG_RIBBON_ITEM: ItemType 1 a page, 2 a group, 3 an item.
    ''' </summary>
    Public Class CLS_RibbonConfigurationInfo

        ''' <summary>
        ''' The table name that SQL on ribbon elements is built against; FieldNames holds its column
        ''' names.
        ''' </summary>
        Public Const TABLE_NAME As String = "F_CFG_RIBBON_ITEM"

        Public Class FieldNames
            Public Const Id As String = "Id"
            Public Const ParentId As String = "ParentId"
            ''' <summary>
            ''' The column keeps the Spanish spelling Descripcion, and the property uses the same
            ''' spelling.
            ''' </summary>
            Public Const Descripcion As String = "Descripcion"
            Public Const MenuOptionId As String = "MenuOptionId"
            ''' <summary>
            ''' The Order property maps to the column Orden, not Order, so SQL must use this
            ''' constant rather than the property name.
            ''' </summary>
            Public Const Order As String = "Orden"
            Public Const ItemType As String = "ItemType"
            Public Const ProgramCode As String = "ProgramCode"
        End Class

        Public Property Id As Integer
        Public Property ParentId As Integer
        Public Property Descripcion As String
        Public Property MenuOptionId As Integer
        Public Property Order As Integer
        Public Property ItemType As Integer
        Public Property ProgramCode As String

    End Class

End Namespace
