Namespace eBook.EntityObjects.InternalBooks

    ''' <summary>
    ''' A dashboard definition of the internal book eDashboard_Sist, and its column names.
    ''' </summary>
    Public Class CLS_DashboardInfo

        ''' <summary>
        ''' These are the column names of the book, one for each property below. Several differ from
        ''' their property (idDashboard for Id, NAME for Name), so reads and writes by column must
        ''' use these constants rather than the property names.
        ''' </summary>
        Public Const FldId As String = "idDashboard"
        Public Const FldDashboardName As String = "NAME"
        Public Const FldDescription As String = "Description"
        Public Const FldXMLContent As String = "XMLContent"
        Public Const FldXMLName As String = "XMLName"
        Public Const FldUpdateByChk As String = "UpdateByChk"
        Public Const FldDashboardType As String = "DashboardType"
        Public Const FldReloadInterval As String = "ReloadInterval"

        Public Property Id As Integer
        Public Property Name As String = String.Empty
        Public Property Description As String = String.Empty
        Public Property XMLContent As String = String.Empty
        Public Property XMLName As String = String.Empty
        Public Property UpdateByChk As Boolean
        ''' <summary>
        ''' Both are plain Integers that start at 0, and this class gives them no enum or unit.
        ''' </summary>
        Public Property DashboardType As Integer
        Public Property ReloadInterval As Integer

    End Class

End Namespace
