Namespace eBOOK.DataLayer.InternalBooks

    ''' <summary>
    ''' The subsets of an integrator configuration: rows of the book eIntegratorSubset by the
    ''' configuration's key (CLAVE_INTEGRADOR).
    ''' </summary>
    Public Class CLS_IntegratorSubset_DAL
        Public Const BookName As String = "eIntegratorSubset"
        Public Property ConnectionString As String

        Public Function GetSubsets(ConfigurationKey As String) As DataTable
            Return CLS_IntegratorPage_DAL.RowsOf(BookName, ConfigurationKey, ConnectionString)
        End Function
    End Class

End Namespace
