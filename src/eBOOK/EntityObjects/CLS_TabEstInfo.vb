Namespace eBook.EntityObjects

    ''' <summary>
    ''' A structure table (TAB_EST): a code bound to a book's table and up to six fields with their headers.
    ''' </summary>
    Public Class CLS_TabEstInfo

        ''' <summary>
        ''' Activo and Active both have the value 1, so converting 1 back to a name may give either
        ''' one; compare values, not names.
        ''' </summary>
        Public Enum eStatus
            InActivo = 0
            Activo = 1
            Active = Activo
        End Enum

        Public Property Id As Integer
        Public Property Code As String = String.Empty
        Public Property Description As String = String.Empty
        Public Property TableName As String = String.Empty
        ''' <summary>
        ''' Field1 to Field6 and Header1 to Header6 start as String.Empty, so an unused slot reads
        ''' as an empty string, not Nothing.
        ''' </summary>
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
        ''' <summary>
        ''' MultipleBookId and FilterId start at 0 until assigned.
        ''' </summary>
        Public Property MultipleBookId As Integer
        ''' <summary>
        ''' Set to Activo explicitly because an unset enum would be 0, which is InActivo.
        ''' </summary>
        Public Property Status As eStatus = eStatus.Activo
        Public Property FilterId As Integer

    End Class

End Namespace
