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

    End Module

End Namespace
