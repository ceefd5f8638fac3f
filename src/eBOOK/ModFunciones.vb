Namespace eBook

    Public Module ModFunciones

        ''' <summary>
        ''' Doubles single quotes; the caller writes the surrounding quotes.
        ''' </summary>
        Public Function sqlEscape(ByVal Text As String) As String
            Return LORVAVEX.PROCNASA.Funciones.sqlEscape(Text)
        End Function

    End Module

End Namespace
