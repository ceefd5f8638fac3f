Namespace eBOOK.DataLayer.DefaultBooks

    ''' <summary>
    ''' Folio sequences (matrículas) kept in eMatricula by name.
    ''' </summary>
    Public Class CLS_MatriculaDal

        Public Property ConnectionString As String

        ''' <summary>
        ''' A script that takes the next folio from a call such as dbo.getNextSeq('Polizas2401'), records it
        ''' as the sequence's last one (creating the sequence the first time) and returns it.
        ''' </summary>
        Public Function GetOrCreateFolioScript(ByVal NextSequenceCall As String) As String
            Dim First As Integer = NextSequenceCall.IndexOf("'")
            Dim Name As String = NextSequenceCall.Substring(First + 1, NextSequenceCall.LastIndexOf("'") - First - 1)
            Return String.Format("DECLARE @Folio INT = {0}; " &
                                 "IF EXISTS (SELECT * FROM eMatricula WHERE Nombre = '{1}') UPDATE eMatricula SET Valor = @Folio WHERE Nombre = '{1}' " &
                                 "ELSE INSERT INTO eMatricula (Nombre, Valor) VALUES ('{1}', @Folio); SELECT @Folio", NextSequenceCall, Name)
        End Function

    End Class

End Namespace
