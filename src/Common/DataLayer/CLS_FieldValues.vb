Namespace Common.DataLayer

    ''' <summary>
    ''' One column of a book record: its name, its value and how the book layer sends the value.
    ''' </summary>
    Public Class CLS_FieldValues

        Public Property Field As String
        Public Property Value As Object
        Public Property FieldType As eBOOK.DataLayer.ModEnums.FieldType

        Public Sub New(ByVal Field As String, ByVal Value As Object, ByVal FieldType As eBOOK.DataLayer.ModEnums.FieldType)
            Me.Field = Field
            Me.Value = Value
            Me.FieldType = FieldType
        End Sub

    End Class

End Namespace
