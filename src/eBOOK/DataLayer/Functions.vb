Namespace eBOOK.DataLayer

    ''' <summary>
    ''' The book layer. A book is found by name or id in CONF_CTL_BLOQUE (BLOQDS/BLOQID), a name also in
    ''' eBOOK_DataDictionaryBooks (DdbName); its records are written with parameterized SQL. Without a
    ''' connection string the system database of CONFIG is used.
    ''' </summary>
    Public Module Functions

        ''' <summary>
        ''' Columns that the book layer keeps for itself in book tables.
        ''' </summary>
        Public ReadOnly ReservedNames As String() = {"Id", "FOLIO", "Cau", "Aud", "Aux01", "Idf_AR", "NumEncDoc", "CveTab", "HEADER_ERROR"}

        ''' <summary>
        ''' Columns of the connection book iDBConnection (CLS_DatabaseConnection).
        ''' </summary>
        Public Const ID_ As String = "Id"
        Public Const PROGRAMNAME_ As String = "ProgramName"
        Public Const SECTIONNAME_ As String = "SectionName"
        Public Const DATABASETYPE_ As String = "DatabaseType"
        Public Const SERVER_NAME_ As String = "ServerName"
        Public Const DATABASE_NAME_ As String = "DatabaseName"
        Public Const USER_NAME_ As String = "UserName"
        Public Const DATABASE_PASSWORD_ As String = "DatabasePassword"

        ''' <summary>
        ''' A String is a book name, anything else a book id. Empty when the book or its table is unknown.
        ''' </summary>
        Public Function GetHeaderTableName(ByVal Book As Object, Optional ByVal ConnectionString As String = Nothing) As String
            Return BookTable(Book, "HEADER_TABLE_NAME", "DdbTableName", ConnectionString)
        End Function

        ''' <summary>
        ''' The column that keeps a book record's id.
        ''' </summary>
        Public Function GetFrozenFieldName() As String
            Return ReservedNames(0)
        End Function

        ''' <summary>
        ''' The header table looked up inside the caller's transaction.
        ''' </summary>
        Public Function GetHeaderTableName(ByVal Book As Object, ByVal Transaction As PROCNASA.DataAccess.CLS_SqlCommandWithTransaction) As String
            Return InTransaction(Transaction, Function(Key) GetHeaderTableName(Book, Key))
        End Function

        Public Function GetDetailTableName(ByVal Book As Object, Optional ByVal ConnectionString As String = Nothing) As String
            Return BookTable(Book, "DETAIL_TABLE_NAME", "DdbDetailTableName", ConnectionString)
        End Function

        ''' <summary>
        ''' Inserts one record (and its detail rows) into the book (a name or an id) and returns the new id.
        ''' </summary>
        Public Function InsertinBook(ByVal Book As Object, ByVal Fields As List(Of Common.DataLayer.CLS_FieldValues), Optional ByVal Details As List(Of List(Of Common.DataLayer.CLS_FieldValues)) = Nothing, Optional ByVal ConnectionString As String = Nothing) As Integer
            ConnectionString = Connection(ConnectionString)
            Dim Table As String = HeaderTable(Book, ConnectionString)
            Using Command As New SqlClient.SqlCommand
                Dim Sql As String = InsertScript(Table, Fields, Nothing, Command) & " DECLARE @Id INT = SCOPE_IDENTITY();"
                Command.CommandText = Sql & DetailScript(Book, Table, Details, Command, ConnectionString) & " SELECT @Id"
                Return CInt(PROCNASA.DataAccess.SqlHelper.ExecuteScalar(Command, ConnectionString))
            End Using
        End Function

        ''' <summary>
        ''' Updates the record whose key (the table's identity column) is Id and replaces its detail rows
        ''' when some are given. A field naming the key is not written. Returns the rows updated.
        ''' </summary>
        Public Function UpdateinBook(ByVal Book As Object, ByVal Fields As List(Of Common.DataLayer.CLS_FieldValues), Optional ByVal Details As List(Of List(Of Common.DataLayer.CLS_FieldValues)) = Nothing, Optional ByVal Id As Long = 0, Optional ByVal ConnectionString As String = Nothing) As Integer
            ConnectionString = Connection(ConnectionString)
            Dim Table As String = HeaderTable(Book, ConnectionString)
            Dim Key As String = KeyColumn(Table, ConnectionString)
            Using Command As New SqlClient.SqlCommand
                Dim Sets As New List(Of String)
                For Each Field As Common.DataLayer.CLS_FieldValues In Fields
                    If String.Compare(Field.Field, Key, True) <> 0 Then Sets.Add(String.Format("[{0}] = {1}", Field.Field, Parameter(Command, Field)))
                Next
                Command.Parameters.AddWithValue("@Id", Id)
                Dim Sql As String = String.Format("UPDATE {0} SET {1} WHERE [{2}] = @Id; DECLARE @Rows INT = @@ROWCOUNT;", Table, String.Join(", ", Sets), Key)
                Command.CommandText = Sql & DetailScript(Book, Table, Details, Command, ConnectionString, Key) & " SELECT @Rows"
                Return CInt(PROCNASA.DataAccess.SqlHelper.ExecuteScalar(Command, ConnectionString))
            End Using
        End Function

        ''' <summary>
        ''' The same calls inside the caller's transaction.
        ''' </summary>
        Public Function InsertinBook(ByVal Book As Object, ByVal Fields As List(Of Common.DataLayer.CLS_FieldValues), ByVal Details As List(Of List(Of Common.DataLayer.CLS_FieldValues)), ByVal Transaction As PROCNASA.DataAccess.CLS_SqlCommandWithTransaction) As Integer
            Return InTransaction(Transaction, Function(Key) InsertinBook(Book, Fields, Details, Key))
        End Function

        Public Function UpdateinBook(ByVal Book As Object, ByVal Fields As List(Of Common.DataLayer.CLS_FieldValues), ByVal Details As List(Of List(Of Common.DataLayer.CLS_FieldValues)), ByVal Id As Long, ByVal Transaction As PROCNASA.DataAccess.CLS_SqlCommandWithTransaction) As Integer
            Return InTransaction(Transaction, Function(Key) UpdateinBook(Book, Fields, Details, Id, Key))
        End Function

        ''' <summary>
        ''' Runs Work with SqlHelper joined to the transaction's connection, under a key that stands for it.
        ''' </summary>
        Private Function InTransaction(Of T)(ByVal Transaction As PROCNASA.DataAccess.CLS_SqlCommandWithTransaction, ByVal Work As Func(Of String, T)) As T
            Dim Joined = PROCNASA.DataAccess.SqlHelper.CHKConnections
            Dim Key As String = "Transaction " & Transaction.GetHashCode()
            PROCNASA.DataAccess.SqlHelper.CHKConnections = New Dictionary(Of String, Tuple(Of SqlClient.SqlConnection, SqlClient.SqlTransaction)) From {{Key, Tuple.Create(Transaction.Connection, Transaction.Transaction)}}
            Try
                Return Work(Key)
            Finally
                PROCNASA.DataAccess.SqlHelper.CHKConnections = Joined
            End Try
        End Function

        ''' <summary>
        ''' The columns of the book's header table, as an empty DataTable.
        ''' </summary>
        Public Function getTableSchema(ByVal Book As Object, Optional ByVal ConnectionString As String = Nothing) As DataTable
            ConnectionString = Connection(ConnectionString)
            Return PROCNASA.DataAccess.SqlHelper.ExecuteDatatable("SELECT TOP 0 * FROM " & HeaderTable(Book, ConnectionString), ConnectionString)
        End Function

        ''' <summary>
        ''' Saves a header record: inserts it (returning the new id), or with an Id updates that record
        ''' (returning the rows updated).
        ''' </summary>
        Public Function SaveHeaderData(ByVal Book As Object, ByVal Fields As List(Of Common.DataLayer.CLS_FieldValues), Optional ByVal Details As List(Of List(Of Common.DataLayer.CLS_FieldValues)) = Nothing, Optional ByVal ConnectionString As String = Nothing) As Integer
            Return InsertinBook(Book, Fields, Details, ConnectionString)
        End Function

        Public Function SaveHeaderData(ByVal Book As Object, ByVal Fields As List(Of Common.DataLayer.CLS_FieldValues), Optional ByVal Details As List(Of List(Of Common.DataLayer.CLS_FieldValues)) = Nothing, Optional ByVal Id As Long = 0, Optional ByVal ConnectionString As String = Nothing) As Integer
            Return UpdateinBook(Book, Fields, Details, Id, ConnectionString)
        End Function

        Private Function Connection(ByVal ConnectionString As String) As String
            Return If(String.IsNullOrEmpty(ConnectionString), LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString, ConnectionString)
        End Function

        Private Function BookTable(ByVal Book As Object, ByVal Column As String, ByVal DictionaryColumn As String, ByVal ConnectionString As String) As String
            Dim Sql As String = String.Format("SELECT TOP 1 {0} FROM CONF_CTL_BLOQUE WHERE {1} = @Book", Column, If(TypeOf Book Is String, "BLOQDS", "BLOQID"))
            If TypeOf Book Is String Then Sql = String.Format("SELECT COALESCE(({0}), (SELECT TOP 1 {1} FROM eBOOK_DataDictionaryBooks WHERE DdbName = @Book))", Sql, DictionaryColumn)
            Using Command As New SqlClient.SqlCommand(Sql)
                Command.Parameters.AddWithValue("@Book", Book)
                Return Convert.ToString(PROCNASA.DataAccess.SqlHelper.ExecuteScalar(Command, Connection(ConnectionString))).Trim
            End Using
        End Function

        Private Function HeaderTable(ByVal Book As Object, ByVal ConnectionString As String) As String
            Dim Table As String = GetHeaderTableName(Book, ConnectionString)
            If String.IsNullOrEmpty(Table) Then Throw New Exception(String.Format("No se encontró la tabla del libro {0}", Book))
            Return Table
        End Function

        Private Function KeyColumn(ByVal Table As String, ByVal ConnectionString As String) As String
            Using Command As New SqlClient.SqlCommand("SELECT name FROM sys.columns WHERE object_id = OBJECT_ID(@Table) AND is_identity = 1")
                Command.Parameters.AddWithValue("@Table", Table)
                Dim Key As String = Convert.ToString(PROCNASA.DataAccess.SqlHelper.ExecuteScalar(Command, ConnectionString))
                If String.IsNullOrEmpty(Key) Then Throw New Exception(String.Format("La tabla {0} no tiene columna identidad", Table))
                Return Key
            End Using
        End Function

        ''' <summary>
        ''' Detail rows carry the header id (@Id) in the column named like the header's key; the old
        ''' rows of that header are deleted first. Empty when no details are given.
        ''' </summary>
        Private Function DetailScript(ByVal Book As Object, ByVal Table As String, ByVal Details As List(Of List(Of Common.DataLayer.CLS_FieldValues)), ByVal Command As SqlClient.SqlCommand, ByVal ConnectionString As String, Optional ByVal Key As String = Nothing) As String
            If Details Is Nothing OrElse Details.Count = 0 Then Return String.Empty
            Dim DetailTable As String = GetDetailTableName(Book, ConnectionString)
            If String.IsNullOrEmpty(DetailTable) Then Throw New Exception(String.Format("No se encontró la tabla de detalle del libro {0}", Book))
            If Key Is Nothing Then Key = KeyColumn(Table, ConnectionString)
            Dim Sql As String = String.Format(" DELETE FROM {0} WHERE [{1}] = @Id;", DetailTable, Key)
            For Each Detail As List(Of Common.DataLayer.CLS_FieldValues) In Details
                Sql &= " " & InsertScript(DetailTable, Detail, Key, Command)
            Next
            Return Sql
        End Function

        Private Function InsertScript(ByVal Table As String, ByVal Fields As List(Of Common.DataLayer.CLS_FieldValues), ByVal Key As String, ByVal Command As SqlClient.SqlCommand) As String
            Dim Columns As New List(Of String)
            Dim Values As New List(Of String)
            If Key IsNot Nothing Then
                Columns.Add("[" & Key & "]")
                Values.Add("@Id")
            End If
            For Each Field As Common.DataLayer.CLS_FieldValues In Fields
                Columns.Add("[" & Field.Field & "]")
                Values.Add(Parameter(Command, Field))
            Next
            Return String.Format("INSERT INTO {0} ({1}) VALUES ({2});", Table, String.Join(", ", Columns), String.Join(", ", Values))
        End Function

        ''' <summary>
        ''' Adds the field's value as a parameter and returns its name. Nothing, DBNull and a blank number
        ''' are sent as NULL; a Fecha as a date.
        ''' </summary>
        Private Function Parameter(ByVal Command As SqlClient.SqlCommand, ByVal Field As Common.DataLayer.CLS_FieldValues) As String
            Dim Name As String = "@p" & Command.Parameters.Count
            Dim Value As Object = Field.Value
            If Value Is Nothing OrElse IsDBNull(Value) OrElse (Field.FieldType = FieldType.Numero AndAlso CStr(Value).Trim = String.Empty) Then
                Value = DBNull.Value
            ElseIf Field.FieldType = FieldType.Numero Then
                Value = CDec(Value)
            ElseIf Field.FieldType = FieldType.Fecha Then
                Value = CDate(Value)
            ElseIf Field.FieldType = FieldType.SiNo Then
                Value = CBool(Value)
            Else
                Value = CStr(Value)
            End If
            Command.Parameters.AddWithValue(Name, Value)
            Return Name
        End Function

    End Module

End Namespace
