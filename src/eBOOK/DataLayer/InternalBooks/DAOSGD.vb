Namespace eBOOK.DataLayer.InternalBooks.DAOSGD.DAO

    ''' <summary>
    ''' Evaluation codes (column cod_eva) of the help rows of the dashboards.
    ''' </summary>
    Public NotInheritable Class EvaluacionCodigo
        Public Const codigoAyudaTableros As String = "TABLEROS"
    End Class

End Namespace
