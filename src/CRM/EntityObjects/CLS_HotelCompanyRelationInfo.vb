Namespace CRM.EntityObjects
    ''' <summary>A link between a hotel and a company.</summary>
    Public Class CLS_HotelCompanyRelationInfo
        Public Property Id As Integer
        Public Property CompanyId As Integer
        Public Property HotelId As Integer
        Public Property CompanyCode As String
    End Class
End Namespace
