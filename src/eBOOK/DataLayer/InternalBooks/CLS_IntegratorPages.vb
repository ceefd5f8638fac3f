Imports LORVAVEX.PROCNASA.DataAccess

Namespace eBOOK.DataLayer.InternalBooks

    ''' <summary>
    ''' Column names and messages of CLS_IntegratorConfig_DAL (book eIntegratorConfig).
    ''' </summary>
    Public Module Consts
        Public Const FieldDataKey As String = "CVE_INTEGRADOR_CFG"
        Public Const FieldDataClass As String = "CLAVE_INTEGRADOR"
        Public Const FieldDataName As String = "NOMBRE"
        Public Const FieldDataDescription As String = "DESCRIPCION"
        Public Const FieldDataEmailButton As String = "BOTON_CORREO"
        Public Const FieldDataNumSummary As String = "RESUMEN_NUMERICO"
        Public Const FieldDataUseSchedule As String = "USAR_AGENDA"
        Public Const FieldDataBookName As String = "LIBRO"
        Public Const FieldDataViewKey As String = "CLAVE_VISTA"
        Public Const FieldDataScheduleKey As String = "CLAVE_AGENDA"
        Public Const FieldDataAddProcessId As String = "PROCESO_AGREGAR"
        Public Const FieldDataEditProcessId As String = "PROCESO_EDITAR"
        Public Const FieldDataDeleteProcessId As String = "PROCESO_BORRAR"
        Public Const FieldDataRefreshTime As String = "TIEMPO_REFRESCO"
        Public Const FieldDataAllowUserCustomization As String = "PERSONALIZA_USUARIO"
        Public Const ErrorLoadingHeaderTable As String = "No se encontró la tabla del libro {0}"
        Public Const NothingObjectToSave As String = "El objeto a guardar no puede ser nulo."
    End Module

    ''' <summary>
    ''' The pages of an integrator configuration: rows of the book eIntegratorPage by the
    ''' configuration's key (CLAVE_INTEGRADOR).
    ''' </summary>
    Public Class CLS_IntegratorPage_DAL
        Public Const BookName As String = "eIntegratorPage"
        Public Property ConnectionString As String

        Public Function GetPages(ConfigurationKey As String) As DataTable
            Return RowsOf(BookName, ConfigurationKey, ConnectionString)
        End Function

        Friend Shared Function RowsOf(Book As String, ConfigurationKey As String, ConnectionString As String) As DataTable
            Dim HeaderTable As String = New CLS_MAESTRA With {.ConnectionString = ConnectionString}.GetHeaderTableName(Book)
            If String.IsNullOrWhiteSpace(HeaderTable) Then Throw New Exception(String.Format(ErrorLoadingHeaderTable, Book))
            Using Command As New SqlClient.SqlCommand(String.Format("SELECT * FROM [{0}] WHERE {1} = @Key", HeaderTable, FieldDataClass))
                Command.Parameters.AddWithValue("@Key", If(ConfigurationKey, String.Empty))
                Using Connection As New SqlClient.SqlConnection(ConnectionString), Adapter As New SqlClient.SqlDataAdapter(Command)
                    Command.Connection = Connection
                    Dim Rows As New DataTable
                    Adapter.Fill(Rows)
                    Return Rows
                End Using
            End Using
        End Function
    End Class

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
