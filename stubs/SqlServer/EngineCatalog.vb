' Stand-in for Microsoft SQL Server (not the real product): DDL, the system catalog, BACKUP and RESTORE.

Namespace SqlServerStandIn

    Friend Class ColumnInfo
        Public Name As String
        Public SqlType As String
        Public Identity As Boolean
        ''' <summary>The column's default as SQLite holds it; Nothing when it has none.</summary>
        Public DefaultSql As String
    End Class

    Partial Friend Class Session

        ''' <summary>Catalog views over __objects and SQLite's pragmas, made on each connection.</summary>
        Private Function CatalogViews() As String
            Dim schema = "CASE WHEN instr(o.name, '.') > 0 THEN substr(o.name, 1, instr(o.name, '.') - 1) ELSE 'dbo' END"
            Dim bare = "CASE WHEN instr(o.name, '.') > 0 THEN substr(o.name, instr(o.name, '.') + 1) ELSE o.name END"
            ' Every object gets schema_id 1, while the INFORMATION_SCHEMA views take the schema
            ' from the name's prefix: "sales.Orders" gives TABLE_SCHEMA "sales" and TABLE_NAME
            ' "Orders". sys.foreign_keys, sys.default_constraints and sys.check_constraints are
            ' always empty, and every index is reported as NONCLUSTERED. SQL Server differs on
            ' each of these.
            Dim views As New Dictionary(Of String, String) From {
                {"sys.objects", $"SELECT o.name, o.id AS object_id, NULL AS principal_id, 1 AS schema_id, coalesce((SELECT p.id FROM main.__objects p WHERE p.name = o.parent), 0) AS parent_object_id, o.type, " &
                    "CASE o.type WHEN 'U' THEN 'USER_TABLE' WHEN 'V' THEN 'VIEW' WHEN 'P' THEN 'SQL_STORED_PROCEDURE' WHEN 'FN' THEN 'SQL_SCALAR_FUNCTION' WHEN 'IF' THEN 'SQL_INLINE_TABLE_VALUED_FUNCTION' " &
                    "WHEN 'TF' THEN 'SQL_TABLE_VALUED_FUNCTION' WHEN 'TR' THEN 'SQL_TRIGGER' END AS type_desc, o.created AS create_date, o.created AS modify_date, 0 AS is_ms_shipped FROM main.__objects o"},
                {"sys.tables", "SELECT * FROM ""sys.objects"" WHERE type = 'U'"},
                {"sys.views", "SELECT * FROM ""sys.objects"" WHERE type = 'V'"},
                {"sys.procedures", "SELECT * FROM ""sys.objects"" WHERE type = 'P'"},
                {"sys.triggers", "SELECT name, object_id, 1 AS parent_class, parent_object_id AS parent_id, type, type_desc, create_date, modify_date, 0 AS is_disabled, 0 AS is_instead_of_trigger FROM ""sys.objects"" WHERE type = 'TR'"},
                {"sys.sql_modules", "SELECT id AS object_id, definition FROM main.__objects WHERE definition IS NOT NULL"},
                {"sys.foreign_keys", "SELECT NULL AS name, NULL AS object_id, NULL AS parent_object_id, NULL AS referenced_object_id WHERE 0"},
                {"sys.default_constraints", "SELECT NULL AS name, NULL AS object_id, NULL AS parent_object_id, NULL AS parent_column_id, NULL AS definition WHERE 0"},
                {"sys.check_constraints", "SELECT NULL AS name, NULL AS object_id, NULL AS parent_object_id, NULL AS definition WHERE 0"},
                {"sys.schemas", "SELECT 1 AS schema_id, 'dbo' AS name, 1 AS principal_id UNION ALL SELECT rowid + 4, name, 1 FROM main.__schemas"},
                {"sys.columns", "SELECT o.id AS object_id, c.name, c.cid + 1 AS column_id, tsql('typeid', c.type) AS system_type_id, tsql('typeid', c.type) AS user_type_id, tsql('maxlen', c.type) AS max_length, " &
                    "tsql('precision', c.type) AS precision, tsql('scale', c.type) AS scale, 1 - (c.""notnull"" OR (upper(c.type) = 'INTEGER' AND c.pk)) AS is_nullable, upper(c.type) = 'INTEGER' AND c.pk AS is_identity, 0 AS is_computed " &
                    "FROM main.__objects o, pragma_table_info(o.name) c WHERE o.type IN ('U', 'V')"},
                {"sys.indexes", "SELECT o.id AS object_id, i.name, i.seq + 1 AS index_id, 2 AS type, 'NONCLUSTERED' AS type_desc, i.""unique"" AS is_unique, i.origin = 'pk' AS is_primary_key, i.origin = 'u' AS is_unique_constraint " &
                    "FROM main.__objects o, pragma_index_list(o.name) i WHERE o.type = 'U'"},
                {"sysobjects", "SELECT name, object_id AS id, type AS xtype, type, 1 AS uid, parent_object_id AS parent_obj, create_date AS crdate, 0 AS category FROM ""sys.objects"""},
                {"syscolumns", "SELECT name, object_id AS id, column_id AS colid, system_type_id AS xtype, max_length AS length, is_nullable AS isnullable, column_id AS colorder FROM ""sys.columns"""},
                {"INFORMATION_SCHEMA.TABLES", $"SELECT {Lit(Db)} AS TABLE_CATALOG, {schema} AS TABLE_SCHEMA, {bare} AS TABLE_NAME, CASE o.type WHEN 'U' THEN 'BASE TABLE' ELSE 'VIEW' END AS TABLE_TYPE FROM main.__objects o WHERE o.type IN ('U', 'V')"},
                {"INFORMATION_SCHEMA.COLUMNS", $"SELECT {Lit(Db)} AS TABLE_CATALOG, {schema} AS TABLE_SCHEMA, {bare} AS TABLE_NAME, c.name AS COLUMN_NAME, c.cid + 1 AS ORDINAL_POSITION, c.dflt_value AS COLUMN_DEFAULT, " &
                    "CASE WHEN c.""notnull"" OR (upper(c.type) = 'INTEGER' AND c.pk) THEN 'NO' ELSE 'YES' END AS IS_NULLABLE, tsql('basetype', c.type) AS DATA_TYPE, tsql('charlen', c.type) AS CHARACTER_MAXIMUM_LENGTH, tsql('charlen', c.type) AS CHARACTER_OCTET_LENGTH, " &
                    "tsql('precision', c.type) AS NUMERIC_PRECISION, tsql('scale', c.type) AS NUMERIC_SCALE FROM main.__objects o, pragma_table_info(o.name) c WHERE o.type IN ('U', 'V')"},
                {"INFORMATION_SCHEMA.ROUTINES", $"SELECT {Lit(Db)} AS ROUTINE_CATALOG, {schema} AS ROUTINE_SCHEMA, {bare} AS ROUTINE_NAME, {Lit(Db)} AS SPECIFIC_CATALOG, {bare} AS SPECIFIC_NAME, " &
                    "CASE o.type WHEN 'P' THEN 'PROCEDURE' ELSE 'FUNCTION' END AS ROUTINE_TYPE, o.definition AS ROUTINE_DEFINITION, o.created AS CREATED, o.created AS LAST_ALTERED FROM main.__objects o WHERE o.type IN ('P', 'FN', 'IF', 'TF')"},
                {"INFORMATION_SCHEMA.VIEWS", $"SELECT {Lit(Db)} AS TABLE_CATALOG, {schema} AS TABLE_SCHEMA, {bare} AS TABLE_NAME, o.definition AS VIEW_DEFINITION FROM main.__objects o WHERE o.type = 'V'"}}
            Return String.Concat(views.Select(Function(kv) $"CREATE TEMP VIEW IF NOT EXISTS {Q(kv.Key)} AS {kv.Value};"))
        End Function

        Friend Const ObjectsTable = "CREATE TABLE IF NOT EXISTS main.__objects(id INTEGER PRIMARY KEY, name nvarchar(128) COLLATE NOCASE, type char(2) COLLATE NOCASE, parent nvarchar(128), definition nvarchar(-1), created datetime);" &
            "CREATE TABLE IF NOT EXISTS main.__schemas(name nvarchar(128) COLLATE NOCASE PRIMARY KEY);"

        Private Sub EnsureCatalog()
            Run(ObjectsTable & CatalogViews())
            RefreshDatabasesView()
        End Sub

        Friend Sub RefreshDatabasesView()
            ' There are no tempdb, model or msdb rows. Ids follow the list position: for
            ' {"master", "A", "B"}, A gets 6 and B gets 7, and dropping A makes B 6. SQL Server
            ' keeps a database's id fixed.
            Dim rows = Eng.DatabaseNames().Select(Function(n, i) $"SELECT {Lit(n)} AS name, {If(n = "master", 1, i + 5)} AS database_id, 0 AS state, 'ONLINE' AS state_desc, 150 AS compatibility_level, 'SQL_Latin1_General_CP1_CI_AS' AS collation_name")
            Run("DROP VIEW IF EXISTS temp.""sys.databases""; DROP VIEW IF EXISTS temp.sysdatabases;" &
                "CREATE TEMP VIEW ""sys.databases"" AS " & String.Join(" UNION ALL ", rows) & ";" &
                "CREATE TEMP VIEW sysdatabases AS SELECT name, database_id AS dbid FROM ""sys.databases""")
        End Sub

        ''' <summary>A table's columns as the engine declared them (identity columns are SQLite's INTEGER PRIMARY KEY).</summary>
        Friend Function Columns(name As String, db As String) As List(Of ColumnInfo)
            Dim rows = Query("PRAGMA " & Q(db) & ".table_info(" & Q(name) & ")")
            If rows.Count = 0 AndAlso db = "main" Then rows = Query("PRAGMA temp.table_info(" & Q(name) & ")")
            Return rows.Select(Function(r) New ColumnInfo With {
                .Name = CStr(r(1)),
                .Identity = CStr(r(2)) = "INTEGER" AndAlso CLng(r(5)) <> 0,
                .SqlType = Canonical(CStr(r(2))),
                .DefaultSql = If(r(4) Is DBNull.Value, Nothing, CStr(r(4)))}).ToList()
        End Function

        Friend Function ColumnTypes(name As String, db As String) As Dictionary(Of String, String)
            Dim d As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
            For Each c In Columns(name, db)
                d(c.Name) = c.SqlType
            Next
            Return d
        End Function

        Private Function ObjectExists(name As String, Optional types As String = Nothing) As Boolean
            If name.StartsWith("#") Then Return Scalar("SELECT 1 FROM temp.sqlite_master WHERE name = @n", New Dictionary(Of String, Object) From {{"@n", name}}) IsNot DBNull.Value
            Return Scalar("SELECT 1 FROM main.__objects WHERE name = @n" & If(types Is Nothing, "", " AND type IN (" & types & ")"), New Dictionary(Of String, Object) From {{"@n", name}}) IsNot DBNull.Value
        End Function

        Private Sub Register(name As String, type As String, Optional definition As String = Nothing, Optional parent As String = Nothing)
            Run("DELETE FROM main.__objects WHERE name = @n; INSERT INTO main.__objects(name, type, parent, definition, created) VALUES (@n, @t, @p, @d, @c)",
                New Dictionary(Of String, Object) From {{"@n", name}, {"@t", type}, {"@p", If(parent, CObj(DBNull.Value))}, {"@d", If(definition, CObj(DBNull.Value))}, {"@c", DateTime.Now}})
        End Sub

        Private Sub Unregister(name As String)
            Run("DELETE FROM main.__objects WHERE name = @n OR (type = 'TR' AND parent = @n)", New Dictionary(Of String, Object) From {{"@n", name}})
        End Sub

        Private Shared Function SourceText(st As TSqlFragment) As String
            Return String.Concat(Enumerable.Range(st.FirstTokenIndex, st.LastTokenIndex - st.FirstTokenIndex + 1).Select(Function(i) st.ScriptTokenStream(i).Text))
        End Function

        ''' <summary>CREATE TABLE: identity as INTEGER PRIMARY KEY AUTOINCREMENT, strings compared case-insensitively as SQL Server does.</summary>
        Friend Sub CreateTable(name As String, def As TableDefinition, temp As Boolean)
            CheckSchema(name)
            If ObjectExists(name) Then Throw New SqlServerError(2714, $"There is already an object named '{name}' in the database.")
            Dim tr As New Translator(Me)
            Dim ident = def.ColumnDefinitions.FirstOrDefault(Function(c) c.IdentityOptions IsNot Nothing)
            Dim parts As New List(Of String)
            For Each c In def.ColumnDefinitions
                parts.Add(ColumnSql(tr, c, ident, True))
            Next
            ' Only UNIQUE and PRIMARY KEY table constraints are kept; FOREIGN KEY and CHECK
            ' constraints are dropped, unlike SQL Server. A key on the identity column alone is
            ' skipped because that column is already SQLite's primary key. Any other primary key
            ' becomes UNIQUE when an identity column exists.
            For Each k In def.TableConstraints.OfType(Of UniqueConstraintDefinition)()
                Dim cols = k.Columns.Select(Function(c) c.Column.MultiPartIdentifier.Identifiers.Last().Value).ToList()
                If ident IsNot Nothing AndAlso cols.Count = 1 AndAlso cols(0).Equals(ident.ColumnIdentifier.Value, StringComparison.OrdinalIgnoreCase) Then Continue For
                parts.Add(If(k.IsPrimaryKey AndAlso ident Is Nothing, "PRIMARY KEY (", "UNIQUE (") & String.Join(", ", cols.Select(AddressOf Q)) & ")")
            Next
            Run("CREATE " & If(temp, "TEMP ", "") & "TABLE " & Q(name) & " (" & String.Join(", ", parts) & ")")
            ' sqlite_sequence holds the last value used, so IDENTITY(100,1) stores 99 and the
            ' first row gets 100. The increment is not applied: IDENTITY(1,10) steps by 1 here,
            ' unlike SQL Server.
            If ident IsNot Nothing AndAlso ident.IdentityOptions.IdentitySeed IsNot Nothing Then
                Dim seed = CLng(Eval(ident.IdentityOptions.IdentitySeed, "bigint"))
                If seed <> 1 Then Run("INSERT INTO " & If(temp, "temp", "main") & ".sqlite_sequence(name, seq) VALUES (@n, @s)", New Dictionary(Of String, Object) From {{"@n", name}, {"@s", seed - 1}})
            End If
            If Not temp Then Register(name, "U")
        End Sub

        Private Function ColumnSql(tr As Translator, c As ColumnDefinition, ident As ColumnDefinition, full As Boolean) As String
            Dim name = Q(c.ColumnIdentifier.Value)
            If c Is ident Then Return name & " INTEGER PRIMARY KEY AUTOINCREMENT"
            If c.ComputedColumnExpression IsNot Nothing Then Throw Translator.Unsupported("computed column")
            Dim t = Translator.TypeName(c.DataType)
            Dim sql = name & " " & t.Replace("(max)", "(-1)")
            Dim pk = c.Constraints.OfType(Of UniqueConstraintDefinition)().FirstOrDefault()
            If c.Constraints.OfType(Of NullableConstraintDefinition)().Any(Function(n) Not n.Nullable) OrElse (pk IsNot Nothing AndAlso pk.IsPrimaryKey) Then sql &= " NOT NULL"
            If c.DefaultConstraint IsNot Nothing Then
                Dim literal = TryCast(c.DefaultConstraint.Expression, Literal)
                ' A CREATE TABLE default keeps its expression. ALTER TABLE ADD evaluates a literal
                ' or parenthesised default once, because SQLite's ADD COLUMN takes only constant
                ' defaults. Any other default, such as GETDATE(), is dropped, which SQL Server
                ' would keep.
                If full Then
                    sql &= " DEFAULT (tsql('cv', " & tr.Expr(c.DefaultConstraint.Expression) & ", " & Lit(t) & "))"
                ElseIf literal IsNot Nothing OrElse TypeOf c.DefaultConstraint.Expression Is ParenthesisExpression Then
                    sql &= " DEFAULT " & Lit(Conv(Eval(c.DefaultConstraint.Expression), t))
                End If
            End If
            If IsString(t) OrElse BaseType(t) = "uniqueidentifier" Then sql &= " COLLATE CI_AS"
            If full AndAlso pk IsNot Nothing Then sql &= If(pk.IsPrimaryKey AndAlso ident Is Nothing, " PRIMARY KEY", " UNIQUE")
            Return sql
        End Function

        ''' <summary>SELECT … INTO: a new table typed by the result columns.</summary>
        Friend Sub CreateTableFrom(n As SchemaObjectName, cols As List(Of ResultColumn), rows As List(Of Object()))
            Dim name = Translator.ObjName(n)
            Dim temp = name.StartsWith("#")
            If ObjectExists(name) Then Throw New SqlServerError(2714, $"There is already an object named '{name}' in the database.")
            ' Every new column is nullable and none is an identity, unlike SQL Server's SELECT …
            ' INTO, which copies the source columns' nullability and IDENTITY property.
            Dim defs = cols.Select(Function(c) Q(c.Name) & " " & c.SqlType.Replace("(max)", "(-1)") & If(IsString(c.SqlType), " COLLATE CI_AS", ""))
            Run("CREATE " & If(temp, "TEMP ", "") & "TABLE " & Q(name) & " (" & String.Join(", ", defs) & ")")
            For Each r In rows
                Dim p = r.Select(Function(v, i) New KeyValuePair(Of String, Object)("@p" & i, v)).ToDictionary(Function(kv) kv.Key, Function(kv) kv.Value)
                Run("INSERT INTO " & Qualified("main", name) & " VALUES (" & String.Join(", ", p.Keys) & ")", p)
            Next
            If Not temp Then Register(name, "U")
        End Sub

        Private Shared ReadOnly DropKinds As New Dictionary(Of Type, String()) From {
            {GetType(DropTableStatement), {"TABLE", "'U'"}}, {GetType(DropViewStatement), {"VIEW", "'V'"}}, {GetType(DropProcedureStatement), {"PROCEDURE", "'P'"}},
            {GetType(DropFunctionStatement), {"FUNCTION", "'FN','IF','TF'"}}, {GetType(DropTriggerStatement), {"TRIGGER", "'TR'"}}}

        Private Sub DropObjects(names As IEnumerable(Of SchemaObjectName), ifExists As Boolean, kind As String, types As String)
            For Each n In names
                Dim name = Translator.ObjName(n)
                If Not ObjectExists(name, If(name.StartsWith("#"), Nothing, types)) Then
                    If ifExists Then Continue For
                    Throw New SqlServerError(3701, $"Cannot drop the {kind.ToLowerInvariant()} '{name}', because it does not exist or you do not have permission.", 11)
                End If
                ' Procedures, functions and triggers exist only as rows in __objects, so dropping
                ' them only removes the row. Unregister also removes the dropped table's triggers.
                If kind = "TABLE" OrElse kind = "VIEW" Then Run("DROP " & kind & " " & Qualified("main", name))
                Unregister(name)
            Next
        End Sub

        Private Sub ExecDdl(st As TSqlStatement)
            ' CREATE TABLE or DROP TABLE naming another database switches to it and runs again.
            ' The recursive call then sees its own database, and Finally switches back even on
            ' error.
            Dim other = If(TryCast(st, CreateTableStatement)?.SchemaObjectName, TryCast(st, DropTableStatement)?.Objects.FirstOrDefault())?.DatabaseIdentifier?.Value
            If Not String.IsNullOrEmpty(other) AndAlso Not other.Equals(Db, StringComparison.OrdinalIgnoreCase) Then
                Dim saved = Db
                UseDatabase(other, 911)
                Try
                    ExecDdl(st)
                Finally
                    UseDatabase(saved, 911)
                End Try
                Return
            End If
            Select Case True
                Case TypeOf st Is CreateTableStatement
                    Dim c = CType(st, CreateTableStatement)
                    Dim name = Translator.ObjName(c.SchemaObjectName)
                    CreateTable(name, c.Definition, name.StartsWith("#"))
                Case TypeOf st Is AlterTableAddTableElementStatement
                    Dim a = CType(st, AlterTableAddTableElementStatement)
                    Dim name = Translator.ObjName(a.SchemaObjectName)
                    Dim tr As New Translator(Me)
                    For Each c In a.Definition.ColumnDefinitions
                        If Columns(name, "main").Any(Function(x) x.Name.Equals(c.ColumnIdentifier.Value, StringComparison.OrdinalIgnoreCase)) Then
                            Throw New SqlServerError(2705, $"Column names in each table must be unique. Column name '{c.ColumnIdentifier.Value}' in table '{name}' is specified more than once.")
                        End If
                        If c.IdentityOptions IsNot Nothing Then
                            AddIdentityColumn(name, c.ColumnIdentifier.Value)
                            Continue For
                        End If
                        Dim sql = ColumnSql(tr, c, Nothing, False)
                        ' Without a default, NOT NULL is dropped, so the column is added even to a
                        ' table that has rows. SQL Server refuses that case (4901).
                        If c.DefaultConstraint Is Nothing Then sql = sql.Replace(" NOT NULL", "")
                        Run("ALTER TABLE " & Qualified("main", name) & " ADD COLUMN " & sql)
                    Next
                    ' Primary keys added by ALTER TABLE are skipped, unlike SQL Server, which adds
                    ' them. Each other unique constraint becomes a unique index; one without a
                    ' name is named from the table and Environment.TickCount.
                    For Each k In a.Definition.TableConstraints.OfType(Of UniqueConstraintDefinition)().Where(Function(x) Not x.IsPrimaryKey)
                        Run("CREATE UNIQUE INDEX main." & Q(If(k.ConstraintIdentifier?.Value, name & "_uq" & Environment.TickCount)) & " ON " & Q(name) & " (" &
                            String.Join(", ", k.Columns.Select(Function(x) Q(x.Column.MultiPartIdentifier.Identifiers.Last().Value))) & ")")
                    Next
                Case TypeOf st Is AlterTableDropTableElementStatement
                    Dim a = CType(st, AlterTableDropTableElementStatement)
                    Dim name = Translator.ObjName(a.SchemaObjectName)
                    For Each e In a.AlterTableDropTableElements.Where(Function(x) x.TableElementType = TableElementType.Column)
                        If e.IsIfExists AndAlso Not Columns(name, "main").Any(Function(x) x.Name.Equals(e.Name.Value, StringComparison.OrdinalIgnoreCase)) Then Continue For
                        Run("ALTER TABLE " & Qualified("main", name) & " DROP COLUMN " & Q(e.Name.Value))
                    Next
                Case TypeOf st Is AlterTableAlterColumnStatement
                    Dim a = CType(st, AlterTableAlterColumnStatement)
                    If a.DataType Is Nothing Then Return
                    ' The new column is appended by SQLite's ADD COLUMN, so it moves to the end of
                    ' the table. The NULL or NOT NULL in the statement is not applied, unlike SQL
                    ' Server, which keeps the column's position and sets its nullability.
                    Dim name = Qualified("main", Translator.ObjName(a.SchemaObjectName)), col = a.ColumnIdentifier.Value, t = Translator.TypeName(a.DataType)
                    Run($"ALTER TABLE {name} RENAME COLUMN {Q(col)} TO {Q(col & "__old")}; ALTER TABLE {name} ADD COLUMN {Q(col)} {t.Replace("(max)", "(-1)")}{If(IsString(t), " COLLATE CI_AS", "")};" &
                        $"UPDATE {name} SET {Q(col)} = tsql('cv', {Q(col & "__old")}, {Lit(t)}); ALTER TABLE {name} DROP COLUMN {Q(col & "__old")}")
                ' Other ALTER TABLE forms (CHECK, FOREIGN KEY, NOCHECK …) and ALTER INDEX are
                ' accepted and do nothing here, whereas SQL Server applies them.
                Case TypeOf st Is AlterTableStatement, TypeOf st Is AlterIndexStatement
                Case DropKinds.ContainsKey(st.GetType())
                    Dim d = CType(st, DropObjectsStatement), kind = DropKinds(st.GetType())
                    DropObjects(d.Objects, d.IsIfExists, kind(0), kind(1))
                Case TypeOf st Is ViewStatementBody
                    Dim v = CType(st, ViewStatementBody)
                    Dim name = Translator.ObjName(v.SchemaObjectName)
                    Dim exists = ObjectExists(name, "'V'")
                    CheckCreate(st, name, exists)
                    Dim cols = If(v.Columns.Count > 0, "(" & String.Join(", ", v.Columns.Select(Function(c) Q(c.Value))) & ")", "")
                    Dim sql = New Translator(Me).SelectSql(v.SelectStatement)
                    Query("EXPLAIN " & sql) ' a missing object or column is refused now (208, 207), not at the view's first use
                    ' ALTER VIEW and CREATE OR ALTER drop and re-create the view. Register then
                    ' writes a fresh row, so create_date is reset and object_id can change, unlike
                    ' SQL Server, which keeps both.
                    If exists Then Run("DROP VIEW main." & Q(name))
                    Run("CREATE VIEW " & Q(name) & cols & " AS " & sql)
                    Register(name, "V", SourceText(st))
                Case TypeOf st Is ProcedureStatementBody
                    Dim name = Translator.ObjName(CType(st, ProcedureStatementBody).ProcedureReference.Name)
                    CheckCreate(st, name, ObjectExists(name, "'P'"))
                    ' Only the source text is recorded; nothing in the body is checked when the
                    ' procedure is created.
                    Register(name, "P", SourceText(st))
                Case TypeOf st Is FunctionStatementBody
                    Dim f = CType(st, FunctionStatementBody)
                    Dim name = Translator.ObjName(f.Name)
                    CheckCreate(st, name, ObjectExists(name, "'FN','IF','TF'"))
                    Register(name, If(TypeOf f.ReturnType Is ScalarFunctionReturnType, "FN", If(TypeOf f.ReturnType Is SelectFunctionReturnType, "IF", "TF")), SourceText(st))
                Case TypeOf st Is TriggerStatementBody
                    Dim t = CType(st, TriggerStatementBody)
                    Dim name = Translator.ObjName(t.Name)
                    CheckCreate(st, name, ObjectExists(name, "'TR'"))
                    Register(name, "TR", SourceText(st), Translator.ObjName(t.TriggerObject.Name))
                Case TypeOf st Is CreateIndexStatement
                    Dim c = CType(st, CreateIndexStatement)
                    ' SQLite names indexes per database, so two tables cannot both have an index
                    ' of the same name, as they can in SQL Server. CLUSTERED, INCLUDE and WHERE
                    ' are not applied.
                    Run("CREATE " & If(c.Unique, "UNIQUE ", "") & "INDEX main." & Q(c.Name.Value) & " ON " & Q(Translator.ObjName(c.OnName)) & " (" &
                        String.Join(", ", c.Columns.Select(Function(x) Q(x.Column.MultiPartIdentifier.Identifiers.Last().Value) & If(x.SortOrder = SortOrder.Descending, " DESC", ""))) & ")")
                Case TypeOf st Is DropIndexStatement
                    For Each clause In CType(st, DropIndexStatement).DropIndexClauses
                        Dim d = TryCast(clause, DropIndexClause)
                        Dim idx = If(d IsNot Nothing, d.Index.Value, CType(clause, BackwardsCompatibleDropIndexClause).Index.ChildIdentifier.Value)
                        Run("DROP INDEX " & If(CType(st, DropIndexStatement).IsIfExists, "IF EXISTS ", "") & "main." & Q(idx))
                    Next
                Case TypeOf st Is TruncateTableStatement
                    Dim name = Translator.ObjName(CType(st, TruncateTableStatement).TableName)
                    Run("DELETE FROM " & Qualified("main", name))
                    Run("DELETE FROM main.sqlite_sequence WHERE name = @n", New Dictionary(Of String, Object) From {{"@n", name}})
                Case TypeOf st Is CreateDatabaseStatement
                    Eng.CreateDatabase(CType(st, CreateDatabaseStatement).DatabaseName.Value)
                    RefreshDatabasesView()
                Case TypeOf st Is DropDatabaseStatement
                    Dim d = CType(st, DropDatabaseStatement)
                    For Each id In d.Databases
                        Dim found = Eng.FindDatabase(id.Value)
                        If found Is Nothing Then
                            If d.IsIfExists Then Continue For
                            Throw New SqlServerError(3701, $"Cannot drop the database '{id.Value}', because it does not exist or you do not have permission.", 11)
                        End If
                        If found.Equals(Db, StringComparison.OrdinalIgnoreCase) OrElse found = "master" Then Throw New SqlServerError(3702, $"Cannot drop database ""{found}"" because it is currently in use.")
                        Detach(found)
                        File.Delete(Eng.DbPath(found))
                        Threading.Interlocked.Increment(Eng.Generation)
                    Next
                    RefreshDatabasesView()
                Case TypeOf st Is BackupDatabaseStatement
                    Dim b = CType(st, BackupDatabaseStatement)
                    Backup(DbName(b.DatabaseName), DeviceFile(b.Devices))
                Case TypeOf st Is RestoreStatement : Restore(CType(st, RestoreStatement))
                Case Else : Throw Translator.Unsupported(st)
            End Select
        End Sub

        ''' <summary>ALTER TABLE … ADD x int IDENTITY: SQLite can't add a key column in place, so the table is rebuilt, rows numbered in order.</summary>
        Private Sub AddIdentityColumn(name As String, col As String)
            Dim p As New Dictionary(Of String, Object) From {{"@n", name}}
            Dim sql = CStr(Scalar("SELECT sql FROM main.sqlite_master WHERE type = 'table' AND name = @n", p))
            ' The table is rebuilt in rowid order, so existing rows get 1, 2, 3 … in insertion
            ' order. SQL Server gives no such order.
            If sql.ToUpperInvariant().Contains("PRIMARY KEY") Then Throw Translator.Unsupported("ADD of an IDENTITY column to a table with a primary key")
            Dim cols = String.Join(", ", Columns(name, "main").Select(Function(c) Q(c.Name)))
            Dim indexes = Query("SELECT sql FROM main.sqlite_master WHERE type = 'index' AND tbl_name = @n AND sql IS NOT NULL", p)
            Dim body = sql.Substring(sql.IndexOf("("c))
            Dim tmp = Q(name & "__rebuild")
            ' legacy_alter_table is set so the rename does not check views and triggers that name
            ' the table while the old table is gone. Indexes are re-run afterwards because DROP
            ' TABLE removed them.
            Run($"PRAGMA legacy_alter_table = ON; CREATE TABLE main.{tmp} {body.Substring(0, body.LastIndexOf(")"c))}, {Q(col)} INTEGER PRIMARY KEY AUTOINCREMENT);" &
                $"INSERT INTO main.{tmp} ({cols}) SELECT {cols} FROM {Qualified("main", name)} ORDER BY rowid; DROP TABLE {Qualified("main", name)};" &
                $"ALTER TABLE main.{tmp} RENAME TO {Q(name)}; PRAGMA legacy_alter_table = OFF")
            For Each ix In indexes
                Run(CStr(ix(0)))
            Next
        End Sub

        Private Sub CheckCreate(st As TSqlStatement, name As String, exists As Boolean)
            Dim kind = st.GetType().Name
            If kind.StartsWith("Create") Then CheckSchema(name)
            If kind.StartsWith("Create") AndAlso Not kind.StartsWith("CreateOrAlter") AndAlso exists Then Throw New SqlServerError(2714, $"There is already an object named '{name}' in the database.")
            If kind.StartsWith("Alter") AndAlso Not exists Then Throw New SqlServerError(208, $"Invalid object name '{name}'.")
        End Sub

        ''' <summary>CREATE SCHEMA: recorded in the database, as the schema that objects other than dbo's are made in.</summary>
        Friend Sub CreateSchema(name As String)
            ' Only dbo is treated as built in. guest, sys and INFORMATION_SCHEMA are accepted as
            ' new schemas here, which SQL Server refuses.
            If name.Equals("dbo", StringComparison.OrdinalIgnoreCase) OrElse SchemaExists(name) Then Throw New SqlServerError(2714, $"There is already an object named '{name}' in the database.")
            Run("INSERT INTO main.__schemas(name) VALUES (@n)", New Dictionary(Of String, Object) From {{"@n", name}})
        End Sub

        Private Function SchemaExists(name As String) As Boolean
            Return Scalar("SELECT 1 FROM main.__schemas WHERE name = @n", New Dictionary(Of String, Object) From {{"@n", name}}) IsNot DBNull.Value
        End Function

        ''' <summary>An object is made only in dbo or in a schema that CREATE SCHEMA made (2760).</summary>
        Private Sub CheckSchema(name As String)
            Dim dot = name.IndexOf("."c)
            If dot > 0 AndAlso Not name.StartsWith("#") AndAlso Not SchemaExists(name.Substring(0, dot)) Then
                Throw New SqlServerError(2760, $"The specified schema name ""{name.Substring(0, dot)}"" either does not exist or you do not have permission to use it.")
            End If
        End Sub

        Private Sub Detach(name As String)
            If Query("PRAGMA database_list").Any(Function(r) name.Equals(r(1))) Then Run("DETACH DATABASE " & Q(name))
        End Sub

        ' ---- BACKUP / RESTORE / sp_spaceused ----

        Private Function DbName(n As IdentifierOrValueExpression) As String
            Return If(n.Identifier?.Value, ToText(Eval(n.ValueExpression)))
        End Function

        Private Function DeviceFile(devices As IList(Of DeviceInfo)) As String
            If devices.Count <> 1 OrElse devices(0).PhysicalDevice Is Nothing Then Throw Translator.Unsupported("backup device")
            Return Eng.HostPath(ToText(Eval(devices(0).PhysicalDevice)))
        End Function

        Private Sub Backup(name As String, file As String)
            Dim found = Eng.FindDatabase(name)
            If found Is Nothing Then Throw New SqlServerError(911, $"Database '{name}' does not exist. Make sure that the name is entered correctly.")
            ' VACUUM INTO needs a target that does not exist or is empty, so any old file is
            ' deleted. SQL Server by default appends a backup set to existing media instead.
            If IO.File.Exists(file) Then IO.File.Delete(file)
            Using c = Engine.Open(Eng.DbPath(found)), cmd = c.CreateCommand()
                cmd.CommandText = "VACUUM INTO " & Lit(file)
                cmd.ExecuteNonQuery()
            End Using
            Using c = Engine.Open(file), cmd = c.CreateCommand()
                cmd.CommandText = "CREATE TABLE __backup_of(name); INSERT INTO __backup_of VALUES (" & Lit(found) & ")"
                cmd.ExecuteNonQuery()
            End Using
            Sink.Message($"BACKUP DATABASE successfully processed.")
        End Sub

        Private Sub Restore(r As RestoreStatement)
            Dim file = DeviceFile(r.Devices)
            If Not IO.File.Exists(file) Then Throw New SqlServerError(3201, $"Cannot open backup device '{file}'. Operating system error 2(The system cannot find the file specified.).")
            Select Case r.Kind
                Case RestoreStatementKind.FileListOnly
                    Dim source As String
                    Using c = Engine.Open(file), cmd = c.CreateCommand()
                        cmd.CommandText = "SELECT name FROM __backup_of"
                        source = CStr(cmd.ExecuteScalar())
                    End Using
                    Dim size = CDec(New FileInfo(file).Length)
                    ' Only 9 of the columns SQL Server returns are sent. The physical names are
                    ' built from the database name, the data Size is the backup file's length, and
                    ' the log size is 0.
                    Dim cols = {"LogicalName:nvarchar(128)", "PhysicalName:nvarchar(260)", "Type:char(1)", "FileGroupName:nvarchar(128)", "Size:decimal(20,0)", "MaxSize:decimal(20,0)", "FileId:bigint", "IsReadOnly:bit", "IsPresent:bit"}.
                        Select(Function(c) New ResultColumn With {.Name = c.Split(":"c)(0), .SqlType = c.Split(":"c)(1)}).ToList()
                    Dim rows As New List(Of Object()) From {
                        New Object() {source, "C:\Data\" & source & ".mdf", "D", "PRIMARY", size, 35184372080640D, 1L, False, True},
                        New Object() {source & "_log", "C:\Data\" & source & "_log.ldf", "L", DBNull.Value, 0D, 2199023255552D, 2L, False, True}}
                    Sink.ResultSet(cols, rows)
                    Done(2)
                Case RestoreStatementKind.Database
                    Dim name = DbName(r.DatabaseName)
                    If name.Equals(Db, StringComparison.OrdinalIgnoreCase) Then Throw New SqlServerError(3101, "Exclusive access could not be obtained because the database is in use.")
                    ' The MOVE targets are only checked for duplicates (3176). The file always
                    ' goes to Eng.DbPath, and the copied __backup_of table stays in the restored
                    ' database.
                    Dim targets = r.Options.OfType(Of MoveRestoreOption)().Select(Function(m) ToText(Eval(m.OSFileName))).ToList()
                    Dim claimed = targets.GroupBy(Function(t) t, StringComparer.OrdinalIgnoreCase).FirstOrDefault(Function(g) g.Count() > 1)
                    If claimed IsNot Nothing Then Throw New SqlServerError(3176, $"File '{claimed.Key}' is claimed by more than one file of the backup set. The WITH MOVE clause can be used to relocate one or more files.")
                    ' An existing database of that name is replaced without WITH REPLACE, where
                    ' SQL Server can refuse (3154).
                    Dim existing = Eng.FindDatabase(name)
                    If existing IsNot Nothing Then
                        Detach(existing)
                        IO.File.Delete(Eng.DbPath(existing))
                    End If
                    IO.File.Copy(file, Eng.DbPath(If(existing, name)))
                    Threading.Interlocked.Increment(Eng.Generation)
                    RefreshDatabasesView()
                    Sink.Message("RESTORE DATABASE successfully processed.")
                Case Else : Throw Translator.Unsupported("RESTORE " & r.Kind.ToString())
            End Select
        End Sub

        Private Function SpaceUsed(args As List(Of ProcArg)) As Integer
            Dim kb = Function(bytes As Long) (bytes \ 1024).ToString() & " KB"
            Dim size = New FileInfo(Eng.DbPath(Db)).Length
            If args.Count = 0 OrElse args(0).Value Is DBNull.Value Then
                Sink.ResultSet({New ResultColumn With {.Name = "database_name", .SqlType = "nvarchar(128)"}, New ResultColumn With {.Name = "database_size", .SqlType = "varchar(18)"},
                                New ResultColumn With {.Name = "unallocated space", .SqlType = "varchar(18)"}}, {New Object() {Db, (size / 1048576.0).ToString("0.00", Globalization.CultureInfo.InvariantCulture) & " MB", "0.00 MB"}})
                Sink.ResultSet({"reserved", "data", "index_size", "unused"}.Select(Function(n) New ResultColumn With {.Name = n, .SqlType = "varchar(18)"}).ToList(),
                               {New Object() {kb(size), kb(size), "0 KB", "0 KB"}})
                Return 0
            End If
            ' Sizes are estimated from the row count, not from pages as in SQL Server.
            ' "[dbo].[Orders]" becomes "Orders"; with 50 rows, data is 5000 bytes, giving "4 KB",
            ' and reserved is 13192, giving "12 KB".
            Dim name = ToText(args(0).Value).Replace("[", "").Replace("]", "").Split("."c).Last()
            If Not ObjectExists(name, "'U'") Then Throw New SqlServerError(15009, $"The object '{name}' does not exist in database '{Db}' or is invalid for this operation.")
            Dim count = CLng(Scalar("SELECT count(*) FROM " & Qualified("main", name)))
            Sink.ResultSet({"name", "rows", "reserved", "data", "index_size", "unused"}.Select(Function(n) New ResultColumn With {.Name = n, .SqlType = If(n = "name", "nvarchar(128)", "varchar(18)")}).ToList(),
                           {New Object() {name, count.ToString(), kb(count * 100 + 8192), kb(count * 100), "0 KB", "0 KB"}})
            Return 0
        End Function
    End Class

End Namespace
