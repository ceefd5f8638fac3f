Namespace Welravia.EntityObjects

    ''' <summary>
    ''' A node of the menu tree (NIVMEN00). Texts start empty: FindBy filters on what differs from a new object.
    ''' </summary>
    Public Class CLS_MenuInfo

        Public Property Id As Integer
        Public Property ParentId As Integer
        Public Property Code As String = String.Empty
        Public Property OptionName As String = String.Empty
        Public Property Description As String = String.Empty
        Public Property IsActive As Boolean
        Public Property SystemId As Integer
        Public Property Permit As Integer
        Public Property IsShortcut As Boolean
        Public Property ProgramCode As String = String.Empty
        Public Property UniqueName As String = String.Empty

    End Class

End Namespace
