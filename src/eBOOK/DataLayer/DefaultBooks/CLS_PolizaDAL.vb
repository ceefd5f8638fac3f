Imports LORVAVEX.MINETRA.CoreFoundation.eBook
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.DataLayer.DefaultBooks
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.DataLayer.InternalBooks
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.DefaultBooks
Imports LORVAVEX.PROCNASA
Imports LORVAVEX.PROCNASA.DataAccess
Imports System.Text

Namespace eBOOK.DataLayer.DefaultBooks
    ''' <summary>
    ''' Data access for the books of pólizas: the constructors pick the connection string and the
    ''' book's Id, name and header table, and Save turns a list of CLS_PolizaInfo detail rows into
    ''' one batch of INSERT/UPDATE statements aimed at HeaderTableName and IdBookPolizas.
    ''' </summary>
    Public Class CLS_PolizaDAL

        ''' <summary>
        ''' Default book and table name. BookName and HeaderTableName start with the same text, so
        ''' they keep it when no book lookup replaces them.
        ''' </summary>
        Public Const ePolizaBookName As String = "ePoliza"
        Public Const ePolizaHeaderTableName As String = "ePoliza"

        ''' <summary>
        ''' Set from the global configuration by every constructor when that configuration exists
        ''' and has a non-empty system connection string. Otherwise it stays Nothing until a caller
        ''' assigns it.
        ''' </summary>
        Public Property ConnectionString As String
        ''' <summary>
        ''' Written into the IdBook column of each inserted row and passed to getBookRecord2 and
        ''' removeBookRecordAssigned. It is 0 when no book was resolved.
        ''' </summary>
        Public Property IdBookPolizas As Integer
        Public Property BookName As String = "ePoliza"
        Public Property HeaderTableName As String = "ePoliza"

        ''' <summary>
        ''' Resolves the book by numeric Id. Values of zero or less skip the lookup, so BookName and
        ''' HeaderTableName keep their "ePoliza" defaults.
        ''' </summary>
        Public Sub New(pIdBookPolizas As Integer)
            Me.IdBookPolizas = pIdBookPolizas

            ' The connection string must be set before the lookup below, because CLS_Conf_Bloq is
            ' given this instance's ConnectionString.
            If Not LORVAVEX.PROCNASA.GLOBAL.CONFIG Is Nothing AndAlso
                Not String.IsNullOrEmpty(LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString) Then Me.ConnectionString = LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString

            If Me.IdBookPolizas > 0 Then
                ' The book's own name and header table replace the defaults, so later
                ' Insert/Update statements target that book's table.
                Dim vBookInfo As CLS_BookInfo = (New CLS_Conf_Bloq With {.ConnectionString = Me.ConnectionString}).GetBook(Me.IdBookPolizas)
                Me.BookName = vBookInfo.Name
                Me.HeaderTableName = vBookInfo.HeaderTableName
            End If
        End Sub

        ''' <summary>
        ''' Resolves the book by name instead of Id. An empty or Nothing name leaves IdBookPolizas
        ''' at 0 and both names at their defaults.
        ''' </summary>
        Public Sub New(PolizasBookName As String)

            If Not LORVAVEX.PROCNASA.GLOBAL.CONFIG Is Nothing AndAlso
                Not String.IsNullOrEmpty(LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString) Then Me.ConnectionString = LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString

            If Not String.IsNullOrEmpty(PolizasBookName) Then
                Dim vCLS_Conf_Bloq As New CLS_Conf_Bloq With {.ConnectionString = Me.ConnectionString}

                Dim vBookInfo As CLS_BookInfo = vCLS_Conf_Bloq.GetBook(PolizasBookName)
                ' BookName takes the requested name even when the lookup finds nothing. In that
                ' case IdBookPolizas stays 0 and HeaderTableName stays "ePoliza".
                Me.BookName = PolizasBookName
                If vBookInfo IsNot Nothing Then
                    Me.IdBookPolizas = vBookInfo.Id
                    Me.HeaderTableName = vBookInfo.HeaderTableName
                End If
            End If
        End Sub

        ''' <summary>
        ''' Only sets the connection string. IdBookPolizas stays 0 and the table stays "ePoliza"
        ''' unless the caller sets the properties.
        ''' </summary>
        Public Sub New()
            If Not LORVAVEX.PROCNASA.GLOBAL.CONFIG Is Nothing AndAlso
                Not String.IsNullOrEmpty(LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString) Then Me.ConnectionString = LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString
        End Sub

        ''' <summary>
        ''' Invoice balance by client account and reference number. The series argument of
        ''' dbo.getSaldoFactura is passed as SQL NULL.
        ''' </summary>
        Public Function GetSaldoFactura(CveCtaCliente As String, NumeroReferencia As String) As Decimal
            GetSaldoFactura = 0.00

            Dim vSaldo As Object
            Using vSqlConnection As New SqlClient.SqlConnection(Me.ConnectionString)
                Using vSqlCommand As New SqlClient.SqlCommand("SELECT dbo.getSaldoFactura(@CveCtaCliente, NULL, @NumeroReferencia)", vSqlConnection)
                    ' A Nothing argument is sent as DBNull.Value. AddWithValue would otherwise
                    ' leave the parameter without a value and the command would fail.
                    vSqlCommand.Parameters.AddWithValue("@CveCtaCliente", If(CType(CveCtaCliente, Object), DBNull.Value))
                    vSqlCommand.Parameters.AddWithValue("@NumeroReferencia", If(CType(NumeroReferencia, Object), DBNull.Value))
                    vSqlConnection.Open()
                    ' A SQL NULL result comes back as DBNull.Value, which IsNumeric rejects, so
                    ' the method then returns the 0.00 set above.
                    vSaldo = vSqlCommand.ExecuteScalar()
                End Using
            End Using

            ' Any missing or non-numeric scalar leaves the result at 0.00, so callers cannot tell
            ' "no balance" from a zero balance.
            If Not vSaldo Is Nothing AndAlso Microsoft.VisualBasic.IsNumeric(vSaldo) Then
                GetSaldoFactura = CDec(vSaldo)
            End If
        End Function

        ''' <summary>
        ''' Same as the overload above, but the invoice series is passed to dbo.getSaldoFactura
        ''' instead of NULL.
        ''' </summary>
        Public Function GetSaldoFactura(CveCtaCliente As String, SerieReferencia As String, NumeroReferencia As String) As Decimal
            GetSaldoFactura = 0.00

            Dim vSaldo As Object
            Using vSqlConnection As New SqlClient.SqlConnection(Me.ConnectionString)
                Using vSqlCommand As New SqlClient.SqlCommand("SELECT dbo.getSaldoFactura(@CveCtaCliente, @SerieReferencia, @NumeroReferencia)", vSqlConnection)
                    vSqlCommand.Parameters.AddWithValue("@CveCtaCliente", If(CType(CveCtaCliente, Object), DBNull.Value))
                    vSqlCommand.Parameters.AddWithValue("@SerieReferencia", If(CType(SerieReferencia, Object), DBNull.Value))
                    vSqlCommand.Parameters.AddWithValue("@NumeroReferencia", If(CType(NumeroReferencia, Object), DBNull.Value))
                    vSqlConnection.Open()
                    vSaldo = vSqlCommand.ExecuteScalar()
                End Using
            End Using

            If Not vSaldo Is Nothing AndAlso Microsoft.VisualBasic.IsNumeric(vSaldo) Then
                GetSaldoFactura = CDec(vSaldo)
            End If
        End Function

        ''' <summary>
        ''' Finds a póliza folio in INVERT that already carries the given UUID, other than
        ''' PolizaAIgnorar, to detect a UUID used by a different póliza.
        ''' </summary>
        Public Function GetPolizaDelUUID(PolizaAIgnorar As String, UUID As String) As String
            ' ISNULL turns a missing folio into an empty string, so rows without a folio are
            ' compared as '' against PolizaAIgnorar. Passing an empty PolizaAIgnorar therefore
            ' skips them. Both values go through Funciones.sqlEscape before being placed inside
            ' quotes.
            GetPolizaDelUUID = CStr(SqlHelper.ExecuteScalar(String.Format("SELECT TOP 1 ISNULL(cFolioPoliza, '') " &
                                                                            "FROM INVERT WHERE Uuid = '{1}' " &
                                                                            "AND ISNULL(cFolioPoliza, '') <> '{0}'",
                                                                               Funciones.sqlEscape(PolizaAIgnorar), Funciones.sqlEscape(UUID)),
                                                                               Me.ConnectionString))
        End Function

        ''' <summary>
        ''' With no return type declared, callers receive Object and must cast it to whatever
        ''' SqlHelper.ExecuteDatatable returns.
        ''' </summary>
        Public Function getPolizasInvert(tableName As String, anio As Integer, mes As Integer)
            ' Selects every row of the named table for one fiscal year (nEjerc) and month (CMes).
            ' The table name is inserted into the text as given.
            Return SqlHelper.ExecuteDatatable(String.Format("SELECT * FROM {0} WHERE nEjerc = {1} AND CMes = {2}",
                                                            tableName, anio, mes),
                                                            Me.ConnectionString)
        End Function

        ''' <summary>
        ''' Stores one póliza in its own transaction and returns the folio allocated for it. It
        ''' returns an empty string when the rows already carried a folio. The rows in
        ''' PolizasExistentes are flagged in the same transaction, so the replacement and the
        ''' flagging commit or roll back together.
        ''' </summary>
        Public Function Save(DetalleDePoliza As List(Of CLS_PolizaInfo), Optional PolizasExistentes As List(Of CLS_PolizaInfo) = Nothing) As String
            Dim FolioPoliza As String = String.Empty

            Using vSqlConnection As New SqlClient.SqlConnection(ConnectionString)
                Dim vSqlCommand As New SqlClient.SqlCommand

                vSqlConnection.Open()
                ' Serializable isolation is held from folio allocation through the final batch, so
                ' the sequence read and the rows written are committed as one unit.
                Dim oTransaction As SqlClient.SqlTransaction = vSqlConnection.BeginTransaction(IsolationLevel.Serializable)

                Try
                    ' A new folio is drawn only when no row has one. If any row already has a
                    ' folio above 0, the whole list keeps its current values.
                    If Not RegistrosTienenFolioPoliza(DetalleDePoliza) Then
                        Dim vCLS_MatriculaDal As New CLS_MatriculaDal With {.ConnectionString = ConnectionString}
                        ' The sequence name joins IdCapturaContable (only when above 0), the last
                        ' two digits of AnioProceso and a two-digit month. Example: capture 3,
                        ' year 2031, month 7 gives 'Polizas33107'; capture 0 gives 'Polizas3107'.
                        ' The year needs at least two characters or Substring(2) throws.
                        Dim vSQL_MatriculaPolizas As String = String.Format("dbo.getNextSeq('Polizas{0}{1}{2}')",
                                                                        IIf(DetalleDePoliza(0).IdCapturaContable > 0, DetalleDePoliza(0).IdCapturaContable, String.Empty),
                                                                        DetalleDePoliza(0).AnioProceso.ToString.Substring(2),
                                                                        IIf(DetalleDePoliza(0).MesProceso < 10, "0" & DetalleDePoliza(0).MesProceso.ToString, DetalleDePoliza(0).MesProceso.ToString))

                        ' The script runs on the open connection inside the transaction. Its
                        ' scalar result is read as the folio, so it must be convertible to Integer
                        ' for the loop below.
                        Using command As New SqlClient.SqlCommand(vCLS_MatriculaDal.GetOrCreateFolioScript(vSQL_MatriculaPolizas), vSqlConnection, oTransaction)
                            FolioPoliza = CStr(command.ExecuteScalar())
                        End Using

                        ' Every detail row gets the same folio, because Insert writes FolioPoliza
                        ' into cFolioPoliza for each row.
                        For Each vCLS_PolizaInfo As CLS_PolizaInfo In DetalleDePoliza
                            vCLS_PolizaInfo.FolioPoliza = CInt(FolioPoliza)
                        Next
                    End If

                    ' Existing rows are flagged before the new batch runs. ExecuteScalar is used
                    ' only to run the statements, and its result is ignored.
                    If PolizasExistentes IsNot Nothing AndAlso PolizasExistentes.Count > 0 Then
                        Dim vSQLPolizasExistentes As String = ActualizaPolizasExistentes(PolizasExistentes)

                        Using command As New SqlClient.SqlCommand(vSQLPolizasExistentes, vSqlConnection, oTransaction)
                            command.ExecuteScalar()
                        End Using
                    End If

                    'Hay que Iterar la coleccion para insertar cada uno de los registros que tiene, usando el mismo Folio de Poliza, como estarian en el sistema antiguo
                    Dim SQL As System.Text.StringBuilder = New System.Text.StringBuilder
                    ' Movement numbers start at 1 and advance only for inserted rows. Example:
                    ' new, existing (Id 40), new gives the two inserts movements 1 and 2, and the
                    ' update keeps its own movement.
                    Dim NumeroDemovimiento As Integer = 1

                    ' Validation runs after the folio is drawn and the existing rows are flagged.
                    ' If the póliza is unbalanced or a row lacks a required department, nothing is
                    ' appended to SQL. The validator throws for the other faults, which sends
                    ' control to the Catch.
                    If PolizaEsValida(DetalleDePoliza) Then
                        For Each PolizaInfoDet As CLS_PolizaInfo In DetalleDePoliza
                            ' Id 0 marks a row not yet in the table. Any other Id is rewritten in
                            ' place by Update.
                            If PolizaInfoDet.Id = 0 Then
                                SQL.AppendLine(Insert(PolizaInfoDet, NumeroDemovimiento))
                                NumeroDemovimiento += 1
                            Else
                                SQL.AppendLine(Update(PolizaInfoDet))
                            End If
                        Next
                    End If

                    ' The command is bound to both the connection and the transaction. SqlClient
                    ' rejects a command on a connection with a pending transaction unless the
                    ' transaction is assigned.
                    vSqlCommand.Transaction = oTransaction
                    vSqlCommand.CommandText = SQL.ToString()
                    vSqlCommand.Connection = vSqlConnection

                    ' All INSERT/UPDATE statements go to the server as one batch. Any error in any
                    ' statement reaches the Catch and undoes the folio allocation as well.
                    vSqlCommand.ExecuteNonQuery()
                    oTransaction.Commit()
                Catch ex As Exception
                    ' Rollback undoes the folio sequence step, the flags on existing rows and any
                    ' statements already run. The new exception keeps only the original message.
                    oTransaction.Rollback()
                    Throw New Exception(String.Format("No fue posible almacenar la Poliza verifique log. Error: {0}.", ex.Message))
                Finally
                    oTransaction.Dispose()
                    vSqlConnection.Close()
                End Try
            End Using

            ' Empty when the incoming rows already had a folio, because FolioPoliza is assigned
            ' only in the allocation branch.
            Return FolioPoliza
        End Function

        'Se recibe una transaction Abierta
        Public Function Save(DetalleDePoliza As List(Of CLS_PolizaInfo), Transaction As CLS_SqlCommandWithTransaction) As String
            ' Holds the new folio. It stays empty when validation fails or the rows already have a
            ' folio.
            Dim vSalida As String = String.Empty
            Try
                ' Unlike the other overload, validation comes first here. A false result skips
                ' folio allocation and all writes and returns an empty string without touching the
                ' transaction.
                If PolizaEsValida(DetalleDePoliza) Then
                    If Not RegistrosTienenFolioPoliza(DetalleDePoliza) Then
                        Dim vCLS_MatriculaDal As New CLS_MatriculaDal With {.ConnectionString = ConnectionString}
                        Dim vSQL_MatriculaPolizas As String = String.Format("dbo.getNextSeq('Polizas{0}{1}{2}')",
                                                                        IIf(DetalleDePoliza(0).IdCapturaContable > 0, DetalleDePoliza(0).IdCapturaContable, String.Empty),
                                                                        DetalleDePoliza(0).AnioProceso.ToString.Substring(2),
                                                                        IIf(DetalleDePoliza(0).MesProceso < 10, "0" & DetalleDePoliza(0).MesProceso.ToString, DetalleDePoliza(0).MesProceso.ToString))

                        ' The folio script runs through the caller's transaction wrapper, so the
                        ' allocation commits or rolls back with the caller's other work.
                        vSalida = CStr(Transaction.ExecuteScalar(vCLS_MatriculaDal.GetOrCreateFolioScript(vSQL_MatriculaPolizas)))

                        For Each vCLS_PolizaInfo As CLS_PolizaInfo In DetalleDePoliza
                            vCLS_PolizaInfo.FolioPoliza = CInt(vSalida)
                        Next
                    End If

                    Dim SQL As System.Text.StringBuilder = New System.Text.StringBuilder
                    Dim NumeroDemovimiento As Integer = 1

                    ' Same rule as the standalone Save: Id 0 inserts with consecutive movement
                    ' numbers starting at 1, and other rows are updated.
                    For Each vPolizaDetalleInfo As CLS_PolizaInfo In DetalleDePoliza
                        If vPolizaDetalleInfo.Id = 0 Then
                            SQL.AppendLine(Insert(vPolizaDetalleInfo, NumeroDemovimiento))
                            NumeroDemovimiento += 1
                        Else
                            SQL.AppendLine(Update(vPolizaDetalleInfo))
                        End If
                    Next

                    ' This method never commits. The caller owns the transaction and must commit
                    ' it after this returns.
                    Transaction.ExecuteScalar(SQL.ToString())
                End If
            Catch ex As Exception
                ' On any failure the caller's whole transaction is rolled back here, including
                ' work done before this call, and a new exception carrying only the message is
                ' thrown.
                Transaction.RollBackTransaction()
                Throw New Exception(String.Format("No fue posible almacenar la Poliza verifique log. Error: {0}.", ex.Message))
            End Try

            Return vSalida
        End Function

        ''' <summary>
        ''' Builds one INSERT for HeaderTableName followed by a read of the book's records through
        ''' getBookRecord2. The 48 column names and the 48 values below are matched by position, so
        ''' any column added or moved must change both lists in the same place.
        ''' </summary>
        Public Function Insert(PolizaDetalleInfo As CLS_PolizaInfo, NumeroDemovimiento As Integer) As String
            Dim vSQLFields As String = String.Empty
            ' The columns are kept in the same order as the value groups below, which have the
            ' same number of entries per line.
            vSQLFields += String.Format("{0}, {1}, {2}, {3}, ", "cFechaRegis", "IdBook", "cActivo", "cRegisMod")
            vSQLFields += String.Format("{0}, {1}, {2}, ", "cDELETED", "Deleted", "cOrigen")
            vSQLFields += String.Format("{0}, {1}, {2}, {3}, {4}, ", "cCveEmpresa", "cCveBusqueda1", "cCveBusqueda2", "cEstatus", "cCveCuenta")
            vSQLFields += String.Format("{0}, {1}, {2}, {3}, {4}, ", "cCveDepto", "cNumCliente", "cEstatusDet", "cTipoMov", "cCveFlujo")
            vSQLFields += String.Format("{0}, {1}, {2}, {3}, ", "cRFC", "cVersionXML", "cMoneda", "cDescuenta")
            vSQLFields += String.Format("{0}, {1}, {2}, {3}, {4}, ", "cReferencia", "cReferenciaAux", "cFuente", "cFechaAfectac", "cFechaCptoDocto")
            vSQLFields += String.Format("{0}, {1}, {2}, {3}, {4}, ", "cFecha_Entrada", "cFolioPoliza", "cNumeroPoliza", "cPeriodoCapt", "cTransaccion")
            vSQLFields += String.Format("{0}, {1}, {2}, {3}, {4}, ", "cCargo", "cAbono", "cFolioDeRef", "cPeriodo", "cEjercicio")
            vSQLFields += String.Format("{0}, {1}, {2}, {3}, {4}, ", "nMesSinfExport", "cTipoDoc", "cFolio", "cCodProv", "IdInvert")
            vSQLFields += String.Format("{0}, {1}, {2}, {3}, {4}, ", "nMontoXML", "nIdGrupoXML", "nIdProcImportacion", "cParidad", "CopaConceptoServicio")
            vSQLFields += String.Format("{0}, {1}", "IsEditedOrCreated", "cMotivoEdicion")

            Dim vSQLValues As String = String.Empty
            ' Registration date comes from the server (GETDATE()). The row is stored for this
            ' book, marked active, and tagged with the escaped initials of the current global
            ' user.
            vSQLValues += String.Format("{0}, {1}, {2}, '{3}', ", "GETDATE()", IdBookPolizas, "1", Funciones.sqlEscape(LORVAVEX.PROCNASA.GLOBAL.gUsuario.Iniciales))
            ' New rows start with cDELETED and Deleted both 0 and cOrigen 'SQUARE'. Update and
            ' ActualizaPolizasExistentes filter on cDELETED = 0 and set Deleted to 1.
            vSQLValues += String.Format("{0}, {1}, {2}, ", "0", "0", "'SQUARE'")
            ' For strings, Nothing becomes SQL NULL, and any other value, including an empty
            ' string, is escaped and quoted.
            vSQLValues += String.Format("{0}, {1}, {2}, {3}, {4}, ",
                          IIf(Not PolizaDetalleInfo.CveEmpresa Is Nothing, String.Format("'{0}'", Funciones.sqlEscape(PolizaDetalleInfo.CveEmpresa)), "NULL"),
                          IIf(Not PolizaDetalleInfo.CveBusqueda1 Is Nothing, String.Format("'{0}'", Funciones.sqlEscape(PolizaDetalleInfo.CveBusqueda1)), "NULL"),
                          IIf(Not PolizaDetalleInfo.CveBusqueda2 Is Nothing, String.Format("'{0}'", Funciones.sqlEscape(PolizaDetalleInfo.CveBusqueda2)), "NULL"),
                          IIf(Not PolizaDetalleInfo.Estatus Is Nothing, String.Format("'{0}'", Funciones.sqlEscape(PolizaDetalleInfo.Estatus)), "NULL"),
                          IIf(Not PolizaDetalleInfo.CveCtaContable Is Nothing, String.Format("'{0}'", Funciones.sqlEscape(PolizaDetalleInfo.CveCtaContable)), "NULL"))
            ' cNumCliente receives SerieReferencia. The column names differ from the property
            ' names in several places, so the mapping follows position, not name.
            vSQLValues += String.Format("{0}, {1}, {2}, {3}, {4}, ",
                          IIf(Not PolizaDetalleInfo.CveDepartamento Is Nothing, String.Format("'{0}'", Funciones.sqlEscape(PolizaDetalleInfo.CveDepartamento)), "NULL"),
                          IIf(Not PolizaDetalleInfo.SerieReferencia Is Nothing, String.Format("'{0}'", Funciones.sqlEscape(PolizaDetalleInfo.SerieReferencia)), "NULL"),
                          IIf(Not PolizaDetalleInfo.EstatusDet Is Nothing, String.Format("'{0}'", Funciones.sqlEscape(PolizaDetalleInfo.EstatusDet)), "NULL"),
                          IIf(Not PolizaDetalleInfo.TipoMovimiento Is Nothing, String.Format("'{0}'", Funciones.sqlEscape(PolizaDetalleInfo.TipoMovimiento)), "NULL"),
                          IIf(Not PolizaDetalleInfo.CveFlujo Is Nothing, String.Format("'{0}'", Funciones.sqlEscape(PolizaDetalleInfo.CveFlujo)), "NULL"))
            vSQLValues += String.Format("{0}, {1}, {2}, {3}, ",
                          IIf(Not PolizaDetalleInfo.RFCxml Is Nothing, String.Format("'{0}'", Funciones.sqlEscape(PolizaDetalleInfo.RFCxml)), "NULL"),
                          IIf(Not PolizaDetalleInfo.versPoliza Is Nothing, String.Format("'{0}'", Funciones.sqlEscape(PolizaDetalleInfo.versPoliza)), "NULL"),
                          IIf(Not PolizaDetalleInfo.Moneda Is Nothing, String.Format("'{0}'", Funciones.sqlEscape(PolizaDetalleInfo.Moneda)), "NULL"),
                          IIf(Not PolizaDetalleInfo.DescripCuenta Is Nothing, String.Format("'{0}'", Funciones.sqlEscape(PolizaDetalleInfo.DescripCuenta)), "NULL"))
            ' cFuente receives UUIDxml. Dates are written as 'yyyyMMdd'. An unset DateTime formats
            ' as 00010101 and is stored as NULL.
            vSQLValues += String.Format("{0}, {1}, {2}, {3}, {4}, ",
                          IIf(Not PolizaDetalleInfo.ReferenciaMovto Is Nothing, String.Format("'{0}'", Funciones.sqlEscape(PolizaDetalleInfo.ReferenciaMovto)), "NULL"),
                          IIf(Not PolizaDetalleInfo.ReferPoliza Is Nothing, String.Format("'{0}'", Funciones.sqlEscape(PolizaDetalleInfo.ReferPoliza)), "NULL"),
                          IIf(Not PolizaDetalleInfo.UUIDxml Is Nothing, String.Format("'{0}'", Funciones.sqlEscape(PolizaDetalleInfo.UUIDxml)), "NULL"),
                          IIf(PolizaDetalleInfo.FechaPoliza.ToString("yyyyMMdd") <> "00010101", String.Format("'{0}'", PolizaDetalleInfo.FechaPoliza.ToString("yyyyMMdd")), "NULL"),
                          IIf(PolizaDetalleInfo.FechaMovto.ToString("yyyyMMdd") <> "00010101", String.Format("'{0}'", PolizaDetalleInfo.FechaMovto.ToString("yyyyMMdd")), "NULL"))
            ' The last value of this group is the movement number from the caller, stored in
            ' cTransaccion. cPeriodoCapt receives IdCapturaContable.
            vSQLValues += String.Format("{0}, {1}, {2}, {3}, {4}, ",
                          IIf(PolizaDetalleInfo.FechaDocumento.ToString("yyyyMMdd") <> "00010101", String.Format("'{0}'", PolizaDetalleInfo.FechaDocumento.ToString("yyyyMMdd")), "NULL"),
                          IIf(Not PolizaDetalleInfo.FolioPoliza.ToString Is Nothing, PolizaDetalleInfo.FolioPoliza, "NULL"),
                          IIf(Not PolizaDetalleInfo.NumPoliza Is Nothing, PolizaDetalleInfo.NumPoliza, "NULL"),
                          IIf(Not PolizaDetalleInfo.IdCapturaContable.ToString Is Nothing, PolizaDetalleInfo.IdCapturaContable, "NULL"),
                          NumeroDemovimiento)
            ' Numeric values are written unquoted, so their text must be valid as a SQL literal.
            vSQLValues += String.Format("{0}, {1}, {2}, {3}, {4}, ",
                          IIf(Not PolizaDetalleInfo.Cargo.ToString Is Nothing, PolizaDetalleInfo.Cargo, "NULL"),
                          IIf(Not PolizaDetalleInfo.Credito.ToString Is Nothing, PolizaDetalleInfo.Credito, "NULL"),
                          IIf(Not PolizaDetalleInfo.NumReferencia Is Nothing, String.Format("'{0}'", Funciones.sqlEscape(PolizaDetalleInfo.NumReferencia)), "NULL"),
                          IIf(Not PolizaDetalleInfo.MesProceso.ToString Is Nothing, PolizaDetalleInfo.MesProceso, "NULL"),
                          IIf(Not PolizaDetalleInfo.AnioProceso.ToString Is Nothing, PolizaDetalleInfo.AnioProceso, "NULL"))
            vSQLValues += String.Format("{0}, {1}, {2}, {3}, {4}, ",
                          IIf(Not PolizaDetalleInfo.MesSinfExport.ToString Is Nothing, PolizaDetalleInfo.MesSinfExport, "NULL"),
                          IIf(Not PolizaDetalleInfo.INV_TipoDoc.ToString Is Nothing, PolizaDetalleInfo.INV_TipoDoc, "NULL"),
                          IIf(Not PolizaDetalleInfo.INV_NoDoc.ToString Is Nothing, PolizaDetalleInfo.INV_NoDoc, "NULL"),
                          IIf(Not PolizaDetalleInfo.INV_IdSupplier.ToString Is Nothing, PolizaDetalleInfo.INV_IdSupplier, "NULL"),
                          IIf(Not PolizaDetalleInfo.IdGuardata.ToString Is Nothing, PolizaDetalleInfo.IdGuardata, "NULL"))
            ' Paridad is written unquoted through ToString. CopaConceptoServicio is escaped and
            ' quoted. Each becomes NULL when Nothing.
            vSQLValues += String.Format("{0}, {1}, {2}, {3}, {4}, ",
                          IIf(Not PolizaDetalleInfo.MontoXML.ToString Is Nothing, PolizaDetalleInfo.MontoXML, "NULL"),
                          IIf(Not PolizaDetalleInfo.IdGrupoXMLs.ToString Is Nothing, PolizaDetalleInfo.IdGrupoXMLs, "NULL"),
                          IIf(Not PolizaDetalleInfo.IdProcesoImportacion.ToString Is Nothing, PolizaDetalleInfo.IdProcesoImportacion, "NULL"),
                          If(Not PolizaDetalleInfo.Paridad Is Nothing, PolizaDetalleInfo.Paridad.ToString, "NULL"),
                          If(Not PolizaDetalleInfo.CopaConceptoServicio Is Nothing, String.Format("'{0}'", Funciones.sqlEscape(PolizaDetalleInfo.CopaConceptoServicio.ToString)), "NULL"))
            ' ManuallyCreated goes to IsEditedOrCreated as 1 or 0.
            vSQLValues += String.Format("{0}, {1}",
                          IIf(Not PolizaDetalleInfo.ManuallyCreated.ToString Is Nothing, IIf(PolizaDetalleInfo.ManuallyCreated = True, 1, 0), "NULL"),
                          IIf(Not PolizaDetalleInfo.MotivoEdicion Is Nothing, String.Format("'{0}'", Funciones.sqlEscape(PolizaDetalleInfo.MotivoEdicion)), "NULL"))

            ' The trailing SELECT returns the book's records as a result set. In Save the whole
            ' batch runs through ExecuteNonQuery, so those rows are not read there.
            Insert = String.Format(" INSERT INTO {0} ( {1} ) VALUES ( {2} ) ; SELECT * FROM getBookRecord2({3}) ", HeaderTableName, vSQLFields, vSQLValues, IdBookPolizas)

        End Function

        'Esta funcion se requiere para poder usar el UPDATEMOVTO en el negocio
        Public Function Update(PolizaDetalleInfo As CLS_PolizaInfo) As String
            ' Builds the SET list for one existing row. Insert-only columns such as cFechaRegis,
            ' IdBook, cOrigen and cTransaccion are not touched, so an updated row keeps its
            ' original movement number.
            Dim vSQLFields As String = String.Empty
            ' Every update marks the row GUARDADO = 1 and records the current user's initials in
            ' cRegisMod.
            vSQLFields += String.Format("{0} = {1}, {2} = '{3}'", "GUARDADO", "1", "cRegisMod", Funciones.sqlEscape(LORVAVEX.PROCNASA.GLOBAL.gUsuario.Iniciales))
            vSQLFields += String.Format(", {0} = {1}, {2} = {3}", "cCveEmpresa", IIf(Not PolizaDetalleInfo.CveEmpresa Is Nothing, String.Format("'{0}'", Funciones.sqlEscape(PolizaDetalleInfo.CveEmpresa)), "NULL"), "cCveBusqueda1", IIf(Not PolizaDetalleInfo.CveBusqueda1 Is Nothing, String.Format("'{0}'", Funciones.sqlEscape(PolizaDetalleInfo.CveBusqueda1)), "NULL"))
            vSQLFields += String.Format(", {0} = {1}, {2} = {3}", "cCveBusqueda2", IIf(Not PolizaDetalleInfo.CveBusqueda2 Is Nothing, String.Format("'{0}'", Funciones.sqlEscape(PolizaDetalleInfo.CveBusqueda2)), "NULL"), "cEstatus", IIf(Not PolizaDetalleInfo.Estatus Is Nothing, String.Format("'{0}'", Funciones.sqlEscape(PolizaDetalleInfo.Estatus)), "NULL"))
            vSQLFields += String.Format(", {0} = {1}, {2} = {3}", "cCveCuenta", IIf(Not PolizaDetalleInfo.CveCtaContable Is Nothing, String.Format("'{0}'", Funciones.sqlEscape(PolizaDetalleInfo.CveCtaContable)), "NULL"), "cCveDepto", IIf(Not PolizaDetalleInfo.CveDepartamento Is Nothing, String.Format("'{0}'", Funciones.sqlEscape(PolizaDetalleInfo.CveDepartamento)), "NULL"))
            ' As in Insert, cNumCliente is filled from SerieReferencia and cFuente from UUIDxml,
            ' so both statements write the same columns from the same properties.
            vSQLFields += String.Format(", {0} = {1}, {2} = {3}", "cNumCliente", IIf(Not PolizaDetalleInfo.SerieReferencia Is Nothing, String.Format("'{0}'", Funciones.sqlEscape(PolizaDetalleInfo.SerieReferencia)), "NULL"), "cEstatusDet", IIf(Not PolizaDetalleInfo.EstatusDet Is Nothing, String.Format("'{0}'", Funciones.sqlEscape(PolizaDetalleInfo.EstatusDet)), "NULL"))
            vSQLFields += String.Format(", {0} = {1}, {2} = {3}", "cTipoMov", IIf(Not PolizaDetalleInfo.TipoMovimiento Is Nothing, String.Format("'{0}'", Funciones.sqlEscape(PolizaDetalleInfo.TipoMovimiento)), "NULL"), "cCveFlujo", IIf(Not PolizaDetalleInfo.CveFlujo Is Nothing, String.Format("'{0}'", Funciones.sqlEscape(PolizaDetalleInfo.CveFlujo)), "NULL"))
            vSQLFields += String.Format(", {0} = {1}, {2} = {3}", "cRFC", IIf(Not PolizaDetalleInfo.RFCxml Is Nothing, String.Format("'{0}'", Funciones.sqlEscape(PolizaDetalleInfo.RFCxml)), "NULL"), "cVersionXML", IIf(Not PolizaDetalleInfo.versPoliza Is Nothing, String.Format("'{0}'", Funciones.sqlEscape(PolizaDetalleInfo.versPoliza)), "NULL"))
            vSQLFields += String.Format(", {0} = {1}, {2} = {3}", "cMoneda", IIf(Not PolizaDetalleInfo.Moneda Is Nothing, String.Format("'{0}'", Funciones.sqlEscape(PolizaDetalleInfo.Moneda)), "NULL"), "cDescuenta", IIf(Not PolizaDetalleInfo.DescripCuenta Is Nothing, String.Format("'{0}'", Funciones.sqlEscape(PolizaDetalleInfo.DescripCuenta)), "NULL"))
            vSQLFields += String.Format(", {0} = {1}, {2} = {3}", "cReferencia", IIf(Not PolizaDetalleInfo.ReferenciaMovto Is Nothing, String.Format("'{0}'", Funciones.sqlEscape(PolizaDetalleInfo.ReferenciaMovto)), "NULL"), "cReferenciaAux", IIf(Not PolizaDetalleInfo.ReferPoliza Is Nothing, String.Format("'{0}'", Funciones.sqlEscape(PolizaDetalleInfo.ReferPoliza)), "NULL"))
            vSQLFields += String.Format(", {0} = {1}, {2} = {3}", "cFuente", IIf(Not PolizaDetalleInfo.UUIDxml Is Nothing, String.Format("'{0}'", Funciones.sqlEscape(PolizaDetalleInfo.UUIDxml)), "NULL"), "cFechaAfectac", IIf(PolizaDetalleInfo.FechaPoliza.ToString("yyyyMMdd") <> "00010101", String.Format("'{0}'", PolizaDetalleInfo.FechaPoliza.ToString("yyyyMMdd")), "NULL"))
            vSQLFields += String.Format(", {0} = {1}, {2} = {3}", "cFechaCptoDocto", IIf(PolizaDetalleInfo.FechaMovto.ToString("yyyyMMdd") <> "00010101", String.Format("'{0}'", PolizaDetalleInfo.FechaMovto.ToString("yyyyMMdd")), "NULL"), "cFecha_Entrada", IIf(PolizaDetalleInfo.FechaDocumento.ToString("yyyyMMdd") <> "00010101", String.Format("'{0}'", PolizaDetalleInfo.FechaDocumento.ToString("yyyyMMdd")), "NULL"))
            vSQLFields += String.Format(", {0} = {1}, {2} = {3}", "cFolioPoliza", IIf(Not PolizaDetalleInfo.FolioPoliza.ToString Is Nothing, PolizaDetalleInfo.FolioPoliza, "NULL"), "cNumeroPoliza", IIf(Not PolizaDetalleInfo.NumPoliza.ToString Is Nothing, PolizaDetalleInfo.NumPoliza, "NULL"))
            vSQLFields += String.Format(", {0} = {1}, {2} = {3}", "cPeriodoCapt", IIf(Not PolizaDetalleInfo.IdCapturaContable.ToString Is Nothing, PolizaDetalleInfo.IdCapturaContable, "NULL"), "cCargo", IIf(Not PolizaDetalleInfo.Cargo.ToString Is Nothing, PolizaDetalleInfo.Cargo, "NULL"))
            vSQLFields += String.Format(", {0} = {1}, {2} = {3}", "cAbono", IIf(Not PolizaDetalleInfo.Credito.ToString Is Nothing, PolizaDetalleInfo.Credito, "NULL"), "cFolioDeRef", IIf(Not PolizaDetalleInfo.NumReferencia Is Nothing, String.Format("'{0}'", Funciones.sqlEscape(PolizaDetalleInfo.NumReferencia)), "NULL"))
            vSQLFields += String.Format(", {0} = {1}, {2} = {3}", "cPeriodo", IIf(Not PolizaDetalleInfo.MesProceso.ToString Is Nothing, PolizaDetalleInfo.MesProceso, "NULL"), "cEjercicio", IIf(Not PolizaDetalleInfo.AnioProceso.ToString Is Nothing, PolizaDetalleInfo.AnioProceso, "NULL"))
            vSQLFields += String.Format(", {0} = {1}, {2} = {3}", "nMesSinfExport", IIf(Not PolizaDetalleInfo.MesSinfExport.ToString Is Nothing, PolizaDetalleInfo.MesSinfExport, "NULL"), "cTipoDoc", IIf(Not PolizaDetalleInfo.INV_TipoDoc.ToString Is Nothing, PolizaDetalleInfo.INV_TipoDoc, "NULL"))
            vSQLFields += String.Format(", {0} = {1}, {2} = {3}", "cFolio", IIf(Not PolizaDetalleInfo.INV_NoDoc.ToString Is Nothing, PolizaDetalleInfo.INV_NoDoc, "NULL"), "cCodProv", IIf(Not PolizaDetalleInfo.INV_IdSupplier.ToString Is Nothing, PolizaDetalleInfo.INV_IdSupplier, "NULL"))
            vSQLFields += String.Format(", {0} = {1}, {2} = {3}", "IdInvert", IIf(Not PolizaDetalleInfo.IdGuardata.ToString Is Nothing, PolizaDetalleInfo.IdGuardata, "NULL"), "nMontoXML", IIf(Not PolizaDetalleInfo.MontoXML.ToString Is Nothing, PolizaDetalleInfo.MontoXML, "NULL"))
            vSQLFields += String.Format(", {0} = {1}, {2} = {3}", "nIdGrupoXML", IIf(Not PolizaDetalleInfo.IdGrupoXMLs.ToString Is Nothing, PolizaDetalleInfo.IdGrupoXMLs, "NULL"), "nIdProcImportacion", IIf(Not PolizaDetalleInfo.IdProcesoImportacion.ToString Is Nothing, PolizaDetalleInfo.IdProcesoImportacion, "NULL"))
            ' Paridad is written unquoted, as in Insert.
            vSQLFields += String.Format(", {0} = {1}", "cParidad", IIf(Not PolizaDetalleInfo.Paridad Is Nothing, PolizaDetalleInfo.Paridad, "NULL"))
            vSQLFields += String.Format(", {0} = {1}", "CopaConceptoServicio", IIf(Not PolizaDetalleInfo.CopaConceptoServicio Is Nothing, String.Format("'{0}'", Funciones.sqlEscape(PolizaDetalleInfo.CopaConceptoServicio.ToString)), "NULL"))
            vSQLFields += String.Format(", {0} = {1}", "cMotivoEdicion", IIf(Not PolizaDetalleInfo.MotivoEdicion Is Nothing, String.Format("'{0}'", Funciones.sqlEscape(PolizaDetalleInfo.MotivoEdicion)), "NULL"))
            ' Format index {3} is the row Id and {2} is the book Id. Rows already flagged with
            ' cDELETED are left unchanged. removeBookRecordAssigned runs for the book before its
            ' records are read back with getBookRecord2.
            Update = String.Format(" UPDATE {0} SET {1} WHERE Id = {3} AND cDELETED = 0 ; EXEC [removeBookRecordAssigned] {2} ; SELECT * FROM getBookRecord2({2}) ", HeaderTableName, vSQLFields, IdBookPolizas, PolizaDetalleInfo.Id)
        End Function

        ''' <summary>
        ''' Returns one UPDATE per row that sets GUARDADO = 1 and Deleted = 1 on rows not already
        ''' removed through cDELETED. An empty list returns an empty string, which is why Save calls
        ''' it only when the list has items.
        ''' </summary>
        Public Function ActualizaPolizasExistentes(ListaPolizaInvert As List(Of CLS_PolizaInfo)) As String
            ActualizaPolizasExistentes = String.Empty
            For Each PIDet As CLS_PolizaInfo In ListaPolizaInvert
                'Hay que Actualizar el Id Polizas para no permitir ediciones del usuario
                ActualizaPolizasExistentes += String.Format(" UPDATE {0} SET GUARDADO = 1, Deleted = 1 WHERE Id = {1} AND cDELETED = 0 ", HeaderTableName, PIDet.Id)
            Next
        End Function

        ''' <summary>
        ''' Checks one póliza before writing. Null or empty lists, negative amounts, rows with both
        ''' amounts at zero and mixed folios throw. Only an imbalance above 2 or a missing
        ''' department returns False.
        ''' </summary>
        Public Function PolizaEsValida(DetalleDePoliza As List(Of CLS_PolizaInfo)) As Boolean

            Dim vTotalCargos As Double = 0.00
            Dim vTotalAbonos As Double = 0.00

            Dim vCntCtasContablesSinDepartamento As Integer = 0
            Dim vCTA As CLS_PolizaInfo
            Dim vTmp As CLS_PolizaInfo
            ' A null or empty list throws here instead of returning False, so both Save overloads
            ' reach their Catch blocks in that case.
            If Not DetalleDePoliza Is Nothing AndAlso DetalleDePoliza.Count > 0 Then
                ' The first row's folio is the reference. A first row with folio 0 followed by a
                ' row with folio 5 still throws, because 0 differs from 5.
                Dim vFolioPoliza As Integer = DetalleDePoliza(0).FolioPoliza
                For Each vTmp In DetalleDePoliza
                    vCTA = vTmp

                    ' Totals are accumulated as Double and used only for the balance test after
                    ' the loop.
                    vTotalCargos += vCTA.Cargo
                    vTotalAbonos += vCTA.Credito

                    ' Each row is checked on its own. A row must have a non-negative charge and
                    ' credit, and at least one of them above zero.
                    If vCTA.Cargo < 0 Then Throw New Exception(String.Format("CARGO NEGATIVO:Cuenta contable {0} no puede tener importe negativo. CVETIPOAFECT 53", vCTA.CveCtaContable))
                    If vCTA.Credito < 0 Then Throw New Exception(String.Format("ABONO NEGATIVO:Cuenta contable {0} no puede tener importe negativo. CVETIPOAFECT 53", vCTA.CveCtaContable))
                    If (vCTA.Cargo + vCTA.Credito) <= 0 Then Throw New Exception(String.Format("TIENE CARGO Y ABONO EN CERO:Cuenta contable {0} no puede tener importe negativo. CVETIPOAFECT 52", vCTA.CveCtaContable))

                    'Validar que la Poliza tenga cuenta contable que necesita departamento y no traiga departamento
                    If vTmp.CveDepartamento Is Nothing Then
                        ' Only accounts "1112" and "1113" may come without a department. Any other
                        ' row without one, including a row whose account is Nothing, makes the
                        ' póliza invalid.
                        If Not vTmp.CveCtaContable = "1112" AndAlso Not vTmp.CveCtaContable = "1113" Then
                            vCntCtasContablesSinDepartamento += 1
                        End If
                    End If

                    'Esto valida si hay mas de un FolioPoliza
                    If vCTA.FolioPoliza > 0 Then
                        ' Rows with folio 0 are skipped by this check, but only when the first row
                        ' has a folio above 0.
                        If vFolioPoliza <> vCTA.FolioPoliza Then Throw New Exception(String.Format("La Poliza debe tener solo un Folio Poliza, tiene las siguientes polizas {0} y {1}", vFolioPoliza, vCTA.FolioPoliza))
                    End If

                    vCTA = Nothing
                Next
            Else
                Throw New Exception("No hay poliza por crear")
            End If

            'Esto es para validar que tenga la misma sumatoria de cargos y abonos, es decir, que está cuadrada la Poliza
            If Math.Abs(vTotalCargos - vTotalAbonos) <= 2 AndAlso vCntCtasContablesSinDepartamento = 0 Then
                ' Valid when charges and credits differ by at most 2 and every row meets the
                ' department rule. Example: 1000.00 against 998.50 differs by 1.50 and passes,
                ' while 1000.00 against 997.00 returns False.
                Return True
            Else
                Return False
            End If
        End Function

        ''' <summary>
        ''' True as soon as any row has a folio above 0. Save then allocates no new folio and leaves
        ''' rows with folio 0 as they are.
        ''' </summary>
        Public Function RegistrosTienenFolioPoliza(PolizaInfo As List(Of CLS_PolizaInfo)) As Boolean
            If Not PolizaInfo Is Nothing AndAlso PolizaInfo.Count > 0 Then
                For Each vPI As CLS_PolizaInfo In PolizaInfo
                    If vPI.FolioPoliza > 0 Then
                        Return True
                    End If
                Next
            End If

            ' A null or empty list also returns False here. PolizaEsValida then throws for that
            ' list.
            Return False
        End Function

    End Class
End Namespace
