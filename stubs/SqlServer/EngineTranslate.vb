' Stand-in for Microsoft SQL Server (not the real product): translates T-SQL queries (ScriptDom AST) into SQLite SQL.

Namespace SqlServerStandIn

    Friend Class Translator
        Private ReadOnly S As Session
        ''' <summary>SQLite parameters the SQL uses: variables and values the engine knows.</summary>
        Friend ReadOnly Params As New Dictionary(Of String, Object)
        ''' <summary>Table aliases (and names) in the query → their columns' T-SQL types.</summary>
        Private ReadOnly Scope As New Dictionary(Of String, Dictionary(Of String, String))(StringComparer.OrdinalIgnoreCase)
        Private ReadOnly Ctes As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        ''' <summary>Parameters of an inline table-valued function → the SQL of their arguments.</summary>
        Friend Substitutes As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        ''' <summary>Inside OUTPUT: inserted.x / deleted.x become x (SQLite RETURNING).</summary>
        Friend OutputMode As Boolean

        Public Sub New(s As Session)
            Me.S = s
        End Sub

        Friend Shared Function Unsupported(what As Object) As SqlServerError
            Dim name = If(TypeOf what Is String, CStr(what), what.GetType().Name)
            Return New SqlServerError(40000, $"stand-in: {name} is not supported")
        End Function

        Friend Function Param(v As Object) As String
            Dim key = "@__k" & Params.Count
            Params(key) = v
            Return key
        End Function

        ' ---- names ----

        ''' <summary>A table's name in SQLite: dbo dropped, another schema kept as a prefix (PROC.X), temp tables as #x.</summary>
        Friend Shared Function ObjName(n As SchemaObjectName) As String
            Dim schema = n.SchemaIdentifier?.Value
            Dim b = n.BaseIdentifier.Value
            If String.IsNullOrEmpty(schema) OrElse schema.Equals("dbo", StringComparison.OrdinalIgnoreCase) OrElse b.StartsWith("#") Then Return b
            If schema.Equals("sys", StringComparison.OrdinalIgnoreCase) Then Return "sys." & b.ToLowerInvariant()
            If schema.Equals("INFORMATION_SCHEMA", StringComparison.OrdinalIgnoreCase) Then Return "INFORMATION_SCHEMA." & b.ToUpperInvariant()
            Return schema & "." & b
        End Function

        ''' <summary>The SQLite schema of a name's database ("main" when it's the current one).</summary>
        Friend Function DbOf(n As SchemaObjectName) As String
            Dim d = n.DatabaseIdentifier?.Value
            If String.IsNullOrEmpty(d) OrElse d.StartsWith("#") Then Return "main"
            If d.Equals("tempdb", StringComparison.OrdinalIgnoreCase) Then Return "temp"
            Return If(S.AttachedName(d), "main")
        End Function

        Friend Function TableSql(n As SchemaObjectName) As String
            Dim name = ObjName(n)
            Dim low = name.ToLowerInvariant()
            Dim server = low = "sys.databases" OrElse low = "sysdatabases"
            If server Then S.RefreshDatabasesView()
            Dim db = DbOf(n)
            Dim catalog = low.StartsWith("sys.") OrElse low.StartsWith("information_schema.") OrElse {"sysobjects", "syscolumns", "sysdatabases", "inserted", "deleted"}.Contains(low)
            If catalog AndAlso (db = "main" OrElse server) Then Return Session.Q(name)
            ' Catalog views of another database, such as otherdb.sys.tables, are refused here. SQL
            ' Server lets a three-part name reach any database's catalog.
            If catalog Then Throw Unsupported("the catalog of another database")
            Return Session.Qualified(db, name)
        End Function

        Private Shared Function Ids(m As MultiPartIdentifier) As List(Of String)
            Return m.Identifiers.Select(Function(i) i.Value).ToList()
        End Function

        ' ---- queries ----

        Friend Function SelectSql(st As SelectStatement) As String
            Return WithSql(st.WithCtesAndXmlNamespaces) & QuerySql(st.QueryExpression)
        End Function

        Friend Function WithSql(w As WithCtesAndXmlNamespaces) As String
            If w Is Nothing Then Return ""
            Dim parts As New List(Of String)
            For Each c In w.CommonTableExpressions
                Ctes.Add(c.ExpressionName.Value)
                Dim cols = If(c.Columns.Count > 0, "(" & String.Join(", ", c.Columns.Select(Function(i) Session.Q(i.Value))) & ")", "")
                parts.Add(Session.Q(c.ExpressionName.Value) & cols & " AS (" & QuerySql(c.QueryExpression) & ")")
                ScopeOf(c.ExpressionName.Value, c.QueryExpression, c.Columns)
            Next
            Return "WITH RECURSIVE " & String.Join(", ", parts) & " "
        End Function

        Friend Function QuerySql(q As QueryExpression) As String
            Dim sql As String
            Select Case True
                Case TypeOf q Is QuerySpecification
                    sql = SpecSql(CType(q, QuerySpecification))
                    CheckGrouping(CType(q, QuerySpecification))
                Case TypeOf q Is QueryParenthesisExpression : sql = QuerySql(CType(q, QueryParenthesisExpression).QueryExpression)
                Case TypeOf q Is BinaryQueryExpression
                    Dim b = CType(q, BinaryQueryExpression)
                    Dim op = b.BinaryQueryExpressionType.ToString().ToUpperInvariant() & If(b.All, " ALL", "")
                    sql = PartSql(b.FirstQueryExpression) & " " & op & " " & PartSql(b.SecondQueryExpression)
                Case Else : Throw Unsupported(q)
            End Select
            If q.OrderByClause IsNot Nothing Then sql &= OrderSql(q.OrderByClause)
            Dim spec = TryCast(q, QuerySpecification)
            If spec?.TopRowFilter IsNot Nothing Then
                If spec.TopRowFilter.Percent OrElse spec.TopRowFilter.WithTies Then Throw Unsupported("TOP PERCENT / WITH TIES")
                sql &= " LIMIT " & Expr(spec.TopRowFilter.Expression)
            End If
            If q.OffsetClause IsNot Nothing Then sql &= " LIMIT " & Expr(q.OffsetClause.FetchExpression) & " OFFSET " & Expr(q.OffsetClause.OffsetExpression)
            ' SQL Server can shape results with FOR XML or FOR JSON. Here any FOR clause is
            ' refused.
            If q.ForClause IsNot Nothing Then Throw Unsupported("FOR XML/JSON")
            Return sql
        End Function

        Private Function PartSql(q As QueryExpression) As String
            Dim inner = TryCast(q, QueryParenthesisExpression)?.QueryExpression
            If inner IsNot Nothing Then q = inner
            Dim plain = TypeOf q Is QuerySpecification AndAlso q.OrderByClause Is Nothing AndAlso CType(q, QuerySpecification).TopRowFilter Is Nothing
            Return If(plain OrElse TypeOf q Is BinaryQueryExpression, QuerySql(q), "SELECT * FROM (" & QuerySql(q) & ")")
        End Function

        Private Function OrderSql(o As OrderByClause) As String
            Return " ORDER BY " & String.Join(", ", o.OrderByElements.Select(Function(e) Expr(e.Expression) & If(e.SortOrder = SortOrder.Descending, " DESC", "")))
        End Function

        Private Function SpecSql(q As QuerySpecification) As String
            Dim from = If(q.FromClause Is Nothing, "", " FROM " & String.Join(", ", q.FromClause.TableReferences.Select(AddressOf TableRef)))
            Dim sb As New StringBuilder("SELECT ")
            If q.UniqueRowFilter = UniqueRowFilter.Distinct Then sb.Append("DISTINCT ")
            sb.Append(String.Join(", ", q.SelectElements.Select(AddressOf ElementSql)))
            sb.Append(from)
            If q.WhereClause IsNot Nothing Then sb.Append(" WHERE " & Bool(q.WhereClause.SearchCondition))
            If q.GroupByClause IsNot Nothing Then
                sb.Append(" GROUP BY " & String.Join(", ", q.GroupByClause.GroupingSpecifications.Select(AddressOf GroupSql)))
            End If
            If q.HavingClause IsNot Nothing Then sb.Append(" HAVING " & Bool(q.HavingClause.SearchCondition))
            Return sb.ToString()
        End Function

        ''' <summary>In a grouped or aggregate query, a column of the select list, HAVING or ORDER BY must be grouped or inside an aggregate (8120, 8121, 8127).</summary>
        Private Sub CheckGrouping(q As QuerySpecification)
            Dim groups = If(q.GroupByClause?.GroupingSpecifications.OfType(Of ExpressionGroupingSpecification)().Select(Function(g) g.Expression).ToList(), New List(Of ScalarExpression))
            Dim parts As New List(Of Tuple(Of TSqlFragment, Integer))
            For Each e In q.SelectElements.OfType(Of SelectScalarExpression)()
                parts.Add(Tuple.Create(Of TSqlFragment, Integer)(e.Expression, 8120))
            Next
            If q.HavingClause IsNot Nothing Then parts.Add(Tuple.Create(Of TSqlFragment, Integer)(q.HavingClause.SearchCondition, 8121))
            If q.OrderByClause IsNot Nothing Then parts.Add(Tuple.Create(Of TSqlFragment, Integer)(q.OrderByClause, 8127))
            Dim found = parts.Select(Function(p) New GroupingVisitor(p.Item1, groups)).ToList()
            If q.GroupByClause Is Nothing AndAlso Not found.Any(Function(v) v.Aggregated) Then Return
            Dim aliases = q.SelectElements.OfType(Of SelectScalarExpression)().Select(AddressOf ElementName).ToList()
            For i = 0 To parts.Count - 1
                For Each c In found(i).Bare
                    Dim n = Ids(c.MultiPartIdentifier)
                    If parts(i).Item2 = 8127 AndAlso n.Count = 1 AndAlso aliases.Contains(n(0), StringComparer.OrdinalIgnoreCase) Then Continue For
                    Dim name = If(n.Count > 1, n(n.Count - 2), Scope.Where(Function(t) t.Value.ContainsKey(n.Last())).Select(Function(t) t.Key).FirstOrDefault()) & "." & n.Last()
                    Select Case parts(i).Item2
                        Case 8120 : Throw New SqlServerError(8120, $"Column '{name}' is invalid in the select list because it is not contained in either an aggregate function or the GROUP BY clause.")
                        Case 8121 : Throw New SqlServerError(8121, $"Column '{name}' is invalid in the HAVING clause because it is not contained in either an aggregate function or the GROUP BY clause.")
                        Case Else : Throw New SqlServerError(8127, $"Column ""{name}"" is invalid in the ORDER BY clause because it is not contained in either an aggregate function or the GROUP BY clause.")
                    End Select
                Next
            Next
        End Sub

        Private Function GroupSql(g As GroupingSpecification) As String
            If TypeOf g Is ExpressionGroupingSpecification Then Return Expr(CType(g, ExpressionGroupingSpecification).Expression)
            ' Only plain expressions can be grouped here. SQL Server also accepts ROLLUP, CUBE,
            ' GROUPING SETS and the empty grouping set ().
            Throw Unsupported(g)
        End Function

        Friend Function ElementSql(e As SelectElement) As String
            Select Case True
                Case TypeOf e Is SelectStarExpression
                    Dim st = CType(e, SelectStarExpression)
                    Return If(st.Qualifier Is Nothing, "*", Session.Q(Ids(st.Qualifier).Last()) & ".*")
                Case TypeOf e Is SelectScalarExpression
                    Dim se = CType(e, SelectScalarExpression)
                    Return Expr(se.Expression) & " AS " & Session.Q(ElementName(se))
                Case TypeOf e Is SelectSetVariable
                    Return Expr(CType(e, SelectSetVariable).Expression)
            End Select
            Throw Unsupported(e)
        End Function

        Friend Shared Function ElementName(se As SelectScalarExpression) As String
            If se.ColumnName IsNot Nothing Then Return If(se.ColumnName.Identifier?.Value, se.ColumnName.Value)
            Dim x = se.Expression
            While TypeOf x Is ParenthesisExpression : x = CType(x, ParenthesisExpression).Expression : End While
            Dim c = TryCast(x, ColumnReferenceExpression)
            If c IsNot Nothing AndAlso c.MultiPartIdentifier IsNot Nothing Then Return c.MultiPartIdentifier.Identifiers.Last().Value
            Return ""
        End Function

        ' ---- FROM ----

        Friend Function TableRef(t As TableReference) As String
            Select Case True
                Case TypeOf t Is NamedTableReference
                    Dim n = CType(t, NamedTableReference)
                    Dim name = ObjName(n.SchemaObject)
                    Dim aliasName = If(n.Alias?.Value, n.SchemaObject.BaseIdentifier.Value)
                    If Ctes.Contains(name) Then Return Session.Q(name) & If(n.Alias Is Nothing, "", " AS " & Session.Q(aliasName))
                    Dim sql = TableSql(n.SchemaObject)
                    Scope(aliasName) = S.ColumnTypes(name, DbOf(n.SchemaObject))
                    Return sql & If(n.Alias IsNot Nothing OrElse name <> aliasName, " AS " & Session.Q(aliasName), "")
                Case TypeOf t Is QualifiedJoin
                    Dim j = CType(t, QualifiedJoin)
                    Dim kind = {"INNER", "LEFT", "RIGHT", "FULL"}(CInt(j.QualifiedJoinType))
                    Return TableRef(j.FirstTableReference) & " " & kind & " JOIN " & TableRef(j.SecondTableReference) & " ON " & Bool(j.SearchCondition)
                Case TypeOf t Is UnqualifiedJoin
                    Dim j = CType(t, UnqualifiedJoin)
                    ' CROSS APPLY and OUTER APPLY, which SQL Server supports, are refused here.
                    ' Only CROSS JOIN passes.
                    If j.UnqualifiedJoinType <> UnqualifiedJoinType.CrossJoin Then Throw Unsupported(j.UnqualifiedJoinType.ToString())
                    Return TableRef(j.FirstTableReference) & " CROSS JOIN " & TableRef(j.SecondTableReference)
                Case TypeOf t Is JoinParenthesisTableReference
                    Return "(" & TableRef(CType(t, JoinParenthesisTableReference).Join) & ")"
                Case TypeOf t Is QueryDerivedTable
                    Dim d = CType(t, QueryDerivedTable)
                    Dim sql = Derived(QuerySql(d.QueryExpression), d.Columns, d.Alias.Value)
                    ScopeOf(d.Alias.Value, d.QueryExpression, d.Columns)
                    Return sql
                Case TypeOf t Is InlineDerivedTable
                    Dim d = CType(t, InlineDerivedTable)
                    Dim rows = d.RowValues.Select(Function(r) "(" & String.Join(", ", r.ColumnValues.Select(AddressOf Expr)) & ")")
                    Return Derived("VALUES " & String.Join(", ", rows), d.Columns, d.Alias.Value)
                Case TypeOf t Is VariableTableReference
                    Dim v = CType(t, VariableTableReference)
                    Dim tv = S.GetVar(v.Variable.Name)
                    If tv.Table Is Nothing Then Throw New SqlServerError(1087, $"Must declare the table variable ""{v.Variable.Name}"".")
                    Scope(If(v.Alias?.Value, tv.Table)) = S.ColumnTypes(tv.Table, "temp")
                    Return "temp." & Session.Q(tv.Table) & If(v.Alias Is Nothing, "", " AS " & Session.Q(v.Alias.Value))
                Case TypeOf t Is SchemaObjectFunctionTableReference
                    Dim f = CType(t, SchemaObjectFunctionTableReference)
                    Return S.TableFunctionSql(ObjName(f.SchemaObject), f.Parameters, Me) & " AS " & Session.Q(If(f.Alias?.Value, f.SchemaObject.BaseIdentifier.Value))
            End Select
            Throw Unsupported(t)
        End Function

        ''' <summary>Puts a derived table's (or CTE's) columns and their types in scope, where its select list tells them.</summary>
        Private Sub ScopeOf(aliasName As String, q As QueryExpression, names As IList(Of Identifier))
            Dim types = ResultTypes(q)
            If types Is Nothing Then Return
            Dim cols As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
            Dim elements = FirstSpec(q).SelectElements
            For i = 0 To types.Count - 1
                Dim n = If(i < names.Count, names(i).Value, ElementName(CType(elements(i), SelectScalarExpression)))
                If types(i) IsNot Nothing Then cols(n) = types(i)
            Next
            Scope(aliasName) = cols
        End Sub

        Private Function Derived(sql As String, cols As IList(Of Identifier), aliasName As String) As String
            If cols.Count = 0 Then Return "(" & sql & ") AS " & Session.Q(aliasName)
            Dim names = String.Join(", ", cols.Select(Function(c) Session.Q(c.Value)))
            Return "(WITH ""__d""(" & names & ") AS (" & sql & ") SELECT * FROM ""__d"") AS " & Session.Q(aliasName)
        End Function

        ' ---- scalar expressions ----

        Friend Function Expr(e As ScalarExpression) As String
            Select Case True
                Case TypeOf e Is ColumnReferenceExpression : Return ColumnSql(CType(e, ColumnReferenceExpression))
                Case TypeOf e Is StringLiteral : Return Session.Lit(CType(e, Literal).Value)
                Case TypeOf e Is NullLiteral : Return "NULL"
                Case TypeOf e Is BinaryLiteral
                    Dim hex = CType(e, Literal).Value.Substring(2)
                    Return "X'" & If(hex.Length Mod 2 = 1, "0", "") & hex & "'"
                Case TypeOf e Is IntegerLiteral, TypeOf e Is NumericLiteral, TypeOf e Is RealLiteral, TypeOf e Is MoneyLiteral
                    Return CType(e, Literal).Value
                Case TypeOf e Is DefaultLiteral : Return "DEFAULT"
                Case TypeOf e Is IdentifierLiteral : Return Session.Lit(CType(e, Literal).Value)
                Case TypeOf e Is VariableReference
                    Dim name = CType(e, VariableReference).Name
                    If Substitutes.ContainsKey(name) Then Return "(" & Substitutes(name) & ")"
                    Dim key = "@" & name.TrimStart("@"c).ToLowerInvariant()
                    Params(key) = S.GetVar(name).Value
                    Return key
                Case TypeOf e Is GlobalVariableExpression : Return Param(S.GlobalVariable(CType(e, GlobalVariableExpression).Name))
                Case TypeOf e Is ParenthesisExpression : Return "(" & Expr(CType(e, ParenthesisExpression).Expression) & ")"
                Case TypeOf e Is UnaryExpression
                    Dim u = CType(e, UnaryExpression)
                    Return {"(+", "(-", "(~"}(CInt(u.UnaryExpressionType)) & Expr(u.Expression) & ")"
                Case TypeOf e Is BinaryExpression : Return BinarySql(CType(e, BinaryExpression))
                Case TypeOf e Is FunctionCall : Return FunctionSql(CType(e, FunctionCall))
                Case TypeOf e Is CastCall
                    Dim c = CType(e, CastCall)
                    Return ConvertSql(c.Parameter, c.DataType, Nothing)
                Case TypeOf e Is ConvertCall
                    Dim c = CType(e, ConvertCall)
                    Return ConvertSql(c.Parameter, c.DataType, c.Style)
                Case TypeOf e Is TryCastCall
                    Dim c = CType(e, TryCastCall)
                    Return ConvertSql(c.Parameter, c.DataType, Nothing)
                Case TypeOf e Is TryConvertCall
                    Dim c = CType(e, TryConvertCall)
                    Return ConvertSql(c.Parameter, c.DataType, c.Style)
                Case TypeOf e Is SearchedCaseExpression
                    Dim c = CType(e, SearchedCaseExpression)
                    Return "CASE" & String.Concat(c.WhenClauses.Select(Function(w) " WHEN " & Bool(w.WhenExpression) & " THEN " & Expr(w.ThenExpression))) &
                        If(c.ElseExpression Is Nothing, "", " ELSE " & Expr(c.ElseExpression)) & " END"
                Case TypeOf e Is SimpleCaseExpression
                    Dim c = CType(e, SimpleCaseExpression)
                    Return "CASE " & Expr(c.InputExpression) & String.Concat(c.WhenClauses.Select(Function(w) " WHEN " & Expr(w.WhenExpression) & " THEN " & Expr(w.ThenExpression))) &
                        If(c.ElseExpression Is Nothing, "", " ELSE " & Expr(c.ElseExpression)) & " END"
                Case TypeOf e Is CoalesceExpression
                    Return "coalesce(" & String.Join(", ", CType(e, CoalesceExpression).Expressions.Select(AddressOf Expr)) & ")"
                Case TypeOf e Is NullIfExpression
                    Dim n = CType(e, NullIfExpression)
                    Return "nullif(" & Expr(n.FirstExpression) & ", " & Expr(n.SecondExpression) & ")"
                Case TypeOf e Is IIfCall
                    Dim i = CType(e, IIfCall)
                    Return "CASE WHEN " & Bool(i.Predicate) & " THEN " & Expr(i.ThenExpression) & " ELSE " & Expr(i.ElseExpression) & " END"
                Case TypeOf e Is ScalarSubquery : Return "(" & QuerySql(CType(e, ScalarSubquery).QueryExpression) & ")"
                Case TypeOf e Is LeftFunctionCall : Return Tsql("left", CType(e, LeftFunctionCall).Parameters.Select(AddressOf Expr))
                Case TypeOf e Is RightFunctionCall : Return Tsql("right", CType(e, RightFunctionCall).Parameters.Select(AddressOf Expr))
                Case TypeOf e Is ParameterlessCall
                    Select Case CType(e, ParameterlessCall).ParameterlessCallType
                        Case ParameterlessCallType.CurrentTimestamp : Return Tsql("getdate", {})
                        ' Here SYSTEM_USER is always 'sa', and every other parameterless call,
                        ' such as CURRENT_USER, SESSION_USER or USER, is always 'dbo'. SQL Server
                        ' returns the actual login and database user of the session.
                        Case ParameterlessCallType.SystemUser : Return "'sa'"
                    End Select
                    Return "'dbo'"
            End Select
            Throw Unsupported(e)
        End Function

        Private Shared Function Tsql(name As String, args As IEnumerable(Of String)) As String
            Return "tsql('" & name & "'" & String.Concat(args.Select(Function(a) ", " & a)) & ")"
        End Function

        Private Function ColumnSql(c As ColumnReferenceExpression) As String
            If c.ColumnType = ColumnType.Wildcard Then Return "*"
            If c.MultiPartIdentifier Is Nothing Then Throw Unsupported(c.ColumnType.ToString())
            Dim parts = Ids(c.MultiPartIdentifier)
            If OutputMode AndAlso parts.Count = 2 AndAlso {"inserted", "deleted"}.Contains(parts(0).ToLowerInvariant()) Then
                Return If(parts(1) = "*", "*", Session.Q(parts(1)))
            End If
            If parts.Count = 1 Then Return Session.Q(parts(0))
            Return Session.Q(parts(parts.Count - 2)) & "." & Session.Q(parts.Last())
        End Function

        Private Function BinarySql(b As BinaryExpression) As String
            Dim l = Expr(b.FirstExpression), r = Expr(b.SecondExpression)
            Dim lt = TypeOfExpr(b.FirstExpression), rt = TypeOfExpr(b.SecondExpression)
            If IsDate(lt) AndAlso IsNumeric(rt) AndAlso b.BinaryExpressionType = BinaryExpressionType.Subtract Then Return Tsql("dateadd", {"'day'", "-(" & r & ")", l})
            If (IsDate(lt) AndAlso IsNumeric(rt) OrElse IsNumeric(lt) AndAlso IsDate(rt)) AndAlso b.BinaryExpressionType = BinaryExpressionType.Add Then
                Return Tsql("dateadd", {"'day'", If(IsDate(lt), r, l), If(IsDate(lt), l, r)})
            End If
            Select Case b.BinaryExpressionType
                Case BinaryExpressionType.Add
                    If IsNumeric(lt) AndAlso IsNumeric(rt) Then Return "(" & l & " + " & r & ")"
                    Return Tsql("add", {l, r})
                Case BinaryExpressionType.Subtract : Return "(" & l & " - " & r & ")"
                Case BinaryExpressionType.Multiply : Return "(" & l & " * " & r & ")"
                Case BinaryExpressionType.Divide : Return Tsql("div", {l, r})
                Case BinaryExpressionType.Modulo : Return Tsql("mod", {l, r})
                Case BinaryExpressionType.BitwiseAnd : Return "(" & l & " & " & r & ")"
                Case BinaryExpressionType.BitwiseOr : Return "(" & l & " | " & r & ")"
                Case BinaryExpressionType.BitwiseXor : Return "((" & l & " | " & r & ") - (" & l & " & " & r & "))"
            End Select
            Throw Unsupported(b.BinaryExpressionType.ToString())
        End Function

        Friend Function ConvertSql(value As ScalarExpression, dt As DataTypeReference, style As ScalarExpression) As String
            Dim args = {Expr(value), Session.Lit(TypeName(dt, True)), If(style Is Nothing, "0", Expr(style))}
            Dim source = TypeOfExpr(value)
            ' Dates and decimals are kept as text and floats: read them as their type first (for styles and scale).
            If IsDate(source) OrElse {"decimal", "numeric", "money", "smallmoney"}.Contains(BaseType(source)) Then Return Tsql("cvs", args.Concat({Session.Lit(source)}))
            Return Tsql("cv", args)
        End Function

        ''' <summary>A declared type as text: "nvarchar(50)", "decimal(18,2)", "varchar(max)".</summary>
        Friend Shared Function TypeName(dt As DataTypeReference, Optional inCast As Boolean = False) As String
            Dim sq = TryCast(dt, SqlDataTypeReference)
            If sq Is Nothing Then
                Dim n = dt.Name.BaseIdentifier.Value.ToLowerInvariant()
                Return If(n = "sysname", "nvarchar(128)", Canonical(n))
            End If
            Dim b = sq.SqlDataTypeOption.ToString().ToLowerInvariant()
            If sq.Parameters.Count = 0 Then
                If inCast AndAlso {"char", "varchar", "nchar", "nvarchar"}.Contains(b) Then Return b & "(30)"
                Return Canonical(b)
            End If
            If b = "float" AndAlso CInt(sq.Parameters(0).Value) <= 24 Then Return "real"
            If b = "float" Then Return b
            Return b & "(" & String.Join(",", sq.Parameters.Select(Function(p) p.Value.ToLowerInvariant())) & ")"
        End Function

        Private Function DatePartName(e As ScalarExpression) As String
            Dim c = TryCast(e, ColumnReferenceExpression)
            Return Session.Lit(If(c IsNot Nothing, c.MultiPartIdentifier.Identifiers.Last().Value, CType(e, Literal).Value))
        End Function

        Private Function FunctionSql(f As FunctionCall) As String
            Dim name = f.FunctionName.Value.ToUpperInvariant()
            Dim args = f.Parameters.Select(AddressOf Expr).ToList()
            If f.CallTarget IsNot Nothing Then
                Dim target = Ids(CType(f.CallTarget, MultiPartIdentifierCallTarget).MultiPartIdentifier)
                Dim schema = target.Last()
                Dim fname = If(schema.Equals("dbo", StringComparison.OrdinalIgnoreCase), f.FunctionName.Value, schema & "." & f.FunctionName.Value)
                Return Tsql("udf", {Session.Lit(fname)}.Concat(args))
            End If
            Dim over = ""
            If f.OverClause IsNot Nothing Then
                Dim parts As New List(Of String)
                If f.OverClause.Partitions.Count > 0 Then parts.Add("PARTITION BY " & String.Join(", ", f.OverClause.Partitions.Select(AddressOf Expr)))
                If f.OverClause.OrderByClause IsNot Nothing Then parts.Add(OrderSql(f.OverClause.OrderByClause).Trim())
                over = " OVER (" & String.Join(" ", parts) & ")"
            End If
            Dim distinct = If(f.UniqueRowFilter = UniqueRowFilter.Distinct, "DISTINCT ", "")
            Select Case name
                Case "COUNT", "SUM", "AVG", "MIN", "MAX", "COUNT_BIG"
                    Return If(name = "COUNT_BIG", "count", name.ToLowerInvariant()) & "(" & distinct & String.Join(", ", args) & ")" & over
                Case "ROW_NUMBER", "RANK", "DENSE_RANK", "NTILE", "LAG", "LEAD", "FIRST_VALUE", "LAST_VALUE"
                    Return name.ToLowerInvariant() & "(" & String.Join(", ", args) & ")" & over
                Case "CHOOSE"
                    Return "CASE " & args(0) & String.Concat(args.Skip(1).Select(Function(a, i) " WHEN " & (i + 1) & " THEN " & a)) & " END"
                Case "STRING_AGG" : Return "group_concat(" & args(0) & ", " & args(1) & ")"
                Case "ISNULL" : Return "ifnull(" & args(0) & ", " & args(1) & ")"
                Case "SUBSTRING" : Return "substr(" & String.Join(", ", args) & ")"
                Case "LTRIM", "RTRIM", "TRIM", "UPPER", "LOWER", "REPLACE", "ABS"
                    Return name.ToLowerInvariant() & "(" & String.Join(", ", args) & ")"
                Case "GETDATE", "SYSDATETIME", "CURRENT_TIMESTAMP" : Return Tsql("getdate", {})
                Case "GETUTCDATE", "SYSUTCDATETIME" : Return Tsql("getutcdate", {})
                Case "NCHAR" : Return Tsql("char", args)
                Case "UNICODE" : Return Tsql("ascii", args)
                Case "YEAR", "MONTH", "DAY" : Return Tsql("datepart", {Session.Lit(name), args(0)})
                Case "DATEADD", "DATEDIFF", "DATEPART", "DATENAME"
                    Return Tsql(name.ToLowerInvariant(), {DatePartName(f.Parameters(0))}.Concat(args.Skip(1)))
                Case "LEN", "DATALENGTH", "CHARINDEX", "REPLICATE", "SPACE", "REVERSE", "STUFF", "CHAR", "ASCII", "ISNUMERIC", "ISDATE",
                     "QUOTENAME", "EOMONTH", "DATEFROMPARTS", "FLOOR", "CEILING", "POWER", "SQRT", "SQUARE", "SIGN", "CONCAT", "NEWID"
                    Return Tsql(name.ToLowerInvariant(), args)
                ' The third argument of ROUND is dropped here, so ROUND(x, 1, 1) still rounds. SQL
                ' Server truncates instead when that argument is nonzero.
                Case "ROUND" : Return Tsql("round", args.Take(2))
                Case "DB_NAME"
                    If args.Count = 0 Then Return Param(S.Db)
                    S.RefreshDatabasesView()
                    Return "(SELECT name FROM ""sys.databases"" WHERE database_id = " & args(0) & ")"
                Case "DB_ID"
                    S.RefreshDatabasesView()
                    Return "(SELECT database_id FROM ""sys.databases"" WHERE name = " & If(args.Count = 0, Param(S.Db), args(0)) & ")"
                Case "OBJECT_ID"
                    Dim typeCond = If(args.Count > 1, " AND o.type = upper(" & args(1) & ")", "")
                    Return "CASE WHEN tsql('objname', " & args(0) & ") LIKE '#%' THEN (SELECT -rootpage FROM temp.sqlite_master WHERE name = tsql('objname', " & args(0) & ")) " &
                        "ELSE (SELECT o.id FROM main.__objects o WHERE o.name = tsql('objname', " & args(0) & ")" & typeCond & ") END"
                Case "OBJECTPROPERTY"
                    ' Any property not named in this CASE yields 0 here. SQL Server answers many
                    ' more properties and gives NULL for a property name it does not know.
                    Return "(SELECT CASE lower(" & args(1) & ") WHEN 'isusertable' THEN type = 'U' WHEN 'istable' THEN type = 'U' WHEN 'isview' THEN type = 'V' WHEN 'isprocedure' THEN type = 'P' " &
                        "WHEN 'istrigger' THEN type = 'TR' WHEN 'isscalarfunction' THEN type = 'FN' WHEN 'istablefunction' THEN type IN ('IF', 'TF') WHEN 'isinlinefunction' THEN type = 'IF' " &
                        "ELSE 0 END FROM main.__objects WHERE id = " & args(0) & ")"
                Case "OBJECT_NAME" : Return "(SELECT name FROM main.__objects WHERE id = " & args(0) & ")"
                Case "OBJECT_DEFINITION" : Return "(SELECT definition FROM main.__objects WHERE id = " & args(0) & ")"
                Case "COL_NAME" : Return "(SELECT c.name FROM main.__objects o, pragma_table_info(o.name) c WHERE o.id = " & args(0) & " AND c.cid + 1 = " & args(1) & ")"
                Case "COLUMNPROPERTY"
                    ' Only IsIdentity and AllowsNull are answered here, and any other property
                    ' gives NULL. SQL Server reports many more, such as Precision or Scale.
                    ' IsIdentity is read as "an INTEGER primary-key column".
                    Return "(SELECT CASE lower(" & args(2) & ") WHEN 'isidentity' THEN upper(c.type) = 'INTEGER' AND c.pk WHEN 'allowsnull' THEN 1 - c.""notnull"" END " &
                        "FROM main.__objects o, pragma_table_info(o.name) c WHERE o.id = " & args(0) & " AND c.name = " & args(1) & ")"
                Case "SCOPE_IDENTITY" : Return Param(S.ScopeIdentity)
                Case "IDENT_CURRENT" : Return "(SELECT seq FROM main.sqlite_sequence WHERE name = tsql('objname', " & args(0) & "))"
                Case "ERROR_MESSAGE" : Return Param(If(S.CaughtError?.Message, CObj(DBNull.Value)))
                Case "ERROR_NUMBER" : Return Param(If(S.CaughtError Is Nothing, CObj(DBNull.Value), S.CaughtError.Number))
                Case "ERROR_SEVERITY" : Return Param(If(S.CaughtError Is Nothing, CObj(DBNull.Value), CInt(S.CaughtError.Severity)))
                Case "ERROR_STATE" : Return Param(If(S.CaughtError Is Nothing, CObj(DBNull.Value), CInt(S.CaughtError.State)))
                ' Whenever an error was caught, ERROR_LINE is 1 here. SQL Server returns the line
                ' where the error was raised.
                Case "ERROR_LINE" : Return Param(If(S.CaughtError Is Nothing, CObj(DBNull.Value), 1))
                ' ERROR_PROCEDURE is always NULL here. SQL Server gives the name of the procedure
                ' or trigger the error arose in.
                Case "ERROR_PROCEDURE" : Return "NULL"
                ' These give 'sa' here whatever their argument. SQL Server returns the session's
                ' login, or the login for a given sid or id.
                Case "SUSER_SNAME", "SUSER_NAME", "SYSTEM_USER" : Return "'sa'"
                ' These give 'dbo' here whatever their argument. SQL Server's USER_NAME(id) names
                ' that database user, and without an argument both give the session's current
                ' user.
                Case "USER_NAME", "CURRENT_USER" : Return "'dbo'"
                ' HOST_NAME is always 'localhost' here. SQL Server returns the workstation name
                ' the client sent.
                Case "HOST_NAME" : Return "'localhost'"
                ' APP_NAME is always empty here. SQL Server returns the application name the
                ' client connection set.
                Case "APP_NAME" : Return "''"
            End Select
            ' Built-ins missing from the list above, such as FORMAT, also end here with error 195,
            ' though SQL Server runs them.
            Throw New SqlServerError(195, $"'{f.FunctionName.Value}' is not a recognized built-in function name.")
        End Function

        ' ---- conditions ----

        ''' <summary>Strings compare as SQL Server's default collation does: without regard to case.</summary>
        Friend Function Bool(b As BooleanExpression) As String
            Select Case True
                Case TypeOf b Is BooleanComparisonExpression
                    Dim c = CType(b, BooleanComparisonExpression)
                    Dim op = {"=", ">", "<", ">=", "<=", "<>", "<>", ">=", "<=", "*=", "=*", "IS NOT", "IS", "NOT LIKE"}(CInt(c.ComparisonType))
                    ' CI_AS is applied to every comparison, so column and database collations are
                    ' never consulted. SQL Server compares by the collation of the operands, which
                    ' may be case-sensitive.
                    Return "(" & Operand(c.FirstExpression, c.SecondExpression) & ") COLLATE CI_AS " & op & " " & Operand(c.SecondExpression, c.FirstExpression)
                Case TypeOf b Is BooleanBinaryExpression
                    Dim c = CType(b, BooleanBinaryExpression)
                    Return "(" & Bool(c.FirstExpression) & If(c.BinaryExpressionType = BooleanBinaryExpressionType.And, " AND ", " OR ") & Bool(c.SecondExpression) & ")"
                Case TypeOf b Is BooleanNotExpression : Return "NOT (" & Bool(CType(b, BooleanNotExpression).Expression) & ")"
                Case TypeOf b Is BooleanParenthesisExpression : Return "(" & Bool(CType(b, BooleanParenthesisExpression).Expression) & ")"
                Case TypeOf b Is BooleanIsNullExpression
                    Dim n = CType(b, BooleanIsNullExpression)
                    Return Expr(n.Expression) & If(n.IsNot, " IS NOT NULL", " IS NULL")
                Case TypeOf b Is LikePredicate
                    Dim l = CType(b, LikePredicate) ' T-SQL's [a-z] classes and case of every letter: SQLite's LIKE has neither
                    Return If(l.NotDefined, "NOT ", "") & Tsql("like", {Expr(l.FirstExpression), Expr(l.SecondExpression), If(l.EscapeExpression Is Nothing, "NULL", Expr(l.EscapeExpression))})
                Case TypeOf b Is InPredicate
                    Dim i = CType(b, InPredicate)
                    Dim list = If(i.Subquery IsNot Nothing, QuerySql(i.Subquery.QueryExpression), String.Join(", ", i.Values.Select(Function(v) Operand(v, i.Expression))))
                    Return "(" & Expr(i.Expression) & ") COLLATE CI_AS" & If(i.NotDefined, " NOT IN (", " IN (") & list & ")"
                Case TypeOf b Is ExistsPredicate : Return "EXISTS (" & QuerySql(CType(b, ExistsPredicate).Subquery.QueryExpression) & ")"
                Case TypeOf b Is BooleanTernaryExpression
                    Dim t = CType(b, BooleanTernaryExpression)
                    Return Expr(t.FirstExpression) & If(t.TernaryExpressionType = BooleanTernaryExpressionType.NotBetween, " NOT BETWEEN ", " BETWEEN ") &
                        Operand(t.SecondExpression, t.FirstExpression) & " AND " & Operand(t.ThirdExpression, t.FirstExpression)
                Case TypeOf b Is SubqueryComparisonPredicate
                    Dim p = CType(b, SubqueryComparisonPredicate)
                    Dim anyEq = p.ComparisonType = BooleanComparisonType.Equals AndAlso p.SubqueryComparisonPredicateType <> SubqueryComparisonPredicateType.All
                    Dim allNe = p.ComparisonType = BooleanComparisonType.NotEqualToBrackets AndAlso p.SubqueryComparisonPredicateType = SubqueryComparisonPredicateType.All
                    ' Other ANY, SOME and ALL comparisons, such as x > ALL (subquery), fall
                    ' through to the unsupported error. SQL Server evaluates them.
                    If anyEq OrElse allNe Then Return Expr(p.Expression) & If(anyEq, " IN (", " NOT IN (") & QuerySql(p.Subquery.QueryExpression) & ")"
            End Select
            Throw Unsupported(b)
        End Function

        ''' <summary>An operand compared with another: a string literal compared with a date is written as the engine stores dates.</summary>
        Private Function Operand(e As ScalarExpression, other As ScalarExpression) As String
            If IsDate(TypeOfExpr(other)) AndAlso Not IsDate(TypeOfExpr(e)) AndAlso Not TypeOf e Is ColumnReferenceExpression Then
                If TypeOf e Is StringLiteral Then
                    Try
                        Return Session.Lit(Conv(CType(e, StringLiteral).Value, "datetime"))
                    Catch ex As SqlServerError
                    End Try
                End If
                Return Tsql("cv", {Expr(e), "'datetime'"})
            End If
            ' A string beside a bit is read as a bit ('True', 'False', '1'), as bit ranks above it.
            If BaseType(TypeOfExpr(other)) = "bit" AndAlso TypeOf e Is StringLiteral Then Return Session.Lit(Conv(CType(e, StringLiteral).Value, "bit"))
            Return Expr(e)
        End Function

        ' ---- types ----

        ''' <summary>The T-SQL type SQL Server gives an expression, or Nothing when unknown.</summary>
        Friend Function TypeOfExpr(e As ScalarExpression) As String
            Select Case True
                Case TypeOf e Is IntegerLiteral
                    Dim v As Long
                    ' An integer constant above the int range is typed bigint here. SQL Server
                    ' types it as numeric with precision equal to its digit count, so 2147483648
                    ' is numeric(10,0).
                    Return If(Long.TryParse(CType(e, Literal).Value, v) AndAlso v <= Integer.MaxValue, "int", "bigint")
                Case TypeOf e Is NumericLiteral
                    Dim v = CType(e, Literal).Value.TrimStart("-"c)
                    Dim dot = v.IndexOf("."c)
                    Dim sc = If(dot < 0, 0, v.Length - dot - 1)
                    Return $"decimal({Math.Max(v.Replace(".", "").Length, sc)},{sc})"
                Case TypeOf e Is RealLiteral : Return "float"
                Case TypeOf e Is MoneyLiteral : Return "money"
                Case TypeOf e Is StringLiteral
                    Dim l = CType(e, StringLiteral)
                    Return If(l.IsNational, "nvarchar", "varchar") & "(" & Math.Max(1, l.Value.Length) & ")"
                Case TypeOf e Is VariableReference
                    Dim name = CType(e, VariableReference).Name
                    Return If(Substitutes.ContainsKey(name), Nothing, S.GetVar(name).SqlType)
                Case TypeOf e Is GlobalVariableExpression
                    Select Case CType(e, GlobalVariableExpression).Name.ToUpperInvariant()
                        Case "@@IDENTITY" : Return "decimal(38,0)"
                        Case "@@VERSION", "@@SERVERNAME", "@@SERVICENAME" : Return "nvarchar(128)"
                        Case Else : Return "int"
                    End Select
                Case TypeOf e Is ColumnReferenceExpression
                    Dim c = CType(e, ColumnReferenceExpression)
                    If c.MultiPartIdentifier Is Nothing Then Return Nothing
                    Dim parts = Ids(c.MultiPartIdentifier)
                    Dim col = parts.Last()
                    For Each kv In Scope
                        If parts.Count > 1 AndAlso Not kv.Key.Equals(parts(parts.Count - 2), StringComparison.OrdinalIgnoreCase) Then Continue For
                        Dim t As String = Nothing
                        If kv.Value.TryGetValue(col, t) Then Return t
                    Next
                    Return Nothing
                Case TypeOf e Is ParenthesisExpression : Return TypeOfExpr(CType(e, ParenthesisExpression).Expression)
                Case TypeOf e Is UnaryExpression : Return TypeOfExpr(CType(e, UnaryExpression).Expression)
                Case TypeOf e Is CastCall : Return TypeName(CType(e, CastCall).DataType, True)
                Case TypeOf e Is ConvertCall : Return TypeName(CType(e, ConvertCall).DataType, True)
                Case TypeOf e Is TryCastCall : Return TypeName(CType(e, TryCastCall).DataType, True)
                Case TypeOf e Is TryConvertCall : Return TypeName(CType(e, TryConvertCall).DataType, True)
                Case TypeOf e Is BinaryExpression
                    Dim b = CType(e, BinaryExpression)
                    Dim l = TypeOfExpr(b.FirstExpression), r = TypeOfExpr(b.SecondExpression)
                    If IsString(l) OrElse IsString(r) Then
                        If Not (IsString(l) AndAlso IsString(r)) AndAlso (IsNumeric(l) OrElse IsNumeric(r)) Then Return If(IsNumeric(l), l, r)
                        ' Concatenation is typed at the maximum length here, varchar(8000) or
                        ' nvarchar(4000). SQL Server adds the operands' lengths, so 'ab' + 'cde'
                        ' is varchar(5).
                        Return If(BaseType(l).StartsWith("n") OrElse BaseType(r).StartsWith("n"), "nvarchar(4000)", "varchar(8000)")
                    End If
                    If l Is Nothing OrElse r Is Nothing Then Return If(l, r)
                    If IsDate(l) OrElse IsDate(r) Then Return If(IsDate(l), l, r)
                    Dim hi = If(Precedence(l) >= Precedence(r), l, r)
                    If b.BinaryExpressionType = BinaryExpressionType.Divide AndAlso BaseType(hi) = "decimal" Then Return "decimal(38,6)"
                    Return hi
                Case TypeOf e Is SearchedCaseExpression
                    Dim c = CType(e, SearchedCaseExpression)
                    Return Widest(c.WhenClauses.Select(Function(w) w.ThenExpression).Concat({c.ElseExpression}))
                Case TypeOf e Is SimpleCaseExpression
                    Dim c = CType(e, SimpleCaseExpression)
                    Return Widest(c.WhenClauses.Select(Function(w) w.ThenExpression).Concat({c.ElseExpression}))
                Case TypeOf e Is CoalesceExpression : Return Widest(CType(e, CoalesceExpression).Expressions)
                Case TypeOf e Is NullIfExpression : Return TypeOfExpr(CType(e, NullIfExpression).FirstExpression)
                Case TypeOf e Is IIfCall : Return If(TypeOfExpr(CType(e, IIfCall).ThenExpression), TypeOfExpr(CType(e, IIfCall).ElseExpression))
                Case TypeOf e Is ScalarSubquery
                    Dim q = TryCast(CType(e, ScalarSubquery).QueryExpression, QuerySpecification)
                    Dim se = TryCast(q?.SelectElements.FirstOrDefault(), SelectScalarExpression)
                    Return If(se Is Nothing, Nothing, TypeOfExpr(se.Expression))
                Case TypeOf e Is LeftFunctionCall : Return TypeOfExpr(CType(e, LeftFunctionCall).Parameters(0))
                Case TypeOf e Is RightFunctionCall : Return TypeOfExpr(CType(e, RightFunctionCall).Parameters(0))
                Case TypeOf e Is ParameterlessCall
                    Return If(CType(e, ParameterlessCall).ParameterlessCallType = ParameterlessCallType.CurrentTimestamp, "datetime", "nvarchar(128)")
                Case TypeOf e Is FunctionCall : Return FunctionType(CType(e, FunctionCall))
            End Select
            Return Nothing
        End Function

        ''' <summary>The type of a CASE or COALESCE: the highest number type, or the longest string.</summary>
        Private Function Widest(es As IEnumerable(Of ScalarExpression)) As String
            Dim types = es.Where(Function(x) x IsNot Nothing).Select(AddressOf TypeOfExpr).Where(Function(t) t IsNot Nothing).ToList()
            If types.Count = 0 Then Return Nothing
            If types.All(AddressOf IsString) Then
                Dim n = types.Any(Function(t) BaseType(t).StartsWith("n"))
                Dim len = types.Select(Function(t) If(TypeLength(t), -1)).Select(Function(l) If(l = -1, Integer.MaxValue, l)).Max()
                Return If(n, "nvarchar(", "varchar(") & If(len = Integer.MaxValue, "max", len.ToString()) & ")"
            End If
            Return types.OrderByDescending(AddressOf Precedence).First()
        End Function

        Private Function FunctionType(f As FunctionCall) As String
            Dim arg = Function(i As Integer) If(f.Parameters.Count > i, TypeOfExpr(f.Parameters(i)), Nothing)
            If f.CallTarget IsNot Nothing Then Return S.FunctionReturnType(f.FunctionName.Value)
            Select Case f.FunctionName.Value.ToUpperInvariant()
                Case "COUNT", "LEN", "DATALENGTH", "CHARINDEX", "DATEDIFF", "DATEPART", "YEAR", "MONTH", "DAY", "OBJECT_ID", "ISNUMERIC", "ISDATE",
                     "ERROR_NUMBER", "ERROR_SEVERITY", "ERROR_STATE", "ERROR_LINE", "ASCII", "UNICODE", "SIGN", "DB_ID", "COLUMNPROPERTY", "OBJECTPROPERTY"
                    Return "int"
                Case "COUNT_BIG", "ROW_NUMBER", "RANK", "DENSE_RANK", "NTILE" : Return "bigint"
                Case "SUM"
                    Dim t = arg(0)
                    Select Case BaseType(t)
                        Case "tinyint", "smallint", "bit" : Return "int"
                        Case "decimal", "numeric" : Return "decimal(38," & t.Split(","c).Last().TrimEnd(")"c) & ")"
                    End Select
                    Return t
                Case "AVG"
                    Dim t = arg(0)
                    ' AVG of decimal(p,s) always gets scale 6 here. SQL Server uses decimal(38,
                    ' max(s,6)), so AVG over a decimal(18,8) column keeps scale 8.
                    If BaseType(t) = "decimal" OrElse BaseType(t) = "numeric" Then Return "decimal(38,6)"
                    Return If(BaseType(t) = "tinyint" OrElse BaseType(t) = "smallint", "int", t)
                Case "MIN", "MAX", "ABS", "ROUND", "FLOOR", "CEILING", "LAG", "LEAD", "FIRST_VALUE", "LAST_VALUE" : Return arg(0)
                Case "ISNULL" : Return If(arg(0), arg(1))
                ' SYSDATETIME and SYSUTCDATETIME are typed datetime here. In SQL Server they
                ' return datetime2(7).
                Case "GETDATE", "GETUTCDATE", "SYSDATETIME", "SYSUTCDATETIME", "CURRENT_TIMESTAMP" : Return "datetime"
                Case "DATEADD" : Return If(IsDate(arg(2)), arg(2), "datetime")
                Case "EOMONTH", "DATEFROMPARTS" : Return "date"
                Case "NEWID" : Return "uniqueidentifier"
                Case "SCOPE_IDENTITY", "IDENT_CURRENT" : Return "decimal(38,0)"
                ' POWER is typed float here. SQL Server's POWER returns the type of its first
                ' argument, so POWER(2, 3) is the int 8.
                Case "POWER", "SQRT", "SQUARE" : Return "float"
                Case "SUBSTRING", "LTRIM", "RTRIM", "TRIM", "UPPER", "LOWER", "REVERSE"
                    Dim t = arg(0)
                    Return If(IsString(t), t, "varchar(8000)")
                Case "REPLACE", "STUFF", "REPLICATE" : Return If(BaseType(arg(0)).StartsWith("n"), "nvarchar(4000)", "varchar(8000)")
                Case "CHAR", "SPACE" : Return "varchar(8000)"
                ' CONCAT is always nvarchar(4000) here, whereas SQL Server gives varchar when no
                ' argument is Unicode. Likewise, SQL Server's DATENAME returns nvarchar(30) and
                ' NCHAR returns nchar(1).
                Case "CONCAT", "STRING_AGG", "DATENAME", "NCHAR" : Return "nvarchar(4000)"
                Case "DB_NAME", "OBJECT_NAME", "COL_NAME", "SUSER_SNAME", "SUSER_NAME", "USER_NAME", "HOST_NAME", "APP_NAME", "QUOTENAME", "ERROR_PROCEDURE"
                    Return "nvarchar(128)"
                Case "ERROR_MESSAGE" : Return "nvarchar(4000)"
                Case "OBJECT_DEFINITION" : Return "nvarchar(max)"
            End Select
            Return Nothing
        End Function

        ''' <summary>The types of a query's result columns, where the select list tells them (Nothing after a *).</summary>
        Friend Function ResultTypes(q As QueryExpression) As List(Of String)
            Dim spec = FirstSpec(q)
            If spec Is Nothing OrElse spec.SelectElements.Any(Function(e) TypeOf e Is SelectStarExpression) Then Return Nothing
            Return spec.SelectElements.Select(Function(e) TypeOfExpr(CType(e, SelectScalarExpression).Expression)).ToList()
        End Function

        ''' <summary>The query specification that names a query's columns (the first of a UNION).</summary>
        Private Shared Function FirstSpec(q As QueryExpression) As QuerySpecification
            Do While TypeOf q Is BinaryQueryExpression OrElse TypeOf q Is QueryParenthesisExpression
                q = If(TryCast(q, BinaryQueryExpression)?.FirstQueryExpression, TryCast(q, QueryParenthesisExpression)?.QueryExpression)
            Loop
            Return TryCast(q, QuerySpecification)
        End Function
    End Class

    ''' <summary>The columns of one part of a query that no aggregate, subquery or GROUP BY expression covers.</summary>
    Friend Class GroupingVisitor
        Inherits TSqlFragmentVisitor
        Private Shared ReadOnly Aggregates As String() = {"COUNT", "COUNT_BIG", "SUM", "AVG", "MIN", "MAX", "STRING_AGG"}
        Private ReadOnly Groups As List(Of ScalarExpression)
        Private ReadOnly Covered As New List(Of TSqlFragment)
        Private ReadOnly Columns As New List(Of ColumnReferenceExpression)
        Friend Aggregated As Boolean

        Public Sub New(part As TSqlFragment, groups As List(Of ScalarExpression))
            Me.Groups = groups
            part.Accept(Me)
            Aggregated = Covered.OfType(Of FunctionCall)().Any(Function(f) Not Covered.Any(Function(c) TypeOf c Is ScalarSubquery AndAlso Inside(f, c)))
        End Sub

        Private Shared Function Text(f As TSqlFragment) As String
            Return String.Concat(Enumerable.Range(f.FirstTokenIndex, f.LastTokenIndex - f.FirstTokenIndex + 1).Select(Function(i) f.ScriptTokenStream(i)).
                Where(Function(t) t.TokenType <> TSqlTokenType.WhiteSpace).Select(Function(t) t.Text.ToUpperInvariant()))
        End Function

        Private Shared Function Inside(f As TSqlFragment, outer As TSqlFragment) As Boolean
            Return f.FirstTokenIndex >= outer.FirstTokenIndex AndAlso f.LastTokenIndex <= outer.LastTokenIndex
        End Function

        Public Overrides Sub Visit(node As ScalarExpression)
            Dim f = TryCast(node, FunctionCall)
            If TypeOf node Is ScalarSubquery OrElse f IsNot Nothing AndAlso f.OverClause Is Nothing AndAlso f.CallTarget Is Nothing AndAlso Aggregates.Contains(f.FunctionName.Value.ToUpperInvariant()) Then
                Covered.Add(node)
            ElseIf TypeOf node IsNot ColumnReferenceExpression AndAlso Groups.Any(Function(g) Text(g) = Text(node)) Then
                Covered.Add(node)
            End If
        End Sub

        Public Overrides Sub Visit(node As ColumnReferenceExpression)
            If node.ColumnType = ColumnType.Regular AndAlso node.MultiPartIdentifier IsNot Nothing Then Columns.Add(node)
        End Sub

        ''' <summary>A column matches a grouped column by name, and by table where both name one.</summary>
        Friend Function Bare() As IEnumerable(Of ColumnReferenceExpression)
            Return Columns.Where(Function(c) Not Covered.Any(Function(o) Inside(c, o)) AndAlso Not Groups.OfType(Of ColumnReferenceExpression)().Any(
                Function(g) g.MultiPartIdentifier IsNot Nothing AndAlso Same(g.MultiPartIdentifier.Identifiers, c.MultiPartIdentifier.Identifiers)))
        End Function

        Private Shared Function Same(a As IList(Of Identifier), b As IList(Of Identifier)) As Boolean
            If Not a.Last().Value.Equals(b.Last().Value, StringComparison.OrdinalIgnoreCase) Then Return False
            Return a.Count = 1 OrElse b.Count = 1 OrElse a(a.Count - 2).Value.Equals(b(b.Count - 2).Value, StringComparison.OrdinalIgnoreCase)
        End Function
    End Class

End Namespace
