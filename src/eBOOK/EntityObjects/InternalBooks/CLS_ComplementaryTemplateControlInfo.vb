Namespace eBook.EntityObjects.InternalBooks

    ''' <summary>
    ''' A control placed on a print template beside its fields (book CompControls_Sist).
    ''' </summary>
    Public Class CLS_ComplementaryTemplateControlInfo

        ''' <summary>
        ''' The members have no explicit values, so Label is 0, TextBox is 1 and Image is 2. Any
        ''' stored number depends on this order, and inserting a member anywhere but the end shifts
        ''' the others.
        ''' </summary>
        Public Enum eTemplateComplementaryControlTypes
            Label
            TextBox
            Image
        End Enum

        ''' <summary>
        ''' By the same implicit numbering, Fixed is 0 and Book is 1.
        ''' </summary>
        Public Enum eControlSourceTypes
            Fixed
            Book
        End Enum

        Public Property Id As Integer
        Public Property ControlType As eTemplateComplementaryControlTypes
        Public Property Name As String = String.Empty
        Public Property Caption As String = String.Empty
        Public Property CoordX As Integer
        Public Property CoordY As Integer
        Public Property Width As Integer
        Public Property Height As Integer
        Public Property TemplateId As Integer
        Public Property PageIndex As Integer
        Public Property SourceType As eControlSourceTypes
        Public Property SourceId As Integer
        Public Property TabIndex As Integer
        ''' <summary>
        ''' Relations has no initializer, so it is Nothing until a list is assigned. Each entry's
        ''' two properties are read-only once its constructor runs.
        ''' </summary>
        Public Property Relations As List(Of CLS_ComplementaryTemplateControlRelationInfo)

    End Class

End Namespace
