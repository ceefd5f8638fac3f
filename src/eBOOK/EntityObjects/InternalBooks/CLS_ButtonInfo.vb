Namespace eBook.EntityObjects.InternalBooks

    ''' <summary>
    ''' A process or menu button of the internal book iProcess: what a program's section runs for a prompt.
    ''' </summary>
    Public Class CLS_ButtonInfo

        ''' <summary>
        ''' This Const copies the data layer's book name at compile time, so the entity and its DAL
        ''' name the same book. A change to CLS_Button.BookName reaches this class only after a
        ''' rebuild.
        ''' </summary>
        Public Const ClassName As String = eBOOK.DataLayer.InternalBooks.CLS_Button.BookName

        ''' <summary>
        ''' The values are explicit (0, 1, 2), so an integer stored for ProcessType keeps mapping to
        ''' the same member even if the members are reordered.
        ''' </summary>
        Public Enum eType
            Executable = 0
            StoredProcedure = 1
            MinetraOption = 2
        End Enum

        Public Property Id As Integer
        Public Property Code As String = String.Empty
        Public Property Description As String = String.Empty
        Public Property Order As Short
        Public Property ProcessType As eType
        Public Property ProgramName As String = String.Empty
        Public Property ProgramSectionName As String = String.Empty
        Public Property Prompt As String = String.Empty
        Public Property ExeFullPath As String = String.Empty
        Public Property ExeParameters As String = String.Empty
        Public Property StoredProcedure As String = String.Empty
        Public Property IconPath As String = String.Empty
        ''' <summary>
        ''' This property is typed by an enum nested in Welravia.EntityObjects.CLS_OptionTypeInfo,
        ''' so the class depends on that type as well as on the data layer.
        ''' </summary>
        Public Property MinetraOptionType As Welravia.EntityObjects.CLS_OptionTypeInfo.eMinetraElement
        Public Property OptionTypeId As String = String.Empty
        Public Property IdConfiguracion As Integer
        Public Property MinetraParameters As String = String.Empty
        Public Property UpdateAfterExecution As Boolean
        Public Property Enabled As Boolean
        Public Property GroupKey As String = String.Empty

    End Class

End Namespace
