' Stand-in for Microsoft SQL Server (not the real product): runs T-SQL batches statement by statement.

Namespace SqlServerStandIn

    Partial Friend Class Session

        Private ReadOnly tableVariables As New List(Of String)
        Private ReadOnly identityInsert As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        Private Shared ReadOnly parsed As New Dictionary(Of String, TSqlScript)

        Friend Shared Function Parse(sql As String) As TSqlScript
            SyncLock parsed
                Dim s As TSqlScript = Nothing
                If parsed.TryGetValue(sql, s) Then Return s
            End SyncLock
            Dim errors As IList(Of ParseError) = Nothing
            Dim script = CType(New TSql150Parser(True).Parse(New StringReader(sql), errors), TSqlScript)
            ' Every parse error is reported here as number 102 with state 15, whereas SQL Server
            ' reports different error numbers depending on the kind of syntax error (for example
            ' 156 for an incorrect keyword).
            If errors.Count > 0 Then Throw New SqlServerError(102, errors(0).Message, 15)
            ' GO is a client's batch separator, not T-SQL: SQL Server refuses it inside a batch.
            If script.Batches.Count > 1 Then Throw New SqlServerError(102, "Incorrect syntax near 'GO'.", 15)
            SyncLock parsed
                If parsed.Count > 500 Then parsed.Clear()
                parsed(sql) = script
            End SyncLock
            Return script
        End Function

        Friend Sub RunBatchText(sql As String)
            For Each batch In Parse(sql).Batches
                If ExecList(batch.Statements) = Flow.Return Then Exit For
            Next
        End Sub

        Private Function ExecList(list As IEnumerable(Of TSqlStatement)) As Flow
            For Each st In list
                Dim f = Exec(st)
                If f <> Flow.Normal Then Return f
            Next
            Return Flow.Normal
        End Function

        Private Sub Done(count As Long?)
            Sink.StatementDone(If(NoCount, Nothing, count))
        End Sub

        Friend Function GetVar(name As String) As Variable
            Dim v As Variable = Nothing
            If Not Vars.TryGetValue(name, v) Then Throw New SqlServerError(137, $"Must declare the scalar variable ""{name}"".", 15)
            Return v
        End Function

        Friend Function GlobalVariable(name As String) As Object
            Select Case name.ToUpperInvariant()
                Case "@@IDENTITY" : Return LastIdentity
                Case "@@ROWCOUNT" : Return RowCount
                Case "@@ERROR" : Return LastError
                Case "@@TRANCOUNT" : Return TranCount
                ' @@SPID is always 51 in this stub, whereas SQL Server returns the ID of the
                ' current session, which differs between connections.
                Case "@@SPID" : Return 51
                ' @@VERSION is a fixed text here, whereas SQL Server returns its actual version,
                ' edition and operating system details.
                Case "@@VERSION" : Return "Stand-in for Microsoft SQL Server (T-SQL on SQLite) - not the real product"
                ' Both names return the same fixed text here, whereas SQL Server returns the
                ' configured server name and the instance's service name.
                Case "@@SERVERNAME", "@@SERVICENAME" : Return "STANDIN"
            End Select
            ' Any other @@ function throws here, whereas SQL Server supports more of them, such as
            ' @@FETCH_STATUS and @@DATEFIRST.
            Throw Translator.Unsupported(name)
        End Function

        ''' <summary>Evaluates an expression; returns its .NET value as type t (or as inferred).</summary>
        Friend Function Eval(e As ScalarExpression, Optional t As String = Nothing) As Object
            Dim tr As New Translator(Me)
            Dim v = Scalar("SELECT " & tr.Expr(e), tr.Params)
            t = If(t, tr.TypeOfExpr(e))
            Return If(t Is Nothing, v, Conv(If(IsDate(t) AndAlso TypeOf v Is String, ParseDate(CStr(v), 121), v), t))
        End Function

        Private Function IsTrue(b As BooleanExpression) As Boolean
            Dim tr As New Translator(Me)
            Return CLng(Scalar("SELECT CASE WHEN " & tr.Bool(b) & " THEN 1 ELSE 0 END", tr.Params)) = 1
        End Function

        Private Sub SetVar(name As String, value As Object)
            Dim v = GetVar(name)
            v.Value = If(v.SqlType Is Nothing, value, Conv(If(IsDate(v.SqlType) AndAlso TypeOf value Is String, ParseDate(CStr(value), 121), value), v.SqlType))
        End Sub

        Private Function Exec(st As TSqlStatement) As Flow
            Select Case True
                Case TypeOf st Is DataModificationStatement AndAlso FmtOnly : Done(Nothing)
                Case TypeOf st Is SelectStatement : DoSelect(CType(st, SelectStatement))
                Case TypeOf st Is InsertStatement : DoInsert(CType(st, InsertStatement))
                Case TypeOf st Is UpdateStatement : DoUpdate(CType(st, UpdateStatement).UpdateSpecification, CType(st, UpdateStatement).WithCtesAndXmlNamespaces)
                Case TypeOf st Is DeleteStatement : DoDelete(CType(st, DeleteStatement).DeleteSpecification, CType(st, DeleteStatement).WithCtesAndXmlNamespaces)
                Case TypeOf st Is MergeStatement : DoMerge(CType(st, MergeStatement).MergeSpecification)
                Case TypeOf st Is DeclareVariableStatement
                    For Each d In CType(st, DeclareVariableStatement).Declarations
                        Dim t = Translator.TypeName(d.DataType)
                        Vars(d.VariableName.Value) = New Variable With {.SqlType = t, .Value = If(d.Value Is Nothing, DBNull.Value, Eval(d.Value, t))}
                    Next
                Case TypeOf st Is DeclareTableVariableStatement
                    Dim body = CType(st, DeclareTableVariableStatement).Body
                    Vars(body.VariableName.Value) = New Variable With {.Table = NewTableVariable(body.VariableName.Value, body.Definition)}
                Case TypeOf st Is SetVariableStatement
                    Dim s = CType(st, SetVariableStatement)
                    If s.Expression Is Nothing Then Throw Translator.Unsupported(st)
                    Dim value = Eval(s.Expression)
                    If s.AssignmentKind <> AssignmentKind.Equals Then
                        Dim cur = GetVar(s.Variable.Name).Value
                        value = Scalar("SELECT " & AssignSql(s.AssignmentKind, "@a", "@b"), New Dictionary(Of String, Object) From {{"@a", cur}, {"@b", value}})
                    End If
                    SetVar(s.Variable.Name, value)
                Case TypeOf st Is IfStatement
                    Dim s = CType(st, IfStatement)
                    If IsTrue(s.Predicate) Then Return Exec(s.ThenStatement)
                    If s.ElseStatement IsNot Nothing Then Return Exec(s.ElseStatement)
                Case TypeOf st Is WhileStatement
                    Dim s = CType(st, WhileStatement)
                    While IsTrue(s.Predicate)
                        Dim f = Exec(s.Statement)
                        If f = Flow.Break Then Exit While
                        If f = Flow.Return Then Return f
                    End While
                Case TypeOf st Is BeginEndBlockStatement : Return ExecList(CType(st, BeginEndBlockStatement).StatementList.Statements)
                Case TypeOf st Is BreakStatement : Return Flow.Break
                Case TypeOf st Is ContinueStatement : Return Flow.Continue
                Case TypeOf st Is ReturnStatement
                    Dim e = CType(st, ReturnStatement).Expression
                    ReturnObject = If(e Is Nothing, DBNull.Value, Eval(e))
                    ReturnValue = 0
                    Integer.TryParse(ToText(ReturnObject), ReturnValue)
                    Return Flow.Return
                Case TypeOf st Is TryCatchStatement
                    Dim s = CType(st, TryCatchStatement)
                    Try
                        Return ExecList(s.TryStatements.Statements)
                    Catch ex As SqlServerError
                        Dim outer = CaughtError
                        CaughtError = ex
                        LastError = ex.Number
                        Try
                            Return ExecList(s.CatchStatements.Statements)
                        Finally
                            CaughtError = outer
                        End Try
                    End Try
                Case TypeOf st Is RaiseErrorStatement
                    Dim s = CType(st, RaiseErrorStatement)
                    Dim msg = Eval(s.FirstParameter)
                    ' A numeric message ID only gets the text "Error n" here, whereas SQL Server
                    ' takes the message text for that ID from sys.messages.
                    Dim text = If(TypeOf msg Is String, FormatMessage(CStr(msg), s.OptionalParameters.Select(Function(p) Eval(p)).ToList()), $"Error {msg}")
                    Dim severity = CInt(Eval(s.SecondParameter, "int"))
                    If severity <= 10 Then
                        Sink.Message(text)
                    Else
                        Throw New SqlServerError(If(TypeOf msg Is String, 50000, CInt(msg)), text, CByte(Math.Min(severity, 25)), CByte(Eval(s.ThirdParameter, "tinyint")))
                    End If
                Case TypeOf st Is ThrowStatement
                    Dim s = CType(st, ThrowStatement)
                    If s.ErrorNumber Is Nothing Then Throw If(CaughtError, New SqlServerError(10704, "To rethrow an error, a THROW statement must be used inside a CATCH block."))
                    Throw New SqlServerError(CInt(Eval(s.ErrorNumber, "int")), CStr(Eval(s.Message, "nvarchar(2048)")), 16, CByte(Eval(s.State, "tinyint")))
                Case TypeOf st Is PrintStatement : Sink.Message(ToText(Eval(CType(st, PrintStatement).Expression)))
                Case TypeOf st Is PredicateSetStatement
                    Dim s = CType(st, PredicateSetStatement)
                    If s.Options.HasFlag(SetOptions.NoCount) Then NoCount = s.IsOn
                    If s.Options.HasFlag(SetOptions.FmtOnly) Then FmtOnly = s.IsOn
                    If s.Options.HasFlag(SetOptions.NoBrowsetable) Then NoBrowseTable = s.IsOn
                Case TypeOf st Is SetIdentityInsertStatement
                    Dim s = CType(st, SetIdentityInsertStatement)
                    ' Any number of tables can have IDENTITY_INSERT on at once here, whereas SQL
                    ' Server allows it for only one table per session and raises an error when it
                    ' is set ON for a second table.
                    If s.IsOn Then identityInsert.Add(Translator.ObjName(s.Table)) Else identityInsert.Remove(Translator.ObjName(s.Table))
                ' These SET options, ALTER DATABASE and security statements such as GRANT are
                ' accepted here but do nothing, whereas SQL Server applies them.
                Case st.GetType().Name.StartsWith("Set"), TypeOf st Is AlterDatabaseStatement, TypeOf st Is SecurityStatement
                    Return Flow.Normal
                Case TypeOf st Is CreateSchemaStatement : CreateSchema(CType(st, CreateSchemaStatement).Name.Value)
                Case TypeOf st Is BeginTransactionStatement : BeginTransaction()
                Case TypeOf st Is CommitTransactionStatement : CommitTransaction()
                Case TypeOf st Is SaveTransactionStatement
                    If TranCount = 0 Then Throw New SqlServerError(628, "Cannot issue SAVE TRANSACTION when there is no active transaction.")
                    Dim name = DbName(CType(st, SaveTransactionStatement).Name)
                    Run("SAVEPOINT " & Q(name))
                    savepoints.Add(name)
                Case TypeOf st Is RollbackTransactionStatement
                    Dim n = CType(st, RollbackTransactionStatement).Name
                    Dim name = If(n Is Nothing, Nothing, DbName(n))
                    If name IsNot Nothing AndAlso savepoints.Contains(name) Then
                        Run("ROLLBACK TO " & Q(name))
                        savepoints.RemoveRange(savepoints.LastIndexOf(name) + 1, savepoints.Count - savepoints.LastIndexOf(name) - 1)
                    Else
                        RollbackTransaction()
                    End If
                Case TypeOf st Is UseStatement : UseDatabase(CType(st, UseStatement).DatabaseName.Value, 911)
                Case TypeOf st Is ExecuteStatement : DoExecute(CType(st, ExecuteStatement).ExecuteSpecification)
                Case Else
                    ExecDdl(st)
                    Done(Nothing)
            End Select
            LastError = 0
            Return Flow.Normal
        End Function

        Friend ReturnObject As Object = DBNull.Value
        Private FmtOnly As Boolean
        Private ReadOnly savepoints As New List(Of String)

        Private Shared Function AssignSql(kind As AssignmentKind, target As String, value As String) As String
            Select Case kind
                Case AssignmentKind.AddEquals : Return "tsql('add', " & target & ", " & value & ")"
                Case AssignmentKind.SubtractEquals : Return "(" & target & " - " & value & ")"
                Case AssignmentKind.MultiplyEquals : Return "(" & target & " * " & value & ")"
                Case AssignmentKind.DivideEquals : Return "tsql('div', " & target & ", " & value & ")"
            End Select
            Return value
        End Function

        Private Shared Function FormatMessage(msg As String, args As List(Of Object)) As String
            Dim i = 0
            ' Each placeholder is replaced with the argument's plain text, so width, precision and
            ' flags such as in %5d or %-10s have no effect here, whereas SQL Server pads and
            ' truncates by them.
            Return Text.RegularExpressions.Regex.Replace(msg, "%[-+ #0]*\d*(\.\d+)?(h|l|I64)?[sdiuxXo]", Function(m)
                                                                                                     i += 1
                                                                                                     Return If(i <= args.Count, ToText(args(i - 1)), m.Value)
                                                                                                 End Function)
        End Function

        ' ---- SELECT ----

        Private Sub DoSelect(s As SelectStatement)
            Dim tr As New Translator(Me)
            Dim spec = TryCast(s.QueryExpression, QuerySpecification)
            If spec IsNot Nothing AndAlso spec.SelectElements.Any(Function(e) TypeOf e Is SelectSetVariable) Then
                Dim rows = Query(tr.SelectSql(s), tr.Params)
                If rows.Count > 0 Then
                    For i = 0 To spec.SelectElements.Count - 1
                        Dim sv = CType(spec.SelectElements(i), SelectSetVariable)
                        Dim value = rows.Last()(i)
                        If sv.AssignmentKind <> AssignmentKind.Equals Then
                            value = Scalar("SELECT " & AssignSql(sv.AssignmentKind, "@a", "@b"), New Dictionary(Of String, Object) From {{"@a", GetVar(sv.Variable.Name).Value}, {"@b", value}})
                        End If
                        SetVar(sv.Variable.Name, value)
                    Next
                End If
                RowCount = rows.Count
                Done(rows.Count)
                Return
            End If
            Dim cols As List(Of ResultColumn) = Nothing
            Dim result = RunQuery(tr, tr.SelectSql(s), tr.ResultTypes(s.QueryExpression), cols)
            RowCount = result.Count
            If s.Into IsNot Nothing Then
                CreateTableFrom(s.Into, cols, result)
                Done(result.Count)
                Return
            End If
            If FmtOnly Then result.Clear()
            Sink.ResultSet(cols, result)
            Done(result.Count)
        End Sub

        ''' <summary>Runs a translated query; returns its rows as .NET values and its columns typed as SQL Server types them.</summary>
        Friend Function RunQuery(tr As Translator, sql As String, inferred As List(Of String), ByRef cols As List(Of ResultColumn)) As List(Of Object())
            cols = New List(Of ResultColumn)
            Dim rows = Query(sql, tr.Params, cols)
            For i = 0 To cols.Count - 1
                Dim t = Canonical(cols(i).SqlType)
                If t Is Nothing AndAlso inferred IsNot Nothing AndAlso i < inferred.Count Then t = inferred(i)
                Dim k = i
                If t Is Nothing Then t = TypeOfValues(rows.Select(Function(r) r(k)))
                cols(i).SqlType = t
                For Each r In rows
                    r(i) = ToClr(r(i), t)
                Next
            Next
            Return rows
        End Function

        ' ---- INSERT / UPDATE / DELETE ----

        ''' <summary>A DML target: its SQLite name and schema, and its columns.</summary>
        Private Function Target(t As TableReference, ByRef db As String) As String
            Dim v = TryCast(t, VariableTableReference)
            If v IsNot Nothing Then
                db = "temp"
                Dim tv = GetVar(v.Variable.Name)
                If tv.Table Is Nothing Then Throw New SqlServerError(1087, $"Must declare the table variable ""{v.Variable.Name}"".")
                Return tv.Table
            End If
            Dim n = TryCast(t, NamedTableReference)
            If n Is Nothing Then Throw Translator.Unsupported(t)
            db = New Translator(Me).DbOf(n.SchemaObject)
            Return Translator.ObjName(n.SchemaObject)
        End Function

        ''' <summary>A table's name qualified by its SQLite schema, so that attached databases never answer for it.</summary>
        Friend Shared Function Qualified(db As String, name As String) As String
            Return If(db = "temp" OrElse name.StartsWith("#") OrElse name.StartsWith("@"), "temp", Q(db)) & "." & Q(name)
        End Function

        Private Sub DoInsert(st As InsertStatement)
            Dim ins = st.InsertSpecification
            Dim db As String = Nothing
            Dim name = Target(ins.Target, db)
            Dim cols = Columns(name, db)
            If cols.Count = 0 Then Throw New SqlServerError(208, $"Invalid object name '{name}'.")
            Dim tr As New Translator(Me)
            Dim names = If(ins.Columns.Count > 0, ins.Columns.Select(Function(c) c.MultiPartIdentifier.Identifiers.Last().Value).ToList(),
                           cols.Where(Function(c) Not c.Identity).Select(Function(c) c.Name).ToList())
            Dim ident = cols.FirstOrDefault(Function(c) c.Identity)
            If ident IsNot Nothing AndAlso names.Contains(ident.Name, StringComparer.OrdinalIgnoreCase) AndAlso Not identityInsert.Contains(name) Then
                Throw New SqlServerError(544, $"Cannot insert explicit value for identity column in table '{name}' when IDENTITY_INSERT is set to OFF.")
            End If
            Dim types = names.Select(Function(n)
                                         Dim c = cols.FirstOrDefault(Function(x) x.Name.Equals(n, StringComparison.OrdinalIgnoreCase))
                                         If c Is Nothing Then Throw New SqlServerError(207, $"Invalid column name '{n}'.")
                                         Return c.SqlType
                                     End Function).ToList()
            Dim source As String
            Select Case True
                Case TypeOf ins.InsertSource Is ValuesInsertSource
                    Dim v = CType(ins.InsertSource, ValuesInsertSource)
                    If v.IsDefaultValues Then
                        source = "DEFAULT VALUES"
                    Else
                        source = "VALUES " & String.Join(", ", v.RowValues.Select(Function(r)
                                                                                       If r.ColumnValues.Count <> names.Count Then Throw New SqlServerError(213, "Column name or number of supplied values does not match table definition.")
                                                                                       Return "(" & String.Join(", ", r.ColumnValues.Select(Function(e, i) Store(If(TypeOf e Is DefaultLiteral, If(cols.First(Function(c) c.Name.Equals(names(i), StringComparison.OrdinalIgnoreCase)).DefaultSql, "NULL"), tr.Expr(e)), types(i)))) & ")"
                                                                                   End Function))
                    End If
                Case TypeOf ins.InsertSource Is SelectInsertSource
                    Dim ctes = tr.WithSql(st.WithCtesAndXmlNamespaces)
                    Dim query = tr.QuerySql(CType(ins.InsertSource, SelectInsertSource).Select)
                    Dim aliases = names.Select(Function(n, i) "c" & i).ToList()
                    source = ctes & "SELECT " & String.Join(", ", aliases.Select(Function(a, i) Store(Q(a), types(i)))) &
                        " FROM " & Derived(query, aliases)
                Case TypeOf ins.InsertSource Is ExecuteInsertSource
                    Dim capture As New CaptureSink
                    Dim saved = Sink
                    Sink = capture
                    Try
                        DoExecute(CType(ins.InsertSource, ExecuteInsertSource).Execute)
                    Finally
                        Sink = saved
                    End Try
                    Dim rows = capture.Rows
                    If rows.Count = 0 Then
                        Done(0)
                        Return
                    End If
                    source = "VALUES " & String.Join(", ", rows.Select(Function(r) "(" & String.Join(", ", r.Select(Function(x, i) Store(tr.Param(x), types(i)))) & ")"))
                Case Else : Throw Translator.Unsupported(ins.InsertSource)
            End Select
            Dim sql = "INSERT INTO " & Qualified(db, name) & If(names.Count > 0 AndAlso Not source.StartsWith("DEFAULT"), " (" & String.Join(", ", names.Select(AddressOf Q)) & ") ", " ") & source
            Dim before = TriggerSnapshot(name, db, "insert")
            Dim count = RunDml(tr, sql, ins.OutputClause, cols)
            If ident IsNot Nothing AndAlso count > 0 Then
                LastIdentity = CDec(CLng(Scalar("SELECT last_insert_rowid()")))
                ScopeIdentity = LastIdentity
            End If
            FireTriggers(name, "insert", before, Nothing)
            RowCount = count
            Done(count)
        End Sub

        Private Shared Function Derived(q As String, aliases As List(Of String)) As String
            Return "(WITH ""__d""(" & String.Join(", ", aliases) & ") AS (" & q & ") SELECT * FROM ""__d"") AS __src"
        End Function

        ''' <summary>A value going into a column: converted to the column's type as SQL Server would, strictly.</summary>
        Private Shared Function Store(sql As String, t As String) As String
            If sql = "DEFAULT" OrElse t Is Nothing Then Return sql
            Return "tsql('cv', " & sql & ", " & Lit(t) & ", 0, 1)"
        End Function

        ''' <summary>Runs INSERT/UPDATE/DELETE, with OUTPUT as RETURNING (its rows go to the sink).</summary>
        Private Function RunDml(tr As Translator, sql As String, output As OutputClause, cols As List(Of ColumnInfo)) As Integer
            If output Is Nothing Then Return Run(sql, tr.Params)
            tr.OutputMode = True
            sql &= " RETURNING " & String.Join(", ", output.SelectColumns.Select(AddressOf tr.ElementSql))
            Dim types = output.SelectColumns.Select(Function(e)
                                                        Dim c = TryCast(TryCast(e, SelectScalarExpression)?.Expression, ColumnReferenceExpression)
                                                        Dim n = c?.MultiPartIdentifier?.Identifiers.Last().Value
                                                        Return cols.FirstOrDefault(Function(x) x.Name.Equals(n, StringComparison.OrdinalIgnoreCase))?.SqlType
                                                    End Function).ToList()
            If output.SelectColumns.Any(Function(e) TypeOf e Is SelectStarExpression) Then types = cols.Select(Function(c) c.SqlType).ToList()
            Dim rc As List(Of ResultColumn) = Nothing
            Dim rows = RunQuery(tr, sql, types, rc)
            Sink.ResultSet(rc, rows)
            Return rows.Count
        End Function

        ''' <summary>For UPDATE/DELETE with FROM: the table reference the target names (by alias, or by name when not aliased), or Nothing.</summary>
        Private Shared Function FindInFrom(refs As IEnumerable(Of TableReference), written As String) As TableReference
            For Each t In refs
                Dim found As TableReference = Nothing
                Select Case True
                    Case TypeOf t Is JoinTableReference
                        Dim j = CType(t, JoinTableReference)
                        found = FindInFrom({j.FirstTableReference, j.SecondTableReference}, written)
                    Case TypeOf t Is JoinParenthesisTableReference : found = FindInFrom({CType(t, JoinParenthesisTableReference).Join}, written)
                    Case TypeOf t Is NamedTableReference
                        Dim n = CType(t, NamedTableReference)
                        If written.Equals(If(n.Alias?.Value, n.SchemaObject.BaseIdentifier.Value), StringComparison.OrdinalIgnoreCase) Then found = t
                    Case TypeOf t Is VariableTableReference
                        If written.Equals(CType(t, VariableTableReference).Alias?.Value, StringComparison.OrdinalIgnoreCase) Then found = t
                End Select
                If found IsNot Nothing Then Return found
            Next
            Return Nothing
        End Function

        ''' <summary>How an UPDATE/DELETE target is written (a name, or an alias from its FROM clause).</summary>
        Private Shared Function Written(targetRef As TableReference, name As String) As String
            Return If(TryCast(targetRef, NamedTableReference)?.SchemaObject.BaseIdentifier.Value, name)
        End Function

        ''' <summary>The real table behind an UPDATE/DELETE target that may be an alias from its FROM clause.</summary>
        Private Function ResolveTarget(targetRef As TableReference, from As FromClause, ByRef db As String) As String
            Dim n = TryCast(targetRef, NamedTableReference)
            If from IsNot Nothing AndAlso n IsNot Nothing AndAlso n.SchemaObject.SchemaIdentifier Is Nothing Then
                Dim real = FindInFrom(from.TableReferences, n.SchemaObject.BaseIdentifier.Value)
                If real IsNot Nothing Then Return Target(real, db)
            End If
            Return Target(targetRef, db)
        End Function

        ''' <summary>SELECT of the target rows' rowids (plus extra expressions), from the statement's FROM/WHERE/TOP.</summary>
        Private Function RowSelect(tr As Translator, targetRef As TableReference, name As String, db As String, from As FromClause, where As WhereClause, top As TopRowFilter, extra As IEnumerable(Of String)) As String
            Dim fromSql As String
            If from Is Nothing Then
                fromSql = tr.TableRef(targetRef)
            Else
                fromSql = String.Join(", ", from.TableReferences.Select(AddressOf tr.TableRef))
                If FindInFrom(from.TableReferences, Written(targetRef, name)) Is Nothing Then fromSql &= ", " & tr.TableRef(targetRef)
            End If
            Dim sql = "SELECT " & Q(Written(targetRef, name)) & ".rowid AS __rid" & String.Concat(extra.Select(Function(x, i) ", " & x & " AS __v" & i)) & " FROM " & fromSql
            If where IsNot Nothing Then
                If where.SearchCondition Is Nothing Then Throw Translator.Unsupported("WHERE CURRENT OF")
                sql &= " WHERE " & tr.Bool(where.SearchCondition)
            End If
            If top IsNot Nothing Then sql &= " LIMIT " & tr.Expr(top.Expression)
            Return sql
        End Function

        Private Sub DoUpdate(u As UpdateSpecification, w As WithCtesAndXmlNamespaces)
            Dim db As String = Nothing
            Dim name = ResolveTarget(u.Target, u.FromClause, db)
            Dim cols = Columns(name, db)
            Dim tr As New Translator(Me)
            Dim sets As New List(Of String), values As New List(Of String)
            Dim ctes = tr.WithSql(w)
            For Each sc In u.SetClauses
                Dim a = TryCast(sc, AssignmentSetClause)
                If a Is Nothing OrElse a.Column Is Nothing Then Throw Translator.Unsupported(sc)
                Dim col = a.Column.MultiPartIdentifier.Identifiers.Last().Value
                Dim info = cols.FirstOrDefault(Function(c) c.Name.Equals(col, StringComparison.OrdinalIgnoreCase))
                If info Is Nothing Then Throw New SqlServerError(207, $"Invalid column name '{col}'.")
                sets.Add(Q(info.Name))
                values.Add(Store(AssignSql(a.AssignmentKind, Q(info.Name), "(" & tr.Expr(a.NewValue) & ")"), info.SqlType))
            Next
            Dim rows = RowSelect(tr, u.Target, name, db, u.FromClause, u.WhereClause, u.TopRowFilter, values)
            Dim sql = ctes & "UPDATE " & Qualified(db, name) & " SET " & String.Join(", ", sets.Select(Function(s, i) s & " = __s.__v" & i)) &
                " FROM (" & rows & ") AS __s WHERE " & Qualified(db, name) & ".rowid = __s.__rid"
            Dim before = TriggerSnapshot(name, db, "update", ctes & rows, tr.Params)
            Dim count = RunDml(tr, sql, u.OutputClause, cols)
            FireTriggers(name, "update", before, tr.Params)
            RowCount = count
            Done(count)
        End Sub

        Private Sub DoDelete(d As DeleteSpecification, w As WithCtesAndXmlNamespaces)
            Dim db As String = Nothing
            Dim name = ResolveTarget(d.Target, d.FromClause, db)
            Dim tr As New Translator(Me)
            Dim ctes = tr.WithSql(w)
            Dim rows = ctes & "SELECT __rid FROM (" & RowSelect(tr, d.Target, name, db, d.FromClause, d.WhereClause, d.TopRowFilter, {}) & ")"
            Dim before = TriggerSnapshot(name, db, "delete", rows, tr.Params)
            Dim count = RunDml(tr, "DELETE FROM " & Qualified(db, name) & " WHERE rowid IN (" & rows & ")", d.OutputClause, Columns(name, db))
            FireTriggers(name, "delete", before, tr.Params)
            RowCount = count
            Done(count)
        End Sub

        Private Sub DoMerge(m As MergeSpecification)
            ' SQL Server allows an OUTPUT clause on MERGE, but this stub refuses it.
            If m.OutputClause IsNot Nothing Then Throw Translator.Unsupported("MERGE with OUTPUT")
            Dim db As String = Nothing
            Dim name = Target(m.Target, db)
            Dim cols = Columns(name, db)
            Dim tr As New Translator(Me)
            Dim aliasName = Q(If(m.TableAlias?.Value, If(TryCast(m.Target, NamedTableReference)?.Alias?.Value, name)))
            Dim targetSql = tr.TableRef(m.Target) & If(m.TableAlias IsNot Nothing, " AS " & aliasName, "")
            Dim sourceSql = tr.TableRef(m.TableReference)
            Dim cond = tr.Bool(m.SearchCondition)
            Dim table = Qualified(db, name)
            Dim total = 0
            ' Each WHEN clause runs here as its own DELETE, UPDATE or INSERT against the table as
            ' the earlier clauses left it, whereas SQL Server matches source and target rows once
            ' for the whole MERGE.
            For Each kind In {MergeCondition.NotMatchedBySource, MergeCondition.Matched, MergeCondition.NotMatched, MergeCondition.NotMatchedByTarget}
                For Each a In m.ActionClauses.Where(Function(x) x.Condition = kind)
                    Dim extra = If(a.SearchCondition Is Nothing, "", " AND " & tr.Bool(a.SearchCondition))
                    Dim matchedRows = If(kind = MergeCondition.NotMatchedBySource,
                        "SELECT " & aliasName & ".rowid AS __rid{0} FROM " & targetSql & " WHERE NOT EXISTS (SELECT 1 FROM " & sourceSql & " WHERE " & cond & ")" & extra,
                        "SELECT " & aliasName & ".rowid AS __rid{0} FROM " & targetSql & " INNER JOIN " & sourceSql & " ON " & cond & extra)
                    Select Case True
                        Case TypeOf a.Action Is DeleteMergeAction
                            total += Run("DELETE FROM " & table & " WHERE rowid IN (" & matchedRows.Replace("{0}", "") & ")", tr.Params)
                        Case TypeOf a.Action Is UpdateMergeAction
                            Dim sets = CType(a.Action, UpdateMergeAction).SetClauses.Cast(Of AssignmentSetClause)().ToList()
                            Dim colNames = sets.Select(Function(s) s.Column.MultiPartIdentifier.Identifiers.Last().Value).ToList()
                            Dim vals = sets.Select(Function(s, i) Store(AssignSql(s.AssignmentKind, aliasName & "." & Q(colNames(i)), "(" & tr.Expr(s.NewValue) & ")"),
                                                                      cols.FirstOrDefault(Function(c) c.Name.Equals(colNames(i), StringComparison.OrdinalIgnoreCase))?.SqlType)).ToList()
                            Dim sel = matchedRows.Replace("{0}", String.Concat(vals.Select(Function(v, i) ", " & v & " AS __v" & i)))
                            total += Run("UPDATE " & table & " SET " & String.Join(", ", colNames.Select(Function(c, i) Q(c) & " = __s.__v" & i)) &
                                         " FROM (" & sel & ") AS __s WHERE " & table & ".rowid = __s.__rid", tr.Params)
                        Case TypeOf a.Action Is InsertMergeAction
                            Dim ia = CType(a.Action, InsertMergeAction)
                            Dim names = If(ia.Columns.Count > 0, ia.Columns.Select(Function(c) c.MultiPartIdentifier.Identifiers.Last().Value).ToList(),
                                           cols.Where(Function(c) Not c.Identity).Select(Function(c) c.Name).ToList())
                            Dim row = ia.Source.RowValues(0).ColumnValues
                            Dim vals = row.Select(Function(e, i) Store(tr.Expr(e), cols.FirstOrDefault(Function(c) c.Name.Equals(names(i), StringComparison.OrdinalIgnoreCase))?.SqlType))
                            total += Run("INSERT INTO " & table & " (" & String.Join(", ", names.Select(AddressOf Q)) & ") SELECT " & String.Join(", ", vals) &
                                         " FROM " & sourceSql & " WHERE NOT EXISTS (SELECT 1 FROM " & targetSql & " WHERE " & cond & ")" & extra, tr.Params)
                            If cols.Any(Function(c) c.Identity) Then
                                LastIdentity = CDec(CLng(Scalar("SELECT last_insert_rowid()")))
                                ScopeIdentity = LastIdentity
                            End If
                    End Select
                Next
            Next
            RowCount = total
            Done(total)
        End Sub

        ' ---- EXEC, procedures and functions ----

        Private Sub DoExecute(spec As ExecuteSpecification)
            Dim strings = TryCast(spec.ExecutableEntity, ExecutableStringList)
            If strings IsNot Nothing Then
                Dim sql = String.Concat(strings.Strings.Select(Function(s) ToText(Eval(s))))
                Dim saved = Vars
                Vars = New Dictionary(Of String, Variable)(StringComparer.OrdinalIgnoreCase)
                Try
                    RunBatchText(sql)
                Finally
                    Vars = saved
                End Try
                Return
            End If
            Dim pr = CType(spec.ExecutableEntity, ExecutableProcedureReference)
            Dim name As String
            If pr.ProcedureReference.ProcedureVariable IsNot Nothing Then
                name = CStr(GetVar(pr.ProcedureReference.ProcedureVariable.Name).Value)
            Else
                Dim n = pr.ProcedureReference.ProcedureReference.Name
                name = If(n.DatabaseIdentifier Is Nothing, "", n.DatabaseIdentifier.Value & ".") & Translator.ObjName(n)
            End If
            Dim args = pr.Parameters.Select(Function(p) New ProcArg With {
                .Name = If(p.Variable?.Name, ""), .IsOutput = p.IsOutput,
                .Value = If(TypeOf p.ParameterValue Is DefaultLiteral, Nothing, If(TypeOf p.ParameterValue Is IdentifierLiteral, CType(p.ParameterValue, Literal).Value, Eval(p.ParameterValue)))}).ToList()
            Dim rc = CallProcedure(name, args)
            For i = 0 To args.Count - 1
                If args(i).IsOutput AndAlso TypeOf pr.Parameters(i).ParameterValue Is VariableReference Then SetVar(CType(pr.Parameters(i).ParameterValue, VariableReference).Name, args(i).Value)
            Next
            If spec.Variable IsNot Nothing Then SetVar(spec.Variable.Name, rc)
        End Sub

        ''' <summary>A stored procedure's definition parsed, or Nothing.</summary>
        Private Function Definition(name As String, types As String) As TSqlStatement
            Dim text = Scalar("SELECT definition FROM main.__objects WHERE name = @n AND type IN (" & types & ")", New Dictionary(Of String, Object) From {{"@n", name}})
            If text Is DBNull.Value Then Return Nothing
            Return Parse(CStr(text)).Batches(0).Statements(0)
        End Function

        Friend Function CallProcedure(name As String, args As List(Of ProcArg)) As Integer
            Dim parts = name.Replace("[", "").Replace("]", "").Split("."c)
            Dim baseName = If(parts.Length >= 2 AndAlso Not parts(parts.Length - 2).Equals("dbo", StringComparison.OrdinalIgnoreCase) AndAlso parts(parts.Length - 2) <> "",
                              parts(parts.Length - 2) & "." & parts.Last(), parts.Last())
            If parts.Length >= 3 AndAlso parts(0) <> "" AndAlso Not parts(0).Equals(Db, StringComparison.OrdinalIgnoreCase) Then
                Dim saved = Db
                UseDatabase(parts(0), 911)
                Try
                    Return CallProcedure(baseName, args)
                Finally
                    UseDatabase(saved, 911)
                End Try
            End If
            Select Case baseName.ToLowerInvariant()
                Case "sp_executesql" : Return ExecuteSql(args)
                Case "sp_spaceused" : Return SpaceUsed(args)
            End Select
            Dim body = TryCast(Definition(baseName, "'P'"), ProcedureStatementBody)
            If body Is Nothing Then Throw New SqlServerError(2812, $"Could not find stored procedure '{name}'.")
            Dim savedVars = Vars
            Dim savedNoCount = NoCount
            Vars = New Dictionary(Of String, Variable)(StringComparer.OrdinalIgnoreCase)
            ReturnValue = 0
            Try
                BindParameters(baseName, body.Parameters, args)
                If body.StatementList IsNot Nothing Then ExecList(body.StatementList.Statements)
                For Each a In args.Where(Function(x) x.IsOutput)
                    Dim p = MatchParameter(body.Parameters, args, a)
                    If p IsNot Nothing Then a.Value = Vars(p.VariableName.Value).Value
                Next
                Return ReturnValue
            Finally
                Vars = savedVars
                NoCount = savedNoCount
            End Try
        End Function

        Private Shared Function MatchParameter(ps As IList(Of ProcedureParameter), args As List(Of ProcArg), a As ProcArg) As ProcedureParameter
            If a.Name <> "" Then Return ps.FirstOrDefault(Function(p) p.VariableName.Value.Equals(a.Name, StringComparison.OrdinalIgnoreCase))
            Dim i = args.IndexOf(a)
            Return If(i < ps.Count, ps(i), Nothing)
        End Function

        Private Sub BindParameters(owner As String, ps As IList(Of ProcedureParameter), args As List(Of ProcArg))
            For Each a In args
                If MatchParameter(ps, args, a) Is Nothing Then
                    Throw New SqlServerError(8145, $"{a.Name} is not a parameter for procedure {owner}.")
                End If
            Next
            For Each p In ps
                Dim t = Translator.TypeName(p.DataType)
                Dim a = args.FirstOrDefault(Function(x) MatchParameter(ps, args, x) Is p)
                Dim value As Object
                If a IsNot Nothing AndAlso a.Value IsNot Nothing Then
                    value = Conv(a.Value, t)
                ElseIf p.Value IsNot Nothing Then
                    value = Eval(p.Value, t)
                ElseIf a IsNot Nothing AndAlso a.IsOutput Then
                    value = DBNull.Value
                Else
                    Throw New SqlServerError(201, $"Procedure or function '{owner}' expects parameter '{p.VariableName.Value}', which was not supplied.")
                End If
                Vars(p.VariableName.Value) = New Variable With {.SqlType = t, .Value = value}
            Next
        End Sub

        ''' <summary>sp_executesql @stmt, @params, @p1 = …: runs the statement with its parameters as variables.</summary>
        Private Function ExecuteSql(args As List(Of ProcArg)) As Integer
            Dim sql = ToText(args(0).Value)
            Dim declared As New List(Of ProcArg)
            If args.Count > 1 AndAlso args(1).Value IsNot DBNull.Value Then
                Dim depth = 0, start = 0
                Dim defs = ToText(args(1).Value) & ","
                For i = 0 To defs.Length - 1
                    If defs(i) = "("c Then depth += 1
                    If defs(i) = ")"c Then depth -= 1
                    If defs(i) = ","c AndAlso depth = 0 Then
                        Dim words = defs.Substring(start, i - start).Trim().Split({" "c, vbTab(0)}, 2, StringSplitOptions.RemoveEmptyEntries)
                        start = i + 1
                        If words.Length < 2 Then Continue For
                        Dim typ = words(1).Trim()
                        Dim output = Text.RegularExpressions.Regex.IsMatch(typ, "\s(OUT|OUTPUT)$", Text.RegularExpressions.RegexOptions.IgnoreCase)
                        If output Then typ = typ.Substring(0, typ.LastIndexOf(" "c)).Trim()
                        declared.Add(New ProcArg With {.Name = words(0), .SqlType = Canonical(typ), .IsOutput = output})
                    End If
                Next
            End If
            Dim savedVars = Vars
            Vars = New Dictionary(Of String, Variable)(StringComparer.OrdinalIgnoreCase)
            Try
                For i = 0 To declared.Count - 1
                    Dim d = declared(i)
                    Dim a = args.Skip(2).FirstOrDefault(Function(x) x.Name.Equals(d.Name, StringComparison.OrdinalIgnoreCase))
                    If a Is Nothing AndAlso i + 2 < args.Count AndAlso args(i + 2).Name = "" Then a = args(i + 2)
                    Vars(d.Name) = New Variable With {.SqlType = d.SqlType, .Value = If(a Is Nothing OrElse a.Value Is Nothing, DBNull.Value, Conv(a.Value, d.SqlType))}
                Next
                RunBatchText(sql)
                For i = 0 To declared.Count - 1
                    Dim d = declared(i)
                    Dim a = args.Skip(2).FirstOrDefault(Function(x) x.Name.Equals(d.Name, StringComparison.OrdinalIgnoreCase))
                    If a Is Nothing AndAlso i + 2 < args.Count Then a = args(i + 2)
                    If a IsNot Nothing AndAlso a.IsOutput Then a.Value = Vars(d.Name).Value
                Next
            Finally
                Vars = savedVars
            End Try
            Return 0
        End Function

        Private Function FunctionBody(name As String) As FunctionStatementBody
            Dim body = TryCast(Definition(name, "'FN','IF','TF'"), FunctionStatementBody)
            If body Is Nothing Then Throw New SqlServerError(4121, $"Cannot find either column ""dbo"" or the user-defined function or aggregate ""dbo.{name}"", or the name is ambiguous.")
            Return body
        End Function

        Friend Function FunctionReturnType(name As String) As String
            Dim r = TryCast(FunctionBody(name).ReturnType, ScalarFunctionReturnType)
            Return If(r Is Nothing, Nothing, Translator.TypeName(r.DataType))
        End Function

        ''' <summary>A scalar user function called from a query (through tsql('udf', …)): runs its body.</summary>
        Friend Function CallFunction(name As String, args() As Object) As Object
            Dim body = FunctionBody(name)
            Dim savedVars = Vars, savedRet = ReturnObject, savedSink = Sink
            Vars = New Dictionary(Of String, Variable)(StringComparer.OrdinalIgnoreCase)
            Sink = New CaptureSink
            Try
                BindParameters(name, body.Parameters, args.Select(Function(a) New ProcArg With {.Name = "", .Value = a}).ToList())
                ReturnObject = DBNull.Value
                ExecList(body.StatementList.Statements)
                Return Conv(ReturnObject, Translator.TypeName(CType(body.ReturnType, ScalarFunctionReturnType).DataType))
            Finally
                Vars = savedVars
                ReturnObject = savedRet
                Sink = savedSink
            End Try
        End Function

        ''' <summary>A table-valued function in FROM: an inline one as a subquery, a multi-statement one run into a temp table.</summary>
        Friend Function TableFunctionSql(name As String, params As IList(Of ScalarExpression), tr As Translator) As String
            Dim body = FunctionBody(name)
            Dim inline = TryCast(body.ReturnType, SelectFunctionReturnType)
            If inline IsNot Nothing Then
                Dim saved = tr.Substitutes
                tr.Substitutes = New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
                For i = 0 To body.Parameters.Count - 1
                    tr.Substitutes(body.Parameters(i).VariableName.Value) = If(i < params.Count, tr.Expr(params(i)), "NULL")
                Next
                Try
                    Return "(" & tr.SelectSql(inline.SelectStatement) & ")"
                Finally
                    tr.Substitutes = saved
                End Try
            End If
            Dim multi = CType(body.ReturnType, TableValuedFunctionReturnType).DeclareTableVariableBody
            Dim args = params.Select(Function(p) New ProcArg With {.Name = "", .Value = Eval(p)}).ToList()
            Dim savedVars = Vars, savedSink = Sink
            Vars = New Dictionary(Of String, Variable)(StringComparer.OrdinalIgnoreCase)
            Sink = New CaptureSink
            Try
                BindParameters(name, body.Parameters, args)
                Dim table = NewTableVariable(multi.VariableName.Value, multi.Definition)
                Vars(multi.VariableName.Value) = New Variable With {.Table = table}
                ExecList(body.StatementList.Statements)
                Return "(SELECT * FROM temp." & Q(table) & ")"
            Finally
                Vars = savedVars
                Sink = savedSink
            End Try
        End Function

        Private Function NewTableVariable(name As String, def As TableDefinition) As String
            Dim table = name & "#" & tableVariables.Count & "_" & Environment.TickCount
            CreateTable(table, def, True)
            tableVariables.Add(table)
            Return table
        End Function

        Private Sub DropTableVariables()
            For Each t In tableVariables
                Try
                    Run("DROP TABLE IF EXISTS temp." & Q(t))
                Catch ex As SqlServerError
                End Try
            Next
            tableVariables.Clear()
        End Sub

        ' ---- triggers (AFTER, with inserted/deleted as temp tables) ----

        ''' <summary>Set while a trigger runs: triggers don't fire from inside one (no nested or recursive triggers).</summary>
        Private inTrigger As Boolean

        Private Class Snapshot
            Public Triggers As List(Of TriggerStatementBody)
            Public MaxRowid As Long
        End Class

        ''' <summary>Before a DML statement on a table with triggers: keeps what the trigger will need (deleted rows, last rowid).</summary>
        Private Function TriggerSnapshot(name As String, db As String, action As String, Optional rowsSql As String = Nothing, Optional params As Dictionary(Of String, Object) = Nothing) As Snapshot
            If db <> "main" OrElse inTrigger Then Return Nothing
            Dim defs = Query("SELECT definition FROM main.__objects WHERE type = 'TR' AND parent = @t", New Dictionary(Of String, Object) From {{"@t", name}})
            Dim kind = If(action = "insert", TriggerActionType.Insert, If(action = "update", TriggerActionType.Update, TriggerActionType.Delete))
            Dim trig = defs.Select(Function(r) CType(Parse(CStr(r(0))).Batches(0).Statements(0), TriggerStatementBody)).
                Where(Function(t) t.TriggerActions.Any(Function(a) a.TriggerActionType = kind)).ToList()
            If trig.Count = 0 Then Return Nothing
            ' SQL Server runs an INSTEAD OF trigger in place of the statement, but here any such
            ' trigger for the action makes the statement fail.
            If trig.Any(Function(t) t.TriggerType = TriggerType.InsteadOf) Then Throw Translator.Unsupported("INSTEAD OF trigger")
            Dim snap As New Snapshot With {.Triggers = trig, .MaxRowid = CLng(Scalar("SELECT coalesce(max(rowid), 0) FROM " & Qualified("main", name)))}
            Run("DROP TABLE IF EXISTS temp.__affected")
            If rowsSql IsNot Nothing Then Run("CREATE TEMP TABLE __affected AS SELECT __rid FROM (" & rowsSql & ")", params)
            CopyRows("deleted", name, If(rowsSql Is Nothing, "0", "rowid IN (SELECT __rid FROM temp.__affected)"))
            Return snap
        End Function

        ''' <summary>A temp table (inserted, deleted) with the table's declared columns, holding the rows the condition picks.</summary>
        Private Sub CopyRows(temp As String, name As String, where As String)
            Dim defs = Columns(name, "main").Select(Function(c) Q(c.Name) & " " & c.SqlType.Replace("(max)", "(-1)"))
            Run($"DROP TABLE IF EXISTS temp.{temp}; CREATE TEMP TABLE {temp} ({String.Join(", ", defs)}); INSERT INTO temp.{temp} SELECT * FROM {Qualified("main", name)} WHERE {where}")
        End Sub

        Private Sub FireTriggers(name As String, action As String, snap As Snapshot, params As Dictionary(Of String, Object))
            If snap Is Nothing Then Return
            CopyRows("inserted", name, If(action = "insert", "rowid > " & snap.MaxRowid, If(action = "update", "rowid IN (SELECT __rid FROM temp.__affected)", "0")))
            Dim savedVars = Vars, savedCount = RowCount, savedNoCount = NoCount
            inTrigger = True
            Try
                For Each t In snap.Triggers
                    Vars = New Dictionary(Of String, Variable)(StringComparer.OrdinalIgnoreCase)
                    ExecList(t.StatementList.Statements)
                Next
            Finally
                Vars = savedVars
                RowCount = savedCount
                NoCount = savedNoCount
                inTrigger = False
                Run("DROP TABLE IF EXISTS temp.inserted; DROP TABLE IF EXISTS temp.deleted; DROP TABLE IF EXISTS temp.__affected")
            End Try
        End Sub
    End Class

    ''' <summary>Keeps the rows of the result sets a procedure returns (INSERT … EXEC).</summary>
    Friend Class CaptureSink
        Implements IResultSink
        Public ReadOnly Rows As New List(Of Object())
        Public Sub ResultSet(columns As IList(Of ResultColumn), rows As IEnumerable(Of Object())) Implements IResultSink.ResultSet
            Me.Rows.AddRange(rows)
        End Sub
        Public Sub StatementDone(rowCount As Long?) Implements IResultSink.StatementDone
        End Sub
        Public Sub Message(text As String) Implements IResultSink.Message
        End Sub
    End Class

End Namespace
