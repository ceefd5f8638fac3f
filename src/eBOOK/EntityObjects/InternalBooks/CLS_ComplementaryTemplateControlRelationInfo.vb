Namespace eBook.EntityObjects.InternalBooks

    ''' <summary>
    ''' Which field of the source book fills which prompt of a complementary template control.
    ''' </summary>
    Public Class CLS_ComplementaryTemplateControlRelationInfo

        Public ReadOnly Property BookSourceField As String
        Public ReadOnly Property TargetPrompt As String

        Public Sub New(BookSourceField As String, TargetPrompt As String)
            Me.BookSourceField = BookSourceField
            Me.TargetPrompt = TargetPrompt
        End Sub

    End Class

End Namespace
