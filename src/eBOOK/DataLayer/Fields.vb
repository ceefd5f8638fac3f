Namespace eBOOK.DataLayer

    ''' <summary>
    ''' Column names of the template pages' book; each value is the member's own name.
    ''' </summary>
    Public NotInheritable Class Fields
        Public Const Id As String = "Id"
        Public Const TemplateId As String = "TemplateId"
        Public Const Name As String = "Name"
        Public Const Description As String = "Description"
        Public Const OrderNum As String = "OrderNum"
    End Class

End Namespace
