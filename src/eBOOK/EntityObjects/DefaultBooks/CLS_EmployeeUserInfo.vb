Namespace eBook.EntityObjects.DefaultBooks

    ''' <summary>
    ''' An end-user employee account of the book eEmployeeUser (CLS_EndUserEmployeeDAL).
    ''' </summary>
    Public Class CLS_EmployeeUserInfo
        ''' <summary>
        ''' Starts at 0 until assigned.
        ''' </summary>
        Public Property Id As Integer
        ''' <summary>
        ''' Every String property starts as String.Empty, never Nothing.
        ''' </summary>
        Public Property UserName As String = String.Empty
        Public Property Password As String = String.Empty
        Public Property Name As String = String.Empty
        Public Property RFC As String = String.Empty
        Public Property NumEmpleado As String = String.Empty
        ''' <summary>
        ''' ClientId, StateId and AdminUser are Integers that start at 0 until assigned.
        ''' </summary>
        Public Property ClientId As Integer
        Public Property Position As String = String.Empty
        Public Property Street As String = String.Empty
        Public Property District As String = String.Empty
        Public Property City As String = String.Empty
        Public Property PostCode As String = String.Empty
        Public Property StateId As Integer
        Public Property Email As String = String.Empty
        ''' <summary>
        ''' Telephone, Telephone2 and Fax are Strings, so they keep leading zeros and symbols as
        ''' written.
        ''' </summary>
        Public Property Telephone As String = String.Empty
        Public Property Telephone2 As String = String.Empty
        ''' <summary>
        ''' An Integer drops leading zeros, so an extension typed "012" is kept as 12; FaxExtension
        ''' is a String and keeps "012" as written.
        ''' </summary>
        Public Property Extension As Integer
        Public Property Fax As String = String.Empty
        Public Property FaxExtension As String = String.Empty
        ''' <summary>
        ''' IsActive and IsWhoDecides default to False until set.
        ''' </summary>
        Public Property IsActive As Boolean
        Public Property IsWhoDecides As Boolean
        Public Property DirectoryCode As String = String.Empty
        Public Property Empresa As String = String.Empty
        Public Property Notas As String = String.Empty
        Public Property AdminUser As Integer
    End Class

End Namespace
