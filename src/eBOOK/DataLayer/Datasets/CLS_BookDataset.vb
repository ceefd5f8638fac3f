Imports System.Data.SqlClient
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.PROCNASA.[GLOBAL]
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.DataLayer

Namespace eBOOK.DataLayer.Datasets
Public Class CLS_BookDataset
    Private _HeaderDA As SqlClient.SqlDataAdapter
    ''' <summary>
    ''' Only CargarDetalle assigns this adapter, so it stays Nothing unless a constructor called
    ''' with LoadDetails True ran; the Update paths check DetailsTable before touching it.
    ''' </summary>
    Private _DetailsDA As SqlClient.SqlDataAdapter
    Private _HeaderTable As DataTable
    ''' <summary>
    ''' Set by CargarCabecera from the book id, and CargarDetalle puts it inside its subselect, so
    ''' the header must be loaded before the detail.
    ''' </summary>
    Private _TableName As String
    Private _ConnectionString As String
    Private _DetailsTable As DataTable
    Private _TableNameDet As String
    ''' <summary>
    ''' Assigned only by CargarTodo, where it holds both tables and the "Det" relation that
    ''' ActualizarOperacionesDetalle walks with GetParentRow.
    ''' </summary>
    Private _bookDataSet As DataSet

    ''' <summary>
    ''' Most constructors fill the connection string from CONFIG first, then load only the header
    ''' rows of the given book.
    ''' </summary>
    Public Sub New(ByVal BookId As Integer)
        Comprobar_ConnectionString()
        CargarCabecera(BookId, String.Empty, String.Empty)
    End Sub

    Public Sub New(ByVal BookId As Integer, ByVal DesiredFilter As String)
        Comprobar_ConnectionString()
        CargarCabecera(BookId, DesiredFilter, String.Empty)
    End Sub

    ''' <summary>
    ''' With LoadDetails True, CargarTodo loads header, detail and their relation; otherwise only
    ''' the header is loaded and later updates write only header rows.
    ''' </summary>
    Public Sub New(ByVal BookId As Integer, ByVal DesiredFilter As String, ByVal OderString As String,
                   ByVal LoadDetails As Boolean)
        Comprobar_ConnectionString()
        If LoadDetails = True Then
            CargarTodo(BookId, DesiredFilter, OderString)
        Else
            CargarCabecera(BookId, DesiredFilter, OderString)
        End If
    End Sub

    ''' <summary>
    ''' This overload does not call Comprobar_ConnectionString, so pConnectionString is used exactly
    ''' as given, with no fallback to CONFIG.SystemConnectionString.
    ''' </summary>
    Public Sub New(ByVal pConnectionString As String, ByVal BookId As Integer, ByVal DesiredFilter As String)
        _ConnectionString = pConnectionString
        CargarCabecera(BookId, DesiredFilter, String.Empty)
    End Sub

    ''' <summary>
    ''' The book name is turned into an id by a CLS_Conf_Bloq built with no arguments, before any
    ''' connection string passed here could matter.
    ''' </summary>
    Public Sub New(ByVal BookName As String)
        Comprobar_ConnectionString()
        CargarCabecera(New CLS_Conf_Bloq().GetBookId(BookName), String.Empty, String.Empty)
    End Sub

    Public Sub New(ByVal BookName As String, ByVal DesiredFilter As String)
        Comprobar_ConnectionString()
        CargarCabecera(New CLS_Conf_Bloq().GetBookId(BookName), DesiredFilter, String.Empty)
    End Sub

    Public Sub New(ByVal BookId As Integer, ByVal DesiredFilter As String, ByVal OrderString As String)
        Comprobar_ConnectionString()
        CargarCabecera(BookId, DesiredFilter, OrderString)
    End Sub

    Public Sub New(ByVal BookName As String, ByVal DesiredFilter As String, ByVal OrderString As String)
        Comprobar_ConnectionString()
        CargarCabecera(New CLS_Conf_Bloq().GetBookId(BookName), DesiredFilter, OrderString)
    End Sub

    Public Sub New(ByVal BookId As Integer, ByVal DesiredFilter As String, ByVal OrderString As String,
                   ByVal pConnectionString As String)
        ' Assigning before Comprobar_ConnectionString means the CONFIG fallback applies only when
        ' pConnectionString is Nothing or blank.
        _ConnectionString = pConnectionString
        Comprobar_ConnectionString()
        CargarCabecera(BookId, DesiredFilter, OrderString)
    End Sub

    Public Sub New(ByVal BookName As String, ByVal DesiredFilter As String, ByVal OrderString As String,
                   ByVal pConnectionString As String)
        _ConnectionString = pConnectionString
        Comprobar_ConnectionString()
        ' The name-to-id lookup is given the same explicit connection string, so the id and the
        ' header data come from the same source.
        Dim tmpBloq As New CLS_Conf_Bloq(pConnectionString)
        Dim BookID As Integer = tmpBloq.GetBookId(BookName, pConnectionString)
        CargarCabecera(BookID, DesiredFilter, OrderString)
    End Sub

    ''' <summary>
    ''' Both the id lookup and the header load run on the caller's transaction; _ConnectionString
    ''' still defaults to CONFIG and is what the parameterless Update would use.
    ''' </summary>
    Public Sub New(ByVal BookName As String, ByVal DesiredFilter As String, ByVal Transaction As CLS_SqlCommandWithTransaction)
        Comprobar_ConnectionString()
        Dim tmpBloq As New CLS_Conf_Bloq() With {.Transaction = Transaction}
        CargarCabecera(tmpBloq.GetBookId(BookName), DesiredFilter, String.Empty, Transaction)
    End Sub

    Public Property HeaderTable() As DataTable
        Get
            Return _HeaderTable
        End Get
        Set(ByVal Value As DataTable)
            _HeaderTable = Value
        End Set
    End Property

    Public Property TableName() As String
        Get
            Return _TableName
        End Get
        Set(ByVal Value As String)
            _TableName = Value
        End Set
    End Property

    Public Property ConnectionString() As String
        Get
            Return _ConnectionString
        End Get
        Set(ByVal Value As String)
            _ConnectionString = Value
        End Set
    End Property

    Public Property DetailsTable() As DataTable
        Get
            Return _DetailsTable
        End Get
        Set(ByVal Value As DataTable)
            _DetailsTable = Value
        End Set
    End Property

    Public Property TableNameDet() As String
        Get
            Return _TableNameDet
        End Get
        Set(ByVal value As String)
            _TableNameDet = value
        End Set
    End Property

    Public Property BookDataSet() As DataSet
        Get
            Return _bookDataSet
        End Get
        Set(ByVal Value As DataSet)
            _bookDataSet = Value
        End Set
    End Property

    ''' <summary>
    ''' A connection string already set by a constructor is kept; only Nothing or whitespace is
    ''' replaced by CONFIG.SystemConnectionString.
    ''' </summary>
    Private Sub Comprobar_ConnectionString()
        If _ConnectionString Is Nothing OrElse _ConnectionString.Trim = String.Empty Then
            _ConnectionString = CONFIG.SystemConnectionString
        End If
    End Sub

    ''' <summary>
    ''' Builds "SELECT * FROM &lt;table&gt; [ WHERE filter] ORDER BY 1[, order]". With filter
    ''' "Mes=3" and order "Id DESC" the text ends " WHERE Mes=3 ORDER BY 1, Id DESC"; both strings
    ''' are inserted verbatim.
    ''' </summary>
    Private Sub CargarCabecera(ByVal BookId As Integer, ByVal DesiredFilter As String, ByVal OderString As String)
        Try
            TableName = Functions.GetHeaderTableName(BookId, _ConnectionString)

            Dim sCommand As New Text.StringBuilder
            sCommand.AppendFormat("SELECT * FROM {0} ", TableName)
            sCommand.AppendFormat("{0}",
                                  IIf(Not String.IsNullOrEmpty(DesiredFilter),
                                      String.Format(" WHERE {0}", DesiredFilter), String.Empty))
            ' Rows are always sorted by the first column; OderString only adds further keys after
            ' a comma, so it must be a bare column list.
            sCommand.Append(" ORDER BY 1")
            If Not String.IsNullOrEmpty(OderString) Then sCommand.Append(String.Format(", {0}", OderString))

            Dim tmpConnection As Tuple(Of SqlConnection, SqlTransaction)
            ' When SqlHelper.CHKConnections is set, the select runs on the connection and
            ' transaction from GetCHKConnections; otherwise the adapter opens and closes its own
            ' connection during Fill.
            If Not SqlHelper.CHKConnections Is Nothing Then
                tmpConnection = SqlHelper.GetCHKConnections(_ConnectionString)
                Dim tmpCommand As New SqlCommand(sCommand.ToString, tmpConnection.Item1, tmpConnection.Item2)
                _HeaderDA = New System.Data.SqlClient.SqlDataAdapter(tmpCommand)
            Else
                _HeaderDA = New System.Data.SqlClient.SqlDataAdapter(sCommand.ToString, _ConnectionString)
            End If
            ' The builder derives insert, update and delete from the select's single-table schema;
            ' bracket quoting handles column names with spaces or reserved words, and True uses
            ' column names as parameter names.
            Dim HeaderCommBuilder As New SqlCommandBuilder(_HeaderDA)
            Try
                HeaderCommBuilder.QuotePrefix = "["
                HeaderCommBuilder.QuoteSuffix = "]"

                ' 3600 seconds is one hour; only the select and insert commands get this timeout
                ' here.
                _HeaderDA.SelectCommand.CommandTimeout = 3600

                _HeaderDA.InsertCommand =
                    CLS_BookDataAdapter.GetBookInsertCommand(HeaderCommBuilder.GetInsertCommand(True))
                _HeaderDA.InsertCommand.CommandTimeout = 3600

                ' The delete command is the only one also given the table name.
                _HeaderDA.DeleteCommand = CLS_BookDataAdapter.GetBookDeleteCommand(TableName,
                                                                                   HeaderCommBuilder.GetDeleteCommand(
                                                                                       True))
                _HeaderDA.UpdateCommand =
                    CLS_BookDataAdapter.GetBookUpdateCommand(HeaderCommBuilder.GetUpdateCommand(True))

                HeaderTable = New DataTable("Hdr")
                ' Fill creates the columns from the query result, so the defaults below need
                ' Book_Id, RowSelected, RowFlag and Request to exist; a missing one throws and is
                ' reported as a header load error.
                _HeaderDA.Fill(HeaderTable)

                ' Rows that callers add later get the book id and these flags without setting
                ' them.
                HeaderTable.Columns("Book_Id").DefaultValue = BookId
                HeaderTable.Columns("RowSelected").DefaultValue = 0
                HeaderTable.Columns("RowFlag").DefaultValue = 0
                HeaderTable.Columns("Request").DefaultValue = 1
                If HeaderTable.Columns.Contains("Uid") Then
                    ' Guid.NewGuid runs once here, so every row added afterwards starts with the
                    ' same Uid; Update replaces it with a fresh Guid per added row.
                    HeaderTable.Columns("Uid").DefaultValue = Guid.NewGuid
                End If
            Finally
                ' Disposing the builder leaves the commands already taken from it assigned on the
                ' adapter.
                HeaderCommBuilder.Dispose()
            End Try
        Catch ex As Exception
            ' Only the original message is carried into the new exception; the original exception
            ' is not attached as its inner exception.
            Dim msgerror As String = String.Format("Error Cargando Cabecera: '{0}'", ex.Message)
            Console.WriteLine(msgerror)
            Throw New Exception(msgerror)
        End Try
    End Sub

    ''' <summary>
    ''' Same query and defaults as the other overload, but each command is bound explicitly to the
    ''' caller's transaction, and there is no CHKConnections branch.
    ''' </summary>
    Private Sub CargarCabecera(ByVal BookId As Integer, ByVal DesiredFilter As String, ByVal OderString As String,
                               ByVal Transaccion As CLS_SqlCommandWithTransaction)
        Try
            TableName = Functions.GetHeaderTableName(BookId, Transaccion)

            Dim sCommand As New Text.StringBuilder
            sCommand.AppendFormat("SELECT * FROM {0} ", TableName)
            sCommand.AppendFormat("{0}",
                                  IIf(Not String.IsNullOrEmpty(DesiredFilter),
                                      String.Format(" WHERE {0}", DesiredFilter), String.Empty))
            sCommand.Append(" ORDER BY 1")
            If Not String.IsNullOrEmpty(OderString) Then sCommand.Append(String.Format(", {0}", OderString))

            ' The command uses the transaction's own connection, which is the pairing SqlCommand
            ' requires when a transaction is set.
            Dim tmpCommand As New SqlCommand(sCommand.ToString, Transaccion.Transaction.Connection, Transaccion.Transaction)
            _HeaderDA = New System.Data.SqlClient.SqlDataAdapter(tmpCommand)

            Dim HeaderCommBuilder As New SqlCommandBuilder(_HeaderDA)
            Try
                HeaderCommBuilder.QuotePrefix = "["
                HeaderCommBuilder.QuoteSuffix = "]"

                _HeaderDA.SelectCommand.CommandTimeout = 3600
                _HeaderDA.SelectCommand.Transaction = Transaccion.Transaction

                _HeaderDA.InsertCommand =
                    CLS_BookDataAdapter.GetBookInsertCommand(HeaderCommBuilder.GetInsertCommand(True))
                _HeaderDA.InsertCommand.CommandTimeout = 3600
                _HeaderDA.InsertCommand.Transaction = Transaccion.Transaction

                _HeaderDA.DeleteCommand = CLS_BookDataAdapter.GetBookDeleteCommand(TableName,
                                                                                   HeaderCommBuilder.GetDeleteCommand(
                                                                                       True))
                _HeaderDA.DeleteCommand.Transaction = Transaccion.Transaction

                _HeaderDA.UpdateCommand =
                    CLS_BookDataAdapter.GetBookUpdateCommand(HeaderCommBuilder.GetUpdateCommand(True))
                _HeaderDA.UpdateCommand.Transaction = Transaccion.Transaction

                HeaderTable = New DataTable("Hdr")
                _HeaderDA.Fill(HeaderTable)

                HeaderTable.Columns("Book_Id").DefaultValue = BookId
                HeaderTable.Columns("RowSelected").DefaultValue = 0
                HeaderTable.Columns("RowFlag").DefaultValue = 0
                HeaderTable.Columns("Request").DefaultValue = 1
                If HeaderTable.Columns.Contains("Uid") Then
                    HeaderTable.Columns("Uid").DefaultValue = Guid.NewGuid
                End If
            Finally
                HeaderCommBuilder.Dispose()
            End Try
        Catch ex As Exception
            Dim msgerror As String = String.Format("Error Cargando Cabecera: '{0}'", ex.Message)
            Console.WriteLine(msgerror)
            Throw New Exception(msgerror)
        End Try
    End Sub

    ''' <summary>
    ''' Replaces the select text with "SELECT * FROM &lt;table&gt; [WHERE filter]" with no ORDER BY;
    ''' a Nothing filter fails on Trim and is reported as a fill error.
    ''' </summary>
    Public Sub FillTable(ByVal predefinedFilter As String)
        Try
            ' Does nothing until a header has been loaded.
            If Not String.IsNullOrEmpty(TableName) AndAlso Not HeaderTable Is Nothing Then
                _HeaderDA.SelectCommand.CommandText =
                    String.Format("SELECT * FROM {0} {1}", TableName,
                                  IIf(predefinedFilter.Trim <> String.Empty,
                                      "WHERE " & predefinedFilter,
                                      String.Empty))
                ' Clear removes all current rows, including pending edits, before the refill, and
                ' AcceptChanges leaves every row Unchanged.
                HeaderTable.Clear()
                _HeaderDA.Fill(HeaderTable)
                HeaderTable.AcceptChanges()
            End If
        Catch ex As Exception
            Dim msgerror As String = String.Format("Error Rellenando Tabla: '{0}'", ex.Message)
            Console.WriteLine(msgerror)
            Throw New Exception(msgerror)
        End Try
    End Sub

    ''' <summary>
    ''' Stamps audit columns and then writes the header and detail rows in one transaction; it
    ''' refuses to run without gUsuario.
    ''' </summary>
    Public Sub Update()
        Dim msgError As String = String.Empty
        Try
            If gUsuario Is Nothing Then Throw New Exception("Actualización denegada. Usuario no identificado")
            Dim HeaderRows() As DataRow
            ' Only Added rows are returned, so deleted and unchanged rows are not stamped.
            HeaderRows = HeaderTable.Select(String.Empty, String.Empty, DataViewRowState.Added)
            If HeaderRows.Length > 0 Then
                For Each R As DataRow In HeaderRows
                    R("DateIns") = Now
                    R("UserIns") = gUsuario.Login
                    ' Each inserted row gets its own Uid here, replacing the shared column
                    ' default.
                    If HeaderTable.Columns.Contains("Uid") Then R("Uid") = Guid.NewGuid
                Next
            End If
            HeaderRows = HeaderTable.Select(String.Empty, String.Empty, DataViewRowState.ModifiedCurrent)
            If HeaderRows.Length > 0 Then
                For Each R As DataRow In HeaderRows
                    R("DateUpd") = Now
                    R("UserUpd") = gUsuario.Login
                Next
            End If
            ' Restores the default connection string if the property was cleared after
            ' construction.
            If String.IsNullOrEmpty(ConnectionString) AndAlso Not CONFIG Is Nothing AndAlso
               Not String.IsNullOrEmpty(CONFIG.SystemConnectionString) Then
                ConnectionString = CONFIG.SystemConnectionString
            End If

            Dim tmpConnection As SqlConnection
            Dim tmpTransaction As SqlTransaction

            ' With shared CHKConnections, commit, rollback and closing are left to whoever owns
            ' that transaction; failures reach the outer Catch directly.
            If Not SqlHelper.CHKConnections Is Nothing Then
                Dim tmpConnections As Tuple(Of SqlConnection, SqlTransaction) =
                        SqlHelper.GetCHKConnections(ConnectionString)
                tmpConnection = tmpConnections.Item1
                tmpTransaction = tmpConnections.Item2
            Else
                ' Otherwise a private connection is opened with a ReadCommitted transaction that
                ' covers both the header and the detail writes.
                tmpConnection = New SqlConnection(ConnectionString)
                tmpConnection.Open()
                tmpTransaction = tmpConnection.BeginTransaction(IsolationLevel.ReadCommitted)
            End If

            ' The commands are rebound on every call, whatever connection they were built with.
            _HeaderDA.InsertCommand.Connection = tmpConnection
            _HeaderDA.UpdateCommand.Connection = tmpConnection
            _HeaderDA.DeleteCommand.Connection = tmpConnection

            _HeaderDA.InsertCommand.Transaction = tmpTransaction
            _HeaderDA.UpdateCommand.Transaction = tmpTransaction
            _HeaderDA.DeleteCommand.Transaction = tmpTransaction
            If Not SqlHelper.CHKConnections Is Nothing Then
                _HeaderDA.Update(HeaderTable)
                ActualizarOperacionesDetalle(tmpConnection, tmpTransaction)
            Else
                Try
                    ' With AcceptChangesDuringUpdate False, rows keep their Added or Modified
                    ' state through both adapter updates, so a rollback leaves the pending changes
                    ' in the tables; they are accepted only after Commit.
                    _HeaderDA.AcceptChangesDuringUpdate = False
                    If DetailsTable IsNot Nothing Then _DetailsDA.AcceptChangesDuringUpdate = False
                    _HeaderDA.Update(HeaderTable)
                    ActualizarOperacionesDetalle(tmpConnection, tmpTransaction)
                    tmpTransaction.Commit()
                    HeaderTable.AcceptChanges()
                    If DetailsTable IsNot Nothing Then DetailsTable.AcceptChanges()
                Catch ex As Exception
                    ' The rollback undoes both header and detail writes; the message is kept and
                    ' thrown only after Finally has closed the connection.
                    tmpTransaction.Rollback()
                    msgError = ex.Message
                Finally
                    ' Restores the adapters' default, so later updates accept changes row by row
                    ' again.
                    _HeaderDA.AcceptChangesDuringUpdate = True
                    If DetailsTable IsNot Nothing Then _DetailsDA.AcceptChangesDuringUpdate = True
                    tmpTransaction.Dispose()
                    tmpConnection.Close()
                End Try
            End If
            If Not String.IsNullOrEmpty(msgError) Then Throw New Exception(msgError)
        Catch ex As Exception
            ' Every failure reaches the caller as a new Exception whose message starts with
            ' "[Update] ".
            Dim tmpMessage As String = String.Format("[Update] {0}", ex.Message)
            Console.WriteLine(tmpMessage)
            Throw New Exception(tmpMessage)
        End Try
    End Sub

    ''' <summary>
    ''' Stamps and writes on the caller's transaction and never commits; rows are accepted as each
    ''' adapter update succeeds, before the caller decides to commit.
    ''' </summary>
    Public Sub Update(ByVal Transaction As CLS_SqlCommandWithTransaction)
        Dim msgError As String = String.Empty
        Try
            Dim HeaderRows() As DataRow
            HeaderRows = HeaderTable.Select(String.Empty, String.Empty, DataViewRowState.Added)
            If HeaderRows.Length > 0 Then
                For Each R As DataRow In HeaderRows
                    R("DateIns") = Now
                    ' There is no gUsuario check in this overload, so a missing user fails here
                    ' only when there are rows to stamp.
                    R("UserIns") = gUsuario.Login
                    If HeaderTable.Columns.Contains("Uid") Then R("Uid") = Guid.NewGuid
                Next
            End If
            HeaderRows = HeaderTable.Select(String.Empty, String.Empty, DataViewRowState.ModifiedCurrent)
            If HeaderRows.Length > 0 Then
                For Each R As DataRow In HeaderRows
                    R("DateUpd") = Now
                    R("UserUpd") = gUsuario.Login
                Next
            End If
            If String.IsNullOrEmpty(ConnectionString) AndAlso Not CONFIG Is Nothing AndAlso
               Not String.IsNullOrEmpty(CONFIG.SystemConnectionString) Then
                ConnectionString = CONFIG.SystemConnectionString
            End If

            ' The connection and transaction come from the caller, so the header and detail writes
            ' join the caller's work.
            _HeaderDA.InsertCommand.Connection = Transaction.Connection
            _HeaderDA.UpdateCommand.Connection = Transaction.Connection
            _HeaderDA.DeleteCommand.Connection = Transaction.Connection

            _HeaderDA.InsertCommand.Transaction = Transaction.Transaction
            _HeaderDA.UpdateCommand.Transaction = Transaction.Transaction
            _HeaderDA.DeleteCommand.Transaction = Transaction.Transaction

            _HeaderDA.Update(HeaderTable)
            ActualizarOperacionesDetalle(Transaction.Connection, Transaction.Transaction)
            If Not String.IsNullOrEmpty(msgError) Then Throw New Exception(msgError)
        Catch ex As Exception
            Dim tmpMessage As String = String.Format("[Update] {0}", ex.Message)
            Console.WriteLine(tmpMessage)
            Throw New Exception(tmpMessage)
        End Try
    End Sub

    ''' <summary>
    ''' Selects detail rows whose Header_Id is among the ids of header rows matching the same
    ''' filter; with "Mes=3" the text reads "... IN (SELECT [Id] FROM [&lt;table&gt;]  WHERE Mes=3)
    ''' ORDER BY 1, [Line]", so the filter must name header columns.
    ''' </summary>
    Private Sub CargarDetalle(ByVal BookId As Integer, ByVal DesiredFilter As String)
        Try
            TableNameDet = Functions.GetDetailTableName(BookId, ConnectionString)

            Dim sCommand = New Text.StringBuilder
            sCommand.AppendFormat("SELECT * FROM {0} ", TableNameDet)
            sCommand.AppendFormat("WHERE [Header_Id] IN (SELECT [Id] FROM [{0}] {1}) ", TableName,
                                  If(String.IsNullOrWhiteSpace(DesiredFilter), String.Empty,
                                     $" WHERE {DesiredFilter}"))
            sCommand.AppendLine("ORDER BY 1, [Line]")

            Dim tmpDA As New SqlDataAdapter
            ' The detail insert, update and delete commands are built from this single-table
            ' select on the detail table, not from the fill query with its subselect.
            Dim tmpCommand As String = String.Format("SELECT * FROM [{0}] WHERE [Id] =-1", TableNameDet)

            Dim tmpConnection As Tuple(Of SqlConnection, SqlTransaction)
            ' As in the header load, both adapters share the CHKConnections connection and
            ' transaction when one is available.
            If Not SqlHelper.CHKConnections Is Nothing Then
                tmpConnection = SqlHelper.GetCHKConnections(ConnectionString)
                Dim tmpFillCommand As New SqlCommand(sCommand.ToString, tmpConnection.Item1, tmpConnection.Item2)
                _DetailsDA = New SqlDataAdapter(tmpFillCommand)
                Dim tmpInfoCommand As New SqlCommand(tmpCommand, tmpConnection.Item1, tmpConnection.Item2)
                tmpDA = New SqlDataAdapter(tmpInfoCommand)
            Else
                _DetailsDA = New SqlDataAdapter(sCommand.ToString, ConnectionString)
                tmpDA = New SqlDataAdapter(tmpCommand, ConnectionString)
            End If
            Dim tmpCB As New SqlCommandBuilder(tmpDA)
            Try
                tmpCB.QuotePrefix = "["
                tmpCB.QuoteSuffix = "]"

                _DetailsDA.SelectCommand.CommandTimeout = 3600

                _DetailsDA.InsertCommand =
                    CLS_BookDataAdapter.GetBookDetInsertCommand(tmpCB.GetInsertCommand(True))
                _DetailsDA.InsertCommand.CommandTimeout = 3600

                _DetailsDA.DeleteCommand = CLS_BookDataAdapter.GetBookDetDeleteCommand(TableNameDet,
                                                                                       tmpCB.GetDeleteCommand(True))
                _DetailsDA.UpdateCommand =
                    CLS_BookDataAdapter.GetBookDetUpdateCommand(tmpCB.GetUpdateCommand(True))

                DetailsTable = New DataTable("Det")
                _DetailsDA.Fill(DetailsTable)

                ' New detail rows start at zero; ActualizarOperacionesDetalle later overwrites Mes
                ' and Ejercicio from the parent row.
                DetailsTable.Columns("Line").DefaultValue = 0
                DetailsTable.Columns("Mes").DefaultValue = 0
                DetailsTable.Columns("Ejercicio").DefaultValue = 0
                DetailsTable.Columns("Book_Id").DefaultValue = BookId
            Finally
                tmpCB.Dispose()
            End Try
        Catch ex As Exception
            Dim msgerror As String = String.Format("Error Cargando Detalle: '{0}'", ex.Message)
            Console.WriteLine(msgerror)
            Throw New Exception(msgerror)
        End Try
    End Sub

    ''' <summary>
    ''' The header is loaded first because CargarDetalle needs TableName; both tables are then
    ''' joined in one DataSet.
    ''' </summary>
    Private Sub CargarTodo(ByVal BookId As Integer, ByVal DesiredFilter As String, ByVal OderString As String)
        Try
            CargarCabecera(BookId, DesiredFilter, OderString)

            CargarDetalle(BookId, DesiredFilter)

            BookDataSet = New DataSet("eBook")
            BookDataSet.Tables.Add(HeaderTable)
            BookDataSet.Tables.Add(DetailsTable)

            ' The "^Local^" and "^LocalParent^" columns exist only in memory and link each detail
            ' row to its header row through a generated GUID string.
            If Not HeaderTable.Columns.Contains("^Local^") Then

                HeaderTable.Columns.Add("^Local^")
            End If

            If Not DetailsTable.Columns.Contains("^Local^") Then
                DetailsTable.Columns.Add("^Local^")
            End If
            If Not DetailsTable.Columns.Contains("^LocalParent^") Then
                DetailsTable.Columns.Add("^LocalParent^")
            End If

            Dim myRow As DataRow
            For Each myRow In HeaderTable.Rows
                myRow("^Local^") = Guid.NewGuid.ToString
                ' Detail rows are matched on Header_Id = the header's Id; a detail row with no
                ' matching header keeps an empty "^LocalParent^".
                Dim myRows() As DataRow = DetailsTable.Select(String.Format("Header_Id={0}", myRow("Id")))
                For Each myDetRow As DataRow In myRows
                    myDetRow("^Local^") = Guid.NewGuid.ToString
                    myDetRow("^LocalParent^") = myRow("^Local^")
                Next
            Next

            ' The relation is named "Det", and GetParentRow in ActualizarOperacionesDetalle looks
            ' it up by that name; by default it also adds a unique constraint on "^Local^".
            BookDataSet.Relations.Add("Det", HeaderTable.Columns("^Local^"), DetailsTable.Columns("^LocalParent^"))

            ' Accepting here keeps the GUID assignments from marking the loaded rows as Modified,
            ' which Update would otherwise stamp and send.
            HeaderTable.AcceptChanges()
            DetailsTable.AcceptChanges()
        Catch ex As Exception
            Dim msgerror As String = String.Format("Error Cargando Dataset: '{0}'", ex.Message)
            Console.WriteLine(msgerror)
            Throw New Exception(msgerror)
        End Try
    End Sub

    ''' <summary>
    ''' Added detail rows take Ejercicio, Mes and Header_Id from their parent through the "Det"
    ''' relation; a row with no parent there gets Nothing and fails with an error.
    ''' </summary>
    Private Sub ActualizarOperacionesDetalle(ByVal Connection As SqlConnection, ByVal aTransaction As SqlTransaction)
        Try
            If Not Me.DetailsTable Is Nothing Then
                Dim DetailsRows() As DataRow

                DetailsRows = DetailsTable.Select(String.Empty, String.Empty, DataViewRowState.Added)

                If DetailsRows.Length > 0 Then
                    ' One timestamp is shared by every row in the batch.
                    Dim myNow As Date = Now
                    For Each R As DataRow In DetailsRows
                        Dim ParentRow As DataRow = R.GetParentRow("Det")

                        R("Ejercicio") = ParentRow("Ejercicio")
                        R("Mes") = ParentRow("Mes")
                        ' This runs after the header update, so the copied Id is whatever the
                        ' header insert left in the parent row.
                        R("Header_Id") = ParentRow("Id")

                        R("DateIns") = myNow
                        R("UserIns") = gUsuario.Login
                        R("RowFlag") = 1
                    Next
                End If

                DetailsRows = DetailsTable.Select(String.Empty, String.Empty, DataViewRowState.ModifiedCurrent)

                If DetailsRows.Length > 0 Then
                    Dim myNow As Date = Now

                    For Each R As DataRow In DetailsRows
                        R("DateUpd") = myNow
                        R("UserUpd") = gUsuario.Login
                    Next
                End If

                ' The detail commands are bound to the header's connection and transaction, so
                ' both writes commit or roll back together.
                _DetailsDA.InsertCommand.Connection = Connection
                _DetailsDA.UpdateCommand.Connection = Connection
                _DetailsDA.DeleteCommand.Connection = Connection

                _DetailsDA.InsertCommand.Transaction = aTransaction
                _DetailsDA.UpdateCommand.Transaction = aTransaction
                _DetailsDA.DeleteCommand.Transaction = aTransaction

                _DetailsDA.Update(DetailsTable)
            End If
        Catch ex As Exception
            Dim msgerror As String = String.Format("Error Actualizando Detalle: '{0}'", ex.Message)
            Console.WriteLine(msgerror)
            Throw New Exception(msgerror)
        End Try
    End Sub
End Class
End Namespace
