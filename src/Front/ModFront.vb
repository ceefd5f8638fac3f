Namespace Front

    ''' <summary>
    ''' Settings of the front end's reports.
    ''' </summary>
    Public Module ModFront
        ''' <summary>How the reports write a date into SQL text: unseparated, as SQL Server reads it in every language.</summary>
        Public Const DATE_FORMAT As String = "yyyyMMdd"
    End Module

End Namespace
