Namespace eBook.DataLayer.Facturak

    ''' <summary>
    ''' The SQL of the Facturak connector. The e-invoice books are the books whose name starts with
    ''' that of the e-invoice book (RalriRa.Core); each of their header tables holds Folio and UUID.
    ''' </summary>
    Public NotInheritable Class ConnectorStringSql
        ''' <summary>
        ''' Lists the header tables of each book whose BLOQDS begins with eFacturasElectronicas,
        ''' ordered by BLOQID; the LIKE pattern is fixed at compile time.
        ''' </summary>
        Public Const GetComprobantesDescriptors As String = "SELECT HEADER_TABLE_NAME AS BookName FROM CONF_CTL_BLOQUE WHERE BLOQDS LIKE '" & RalriRa.Core.RalriRaCore_FacturasElectronicasBooks.BookName & "%' ORDER BY BLOQID"
        ''' <summary>
        ''' {0} is the column to return (such as Folio), {1} the table, {2} the column to match and
        ''' {3} the value, which is quoted.
        ''' </summary>
        Public Const GetFolioxUUID_Format As String = "SELECT {0} FROM {1} WHERE {2} = '{3}'"
        ''' <summary>
        ''' {0} is the header table and {1} the UUID value; the UUID column name is fixed from
        ''' RalriRa.
        ''' </summary>
        Public Const GetComprobanteByUUID_Format As String = "SELECT * FROM {0} WHERE " & RalriRa.UUID & " = '{1}'"
        Public Const GetDocumentosRelacionTable_Format As String = "SELECT * FROM {0} WHERE OperationBookId = {1} AND OperationId = {2} ORDER BY Id"
        Public Const GETCODE_ERROR_MSG As String = "Error al buscar el comprobante: {0}"
        Public Const GETITEMINBOOK_FORMAT As String = "SELECT * FROM {0} WHERE {1} = '{2}'"
        Public Const COUNTCONSULT As String = "SELECT COUNT(*) FROM {0}"
        Public Const QUERY_CUENTAS_BASE_HEADER As String = "DECLARE @Sql NVARCHAR(MAX) = N'SELECT TOP 1 CuentaManifiesto FROM ' + QUOTENAME((SELECT TOP 1 HEADER_TABLE_NAME FROM CONF_CTL_BLOQUE WHERE BLOQDS = '" & CLS_CuentaPagoDAL.BookName & "'));"
        Public Const QUERY_CUENTAS_DESCRIPCION_WHERE As String = "DECLARE @Descripcion VARCHAR(255) = '{0}'; SET @Sql = @Sql + N' WHERE Descripcion = @Descripcion';"
        Public Const QUERY_CUENTAS_EXEC As String = "EXEC sp_executesql @Sql, N'@Descripcion VARCHAR(255)', @Descripcion;"
        ''' <summary>
        ''' Columns {0} to {3} are returned as Id, Clave, Descripcion and CuentaContable from table
        ''' {4}, sorted by the Clave column.
        ''' </summary>
        Public Const GETSIMPLEHELPTABLE As String = "SELECT {0} AS Id, {1} AS Clave, {2} AS Descripcion, {3} AS CuentaContable FROM {4} ORDER BY {1}"
        Public Const NONEXISTINGBOOK As String = "No existe el libro {0}."
    End Class

    ''' <summary>
    ''' Column and book names of the e-invoice books.
    ''' </summary>
    Public NotInheritable Class RalriRa
        Public Const Folio As String = "Folio"
        Public Const UUID As String = "UUID"

        Public NotInheritable Class Core
            Public NotInheritable Class RalriRaCore_FacturasElectronicasBooks
                Public Const BookName As String = "eFacturasElectronicas"
            End Class
        End Class
    End Class

End Namespace
