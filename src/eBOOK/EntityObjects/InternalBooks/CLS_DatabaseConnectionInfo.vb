Namespace eBook.EntityObjects.InternalBooks

    ''' <summary>
    ''' A named external database connection of the internal book iDBConnection, per program and section.
    ''' </summary>
    Public Class CLS_DatabaseConnectionInfo

        Public Enum eDatabaseType
            None = 0
            SQLServer = 1
        End Enum

        Public Property Id As Integer
        Public Property ProgramName As String = String.Empty
        Public Property ProgramSectionName As String = String.Empty
        Public Property DatabaseType As eDatabaseType
        Public Property Server As String = String.Empty
        Public Property Database As String = String.Empty
        Public Property UserName As String = String.Empty
        Public Property Password As String = String.Empty

    End Class

End Namespace
