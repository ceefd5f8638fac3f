Namespace eBook.EntityObjects

    ''' <summary>
    ''' A help (lookup) definition: a row of TAB_EST.
    ''' </summary>
    Public Class CLS_TabEstInfo

        ''' <summary>TAB_STATUS: 1 active, 0 inactive.</summary>
        Public Enum eStatus
            InActivo = 0
            Activo = 1
        End Enum

        Public Property Id As Integer
        Public Property Code As String = String.Empty
        Public Property Description As String = String.Empty
        Public Property TableName As String = String.Empty
        Public Property Field1 As String = String.Empty
        Public Property Field2 As String = String.Empty
        Public Property Field3 As String = String.Empty
        Public Property Field4 As String = String.Empty
        Public Property Field5 As String = String.Empty
        Public Property Field6 As String = String.Empty
        Public Property Header1 As String = String.Empty
        Public Property Header2 As String = String.Empty
        Public Property Header3 As String = String.Empty
        Public Property Header4 As String = String.Empty
        Public Property Header5 As String = String.Empty
        Public Property Header6 As String = String.Empty
        Public Property MultipleBookId As Integer
        Public Property Status As eStatus = eStatus.Activo
        Public Property FilterId As Integer

    End Class

End Namespace
