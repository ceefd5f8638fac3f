' Stand-in for Microsoft SQL Server (not the real product): the engine, its databases and sessions.

Namespace SqlServerStandIn

    ''' <summary>Runs T-SQL on SQLite: one file per database in the data folder.</summary>
    Public Class Engine
        Implements ISqlEngine

        Friend ReadOnly Folder As String
        ''' <summary>Bumped when a database file is replaced or removed: sessions then reopen their connection.</summary>
        Friend Generation As Integer

        Shared Sub New()
            SqliteFunction.RegisterFunction(GetType(TsqlFunction))
            SqliteFunction.RegisterFunction(GetType(CaseInsensitiveCollation))
        End Sub

        Public Sub New(dataFolder As String)
            Folder = Path.GetFullPath(dataFolder)
            Directory.CreateDirectory(Folder)
            ' Only master is created, and the database list comes only from the .db files in the
            ' data folder, so there is no tempdb, model or msdb as a real SQL Server instance has.
            If FindDatabase("master") Is Nothing Then CreateDatabase("master")
        End Sub

        Public Function OpenSession(database As String) As ISqlSession Implements ISqlEngine.OpenSession
            Return New Session(Me, If(String.IsNullOrEmpty(database), "master", database))
        End Function

        ''' <summary>The database's name as its file spells it, or Nothing.</summary>
        Friend Function FindDatabase(name As String) As String
            For Each f In Directory.GetFiles(Folder, "*.db")
                Dim n = Path.GetFileNameWithoutExtension(f)
                If String.Equals(n, name, StringComparison.OrdinalIgnoreCase) Then Return n
            Next
            Return Nothing
        End Function

        Friend Function DatabaseNames() As List(Of String)
            Return Directory.GetFiles(Folder, "*.db").Select(Function(f) Path.GetFileNameWithoutExtension(f)).OrderBy(Function(n) n).ToList()
        End Function

        Friend Function DbPath(name As String) As String
            Return Path.Combine(Folder, name & ".db")
        End Function

        Friend Sub CreateDatabase(name As String)
            If FindDatabase(name) IsNot Nothing Then Throw New SqlServerError(1801, $"Database '{name}' already exists. Choose a different database name.")
            Using c = Open(DbPath(name)), cmd = c.CreateCommand()
                cmd.CommandText = Session.ObjectsTable
                cmd.ExecuteNonQuery()
            End Using
        End Sub

        Friend Shared Function Open(file As String) As SqliteConnection
            Dim c As New SqliteConnection("Data Source=" & file & ";Version=3;Pooling=False")
            c.Open()
            Using cmd = c.CreateCommand()
                ' SQL Server's default LOCK_TIMEOUT is -1, so a blocked statement waits until the
                ' client's command timeout ends it; here SQLite gives up after 20 seconds and the
                ' wait surfaces as error 1222.
                cmd.CommandText = "PRAGMA busy_timeout=20000" ' under SqlClient's 30 s command timeout: a lock wait ends as error 1222
                cmd.ExecuteNonQuery()
            End Using
            Return c
        End Function

        ''' <summary>A backup file's path: an absolute Unix path as it is; a Windows or relative one (C:\x\y.bak) under the data folder.</summary>
        Friend Function HostPath(p As String) As String
            ' SQL Server writes a backup to the literal path on the server's file system; this
            ' stub keeps absolute Unix paths but moves Windows and relative paths under the data
            ' folder's files directory, dropping any drive letter, and creates the directory as
            ' needed.
            If Not p.StartsWith("/") OrElse p.Contains("\") Then
                p = p.Replace("\"c, "/"c)
                If p.Length > 1 AndAlso p(1) = ":"c Then p = p.Substring(2)
                p = Path.Combine(Folder, "files", p.TrimStart("/"c))
            End If
            Directory.CreateDirectory(Path.GetDirectoryName(p))
            Return p
        End Function
    End Class

    ''' <summary>A variable: its declared T-SQL type and value (DBNull.Value for NULL).</summary>
    Friend Class Variable
        Public SqlType As String
        Public Value As Object = DBNull.Value
        Public Table As String   ' for a table variable: its temp table
    End Class

    Friend Enum Flow
        Normal
        Break
        [Continue]
        [Return]
    End Enum

    ''' <summary>One client connection: its database, variables, transaction and SQLite connection.</summary>
    Partial Friend Class Session
        Implements ISqlSession

        <ThreadStatic> Friend Shared Current As Session
        Friend ReadOnly Eng As Engine
        Friend Db As String
        Friend Conn As SqliteConnection
        Private generation As Integer
        Friend Vars As New Dictionary(Of String, Variable)(StringComparer.OrdinalIgnoreCase)
        Friend Sink As IResultSink
        Friend TranCount As Integer
        Friend NoCount As Boolean
        Friend NoBrowseTable As Boolean
        Friend RowCount As Long
        Friend LastError As Integer
        Friend LastIdentity As Object = DBNull.Value
        Friend ScopeIdentity As Object = DBNull.Value
        Friend ReturnValue As Integer
        Friend CaughtError As SqlServerError

        Public Sub New(eng As Engine, database As String)
            Me.Eng = eng
            UseDatabase(database, 4060)
        End Sub

        Public ReadOnly Property Database As String Implements ISqlSession.Database
            Get
                Return Db
            End Get
        End Property

        Public ReadOnly Property InTransaction As Boolean Implements ISqlSession.InTransaction
            Get
                Return TranCount > 0
            End Get
        End Property

        Friend Sub UseDatabase(name As String, errNumber As Integer)
            Dim found = Eng.FindDatabase(name)
            If found Is Nothing Then
                If errNumber = 4060 Then Throw New SqlServerError(4060, $"Cannot open database ""{name}"" requested by the login. The login failed.", 11)
                Throw New SqlServerError(911, $"Database '{name}' does not exist. Make sure that the name is entered correctly.")
            End If
            ' SQL Server lets USE change the database inside an open transaction; this stub
            ' refuses it with error 40000.
            If TranCount > 0 Then Throw New SqlServerError(40000, "stand-in: USE inside a transaction is not supported")
            Conn?.Dispose()
            Db = found
            generation = Eng.Generation
            Conn = Engine.Open(Eng.DbPath(found))
            EnsureCatalog()
        End Sub

        ''' <summary>Makes sure another database is attached to this connection, for three-part names.</summary>
        Friend Function AttachedName(name As String) As String
            Dim found = Eng.FindDatabase(name)
            If found Is Nothing Then Throw New SqlServerError(208, $"Invalid object name '{name}'.")
            If found.Equals(Db, StringComparison.OrdinalIgnoreCase) Then Return Nothing
            If Not Query("PRAGMA database_list").Any(Function(r) found.Equals(r(1))) Then Run($"ATTACH DATABASE {Lit(Eng.DbPath(found))} AS {Q(found)}")
            Return found
        End Function

        Public Sub Execute(sql As String, parameters As IList(Of SqlParam), sink As IResultSink) Implements ISqlSession.Execute
            Enter(sink)
            Dim saved = Vars
            Vars = New Dictionary(Of String, Variable)(StringComparer.OrdinalIgnoreCase)
            Try
                For Each p In parameters
                    Vars(p.Name) = New Variable With {.SqlType = p.SqlType, .Value = If(p.Value, DBNull.Value)}
                Next
                RunBatchText(sql)
                For Each p In parameters.Where(Function(x) x.IsOutput)
                    p.Value = Vars(p.Name).Value
                Next
            Catch ex As Exception When IsEngineFault(ex)
                Throw New SqlServerError(40000, "stand-in: " & ex.Message)
            Finally
                Vars = saved
                DropTableVariables()
            End Try
        End Sub

        Public Function ExecuteProcedure(name As String, parameters As IList(Of SqlParam), sink As IResultSink) As Integer Implements ISqlSession.ExecuteProcedure
            Enter(sink)
            Dim args = parameters.Select(Function(p) New ProcArg With {.Name = p.Name, .Value = If(p.Value, DBNull.Value), .IsOutput = p.IsOutput}).ToList()
            Dim rc As Integer
            Try
                rc = CallProcedure(name, args)
            Catch ex As Exception When IsEngineFault(ex)
                Throw New SqlServerError(40000, "stand-in: " & ex.Message)
            Finally
                DropTableVariables()
            End Try
            For i = 0 To parameters.Count - 1
                If parameters(i).IsOutput Then parameters(i).Value = args(i).Value
            Next
            Return rc
        End Function

        ''' <summary>A fault of the engine (reported as an error), not of the sink's connection.</summary>
        Private Shared Function IsEngineFault(ex As Exception) As Boolean
            Return Not (TypeOf ex Is SqlServerError OrElse TypeOf ex Is IOException OrElse TypeOf ex Is Net.Sockets.SocketException OrElse TypeOf ex Is ObjectDisposedException)
        End Function

        Private Sub Enter(sink As IResultSink)
            Me.Sink = sink
            Current = Me
            If generation <> Eng.Generation AndAlso TranCount = 0 Then UseDatabase(Db, 4060)
        End Sub

        Public Sub BeginTransaction() Implements ISqlSession.BeginTransaction
            If TranCount = 0 Then
                ' Other databases can't be attached inside a transaction: attach them now. Only this one is locked for writing at once.
                For Each other In Eng.DatabaseNames()
                    Try
                        AttachedName(other)
                    Catch ex As SqlServerError
                    End Try
                Next
                Run("BEGIN")
                Try
                    ' SQL Server's BEGIN TRANSACTION takes no locks by itself; here the first
                    ' BEGIN locks the whole current database for writing at once, so a second
                    ' session's BEGIN waits for it and can fail with 1222.
                    Run("UPDATE main.__objects SET id = id WHERE 0") ' takes this database's write lock now
                Catch ex As SqlServerError
                    Run("ROLLBACK")
                    Throw
                End Try
            End If
            TranCount += 1
        End Sub

        Public Sub CommitTransaction() Implements ISqlSession.CommitTransaction
            If TranCount = 0 Then Throw New SqlServerError(3902, "The COMMIT TRANSACTION request has no corresponding BEGIN TRANSACTION.")
            TranCount -= 1
            If TranCount = 0 Then
                Run("COMMIT")
                savepoints.Clear()
            End If
        End Sub

        Public Sub RollbackTransaction() Implements ISqlSession.RollbackTransaction
            If TranCount = 0 Then Throw New SqlServerError(3903, "The ROLLBACK TRANSACTION request has no corresponding BEGIN TRANSACTION.")
            TranCount = 0
            savepoints.Clear()
            Run("ROLLBACK")
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            If TranCount > 0 Then Run("ROLLBACK")
            TranCount = 0
            Conn?.Dispose()
            Conn = Nothing
        End Sub

        ' ---- running SQLite ----

        Private Function Command(sql As String, params As Dictionary(Of String, Object)) As SqliteCommand
            Dim cmd = Conn.CreateCommand()
            cmd.CommandText = sql
            cmd.CommandTimeout = 0 ' SQLite's busy_timeout alone decides how long a lock is waited for
            If params IsNot Nothing Then
                For Each kv In params
                    cmd.Parameters.Add(New SqliteParameter(kv.Key, ToDb(kv.Value)))
                Next
            End If
            Return cmd
        End Function

        Friend Function Run(sql As String, Optional params As Dictionary(Of String, Object) = Nothing) As Integer
            Try
                Using cmd = Command(sql, params)
                    Return cmd.ExecuteNonQuery()
                End Using
            Catch ex As SqliteException
                Throw MapError(ex)
            End Try
        End Function

        ''' <summary>Runs a query; returns its rows as SQLite gives them, and its columns (SqlType: SQLite's declared type; base table and key in browse mode).</summary>
        Friend Function Query(sql As String, Optional params As Dictionary(Of String, Object) = Nothing, Optional cols As List(Of ResultColumn) = Nothing) As List(Of Object())
            Dim rows As New List(Of Object())
            Try
                Using cmd = Command(sql, params), r = cmd.ExecuteReader()
                    Dim schema As Data.DataTable = Nothing
                    Try
                        If cols IsNot Nothing AndAlso NoBrowseTable Then schema = r.GetSchemaTable()
                    Catch ex As SqliteException
                    End Try
                    For i = 0 To r.FieldCount - 1
                        Dim c = New ResultColumn With {.Name = r.GetName(i), .SqlType = r.GetDataTypeName(i)}
                        If schema IsNot Nothing AndAlso schema.Rows(i)("BaseTableName") IsNot DBNull.Value AndAlso CStr(schema.Rows(i)("BaseTableName")) <> "" Then
                            Dim info = schema.Rows(i)
                            c.BaseTable = CStr(info("BaseTableName")) : c.BaseColumn = CStr(info("BaseColumnName"))
                            c.IsKey = CBool(info("IsKey")) : c.IsIdentity = CBool(info("IsAutoIncrement"))
                        End If
                        cols?.Add(c)
                    Next
                    While r.Read()
                        Dim row(r.FieldCount - 1) As Object
                        For i = 0 To r.FieldCount - 1
                            row(i) = RawValue(r, i)
                        Next
                        rows.Add(row)
                    End While
                End Using
            Catch ex As SqliteException
                Throw MapError(ex)
            End Try
            Return rows
        End Function

        Private Shared Function RawValue(r As SqliteDataReader, i As Integer) As Object
            If r.IsDBNull(i) Then Return DBNull.Value
            Try
                Select Case r.GetFieldType(i)
                    Case GetType(Long), GetType(Integer), GetType(Short), GetType(Byte), GetType(Boolean) : Return r.GetInt64(i)
                    Case GetType(Double), GetType(Single), GetType(Decimal) : Return r.GetDouble(i)
                    Case GetType(Byte()) : Return r.GetValue(i)
                End Select
                Return r.GetString(i)
            Catch ex As Exception When TypeOf ex Is InvalidCastException OrElse TypeOf ex Is FormatException
                Return r.GetValue(i)
            End Try
        End Function

        Friend Function Scalar(sql As String, Optional params As Dictionary(Of String, Object) = Nothing) As Object
            Dim rows = Query(sql, params)
            Return If(rows.Count = 0, DBNull.Value, rows(0)(0))
        End Function

        <ThreadStatic> Friend Shared PendingError As SqlServerError

        Private Function MapError(ex As SqliteException) As SqlServerError
            If PendingError IsNot Nothing Then
                Dim e = PendingError
                PendingError = Nothing
                Return e
            End If
            Dim m = ex.Message
            Dim i = m.IndexOf(vbLf)
            If i >= 0 Then m = m.Substring(i + 1).Trim()
            Dim after = Function(key As String) m.Substring(m.IndexOf(key) + key.Length).Trim()
            If m.Contains("no such table:") Then Return New SqlServerError(208, $"Invalid object name '{Unprefix(after("no such table:"))}'.")
            If m.Contains("no such column:") Then Return New SqlServerError(207, $"Invalid column name '{after("no such column:").Split("."c).Last()}'.")
            If m.Contains("UNIQUE constraint failed:") Then
                Dim cols = after("UNIQUE constraint failed:").Split(","c).Select(Function(c) c.Trim().Split("."c)).ToList()
                Dim t = cols(0)(0)
                Dim index = Query("SELECT name FROM pragma_index_list(@t) l WHERE l.origin = 'c' AND l.""unique"" AND " &
                                  "(SELECT group_concat(name) FROM pragma_index_info(l.name)) = @c", New Dictionary(Of String, Object) From {{"@t", t}, {"@c", String.Join(",", cols.Select(Function(c) c.Last()))}})
                If index.Count > 0 Then Return New SqlServerError(2601, $"Cannot insert duplicate key row in object 'dbo.{t}' with unique index '{index(0)(0)}'.", 14)
                ' A UNIQUE failure that matches no unique index is always reported as 2627 on a
                ' primary key named PK_ plus the table; SQL Server names the real constraint and
                ' says UNIQUE KEY for a unique constraint.
                Return New SqlServerError(2627, $"Violation of PRIMARY KEY constraint 'PK_{t}'. Cannot insert duplicate key in object 'dbo.{t}'.", 14)
            End If
            If m.Contains("NOT NULL constraint failed:") Then
                Dim parts = after("NOT NULL constraint failed:").Split("."c)
                ' The message always ends in INSERT fails, even for an UPDATE, where SQL Server
                ' says UPDATE fails.
                Return New SqlServerError(515, $"Cannot insert the value NULL into column '{parts.Last()}', table '{Db}.dbo.{parts(0)}'; column does not allow nulls. INSERT fails.")
            End If
            If m.Contains("already exists") Then Return New SqlServerError(2714, $"There is already an object named '{m.Split(" "c)(1).Trim(""""c, "`"c)}' in the database.")
            If m.Contains("values were supplied") OrElse m.Contains("values for") Then Return New SqlServerError(213, "Column name or number of supplied values does not match table definition.")
            If m.Contains("database is locked") Then Return New SqlServerError(1222, "Lock request time out period exceeded.")
            ' SQL Server's message reads Incorrect syntax near followed by the token; here it
            ' carries SQLite's own message text instead.
            If m.Contains("syntax error") Then Return New SqlServerError(102, "Incorrect syntax: " & m, 15)
            Return New SqlServerError(40000, "stand-in: " & m)
        End Function

        Private Shared Function Unprefix(n As String) As String
            Return If(n.StartsWith("main.") OrElse n.StartsWith("temp."), n.Substring(5), n)
        End Function

        ' ---- values ----

        ''' <summary>A SQL identifier, quoted for SQLite (backquotes: never taken for a string, as double quotes can be).</summary>
        Friend Shared Function Q(name As String) As String
            Return "`" & name.Replace("`", "``") & "`"
        End Function

        ''' <summary>A literal for SQLite.</summary>
        Friend Shared Function Lit(v As Object) As String
            v = ToDb(v)
            If v Is DBNull.Value Then Return "NULL"
            If TypeOf v Is String Then Return "'" & CStr(v).Replace("'", "''") & "'"
            If TypeOf v Is Byte() Then Return "X'" & BitConverter.ToString(CType(v, Byte())).Replace("-", "") & "'"
            Return Convert.ToString(v, Globalization.CultureInfo.InvariantCulture)
        End Function

        ''' <summary>A .NET value as SQLite stores it.</summary>
        Friend Shared Function ToDb(v As Object) As Object
            If v Is Nothing OrElse v Is DBNull.Value Then Return DBNull.Value
            Select Case True
                Case TypeOf v Is Boolean : Return If(CBool(v), 1L, 0L)
                Case TypeOf v Is DateTime : Return CDate(v).ToString("yyyy-MM-dd HH:mm:ss.fff", Globalization.CultureInfo.InvariantCulture)
                Case TypeOf v Is Guid : Return CType(v, Guid).ToString("D").ToUpperInvariant()
                Case TypeOf v Is Decimal, TypeOf v Is Single : Return Convert.ToDouble(v)
                Case TypeOf v Is Integer, TypeOf v Is Short, TypeOf v Is Byte : Return Convert.ToInt64(v)
                Case TypeOf v Is TimeSpan : Return v.ToString()
                Case TypeOf v Is Char : Return v.ToString()
            End Select
            Return v
        End Function
    End Class

    Friend Class ProcArg
        Public Name As String
        Public Value As Object
        Public IsOutput As Boolean
        Public SqlType As String
    End Class

End Namespace
