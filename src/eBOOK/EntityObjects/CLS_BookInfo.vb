Namespace eBook.EntityObjects

    ''' <summary>
    ''' A book of CONF_CTL_BLOQUE. CloseDate and LastModification start at the creation of the object, because CLS_Conf_Bloq.Update
    ''' writes them as DATETIME, which holds no date before 1753.
    ''' </summary>
    Public Class CLS_BookInfo

        ''' <summary>
        ''' Values are numbered implicitly: Active is 0 and Cancelled is 1, so a new book's Status
        ''' starts as Active.
        ''' </summary>
        Public Enum eStatus
            Active
            Cancelled
        End Enum

        Public Property Id As Integer
        Public Property Name As String = String.Empty
        Public Property sobrenombre As String = String.Empty
        Public Property Description As String = String.Empty
        Public Property TemplateId As Integer
        ''' <summary>
        ''' Unlike CloseDate and LastModification, has no initializer and so holds Date.MinValue
        ''' (year 1) until a caller sets it.
        ''' </summary>
        Public Property CreateDate As Date
        Public Property CloseDate As Date = Now
        Public Property InitialFolio As Integer
        ''' <summary>
        ''' InitialFolio is an Integer (up to 2,147,483,647) while ActualFolio is a Long (up to
        ''' 9,223,372,036,854,775,807), so copying ActualFolio into an Integer overflows once it
        ''' passes the Integer maximum.
        ''' </summary>
        Public Property ActualFolio As Long
        Public Property Status As eStatus
        ''' <summary>
        ''' Every String property here starts as String.Empty, never Nothing, so a new object can be
        ''' read or concatenated without a null check.
        ''' </summary>
        Public Property LastUser As String = String.Empty
        Public Property LastModification As Date = Now
        Public Property Report1 As String = String.Empty
        Public Property Report2 As String = String.Empty
        Public Property Position As Integer
        Public Property isMonthlyBook As Boolean
        Public Property OptionalProcess As String = String.Empty
        Public Property OptionalParameters As String = String.Empty
        Public Property MandatoryProcess As String = String.Empty
        Public Property MandatoryParameters As String = String.Empty
        ''' <summary>
        ''' The Is flags and isMonthlyBook all default to False until a caller sets them.
        ''' </summary>
        Public Property IsVirtualBook As Boolean
        Public Property IsWorkSpace As Boolean
        Public Property IsInternalBook As Boolean
        Public Property IsExcelBook As Boolean
        Public Property PartialName1 As String = String.Empty
        Public Property PartialName2 As String = String.Empty
        Public Property PartialName3 As String = String.Empty
        Public Property PartialName4 As String = String.Empty
        Public Property PartialName5 As String = String.Empty
        ''' <summary>
        ''' TaskList1 and TaskList2, like TemplateId, Position and projectId, start at 0 until
        ''' assigned.
        ''' </summary>
        Public Property TaskList1 As Integer
        Public Property TaskList2 As Integer
        Public Property Folder As String = String.Empty
        Public Property IsForModule As Boolean
        Public Property ModuleName As String = String.Empty
        Public Property IdObjetoObligatorio As Integer
        Public Property projectId As Integer
        Public Property HeaderTableName As String = String.Empty
        Public Property DetailTableName As String = String.Empty

    End Class

    ''' <summary>
    ''' The same book; the name is kept for the callers that read it through GetBook_Long.
    ''' </summary>
    Public Class CLS_BookInfo_Long
        Inherits CLS_BookInfo
    End Class

End Namespace
