Namespace eBook.EntityObjects.InternalBooks

    ''' <summary>
    ''' A capture ("póliza") configuration of the internal book dbCONF_CAPTURAS.
    ''' </summary>
    Public Class CLS_PolicyConfigInfo

        ''' <summary>Stored as 'A' when active.</summary>
        Public Enum eStatus
            inactivo
            activo
        End Enum

        Public Property Id As Integer
        Public Property Code As String = String.Empty
        Public Property Name As String = String.Empty
        Public Property ActualFolio As Long
        Public Property BookId As Integer
        Public Property TemplateId As Integer
        Public Property AccountingSystemId As Integer
        Public Property Status As eStatus

    End Class

End Namespace
