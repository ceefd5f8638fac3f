Namespace eBook

    ''' <summary>
    ''' Helpers of the eBook layer for SQL written as text.
    ''' </summary>
    Public Module ModFunciones

        ''' <summary>
        ''' How dates are written into SQL text: unseparated, which SQL Server reads the same in every language.
        ''' </summary>
        Public Const constFormatoFechaHora As String = "yyyyMMdd HH:mm:ss"

        ''' <summary>
        ''' The text for a SQL literal: single quotes doubled, Nothing as empty.
        ''' </summary>
        Public Function sqlEscape(ByVal Text As String) As String
            Return If(Text, String.Empty).Replace("'", "''")
        End Function

        ''' <summary>
        ''' A date as SQL text that SQL Server reads the same in every language, with its milliseconds, for
        ''' comparing with stored values.
        ''' </summary>
        Friend Function sqlDate(ByVal Value As Date) As String
            Return Value.ToString("yyyy-MM-dd'T'HH:mm:ss.fff", System.Globalization.CultureInfo.InvariantCulture)
        End Function

    End Module

End Namespace
