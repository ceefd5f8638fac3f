Namespace Welravia.EntityObjects

    ''' <summary>
    ''' A menu option's file record (T_FILE01), with its icon and file. Texts start empty: FindBy filters on what
    ''' differs from a new object.
    ''' </summary>
    Public Class CLS_MenuOptionInfo

        Public Property Id As Integer
        Public Property MenuId As Integer
        Public Property Clave As String = String.Empty
        Public Property ItemType As Integer
        Public Property FileFullPath As String = String.Empty
        Public Property ShortDescription As String = String.Empty
        Public Property LongDescription As String = String.Empty
        Public Property Parameters As String = String.Empty
        Public Property CreationDate As Date
        Public Property ModificationDate As Date
        Public Property CreationUser As String = String.Empty
        Public Property ModificationUser As String = String.Empty
        Public Property FileDate As Date
        Public Property FileSize As Long
        Public Property UrlDocumentation As String = String.Empty
        Public Property ProgramCode As String = String.Empty
        Public Property Icon As Byte()
        Public Property FileData As Byte()

    End Class

End Namespace
