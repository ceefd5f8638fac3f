' Part of a stand-in for Microsoft SQL Server: one client connection speaking TDS 7.4 (pre-login, login, batches, RPC, transactions).

Namespace SqlServerStandIn

    Friend Class TdsConnection
        Implements IResultSink

        Private Const DONE As Byte = &HFD, DONEPROC As Byte = &HFE, DONEINPROC As Byte = &HFF
        Private ReadOnly _host As SqlServerHost
        Private ReadOnly _client As TcpClient
        Private ReadOnly _stream As NetworkStream
        Private ReadOnly _w As TdsWriter
        Private ReadOnly _prepared As New Dictionary(Of Integer, String)
        Private _session As ISqlSession
        Private _loginDb As String
        Private _tranId As Long
        Private _procName As String = ""
        ' The DONE of the last statement, held back until we know whether more follows.
        Private _doneToken As Byte = DONE
        Private _pending, _pendingFromRows, _pendingSelect As Boolean
        Private _pendingCount As Long?

        Public Sub New(host As SqlServerHost, client As TcpClient)
            _host = host : _client = client
            _client.NoDelay = True
            _stream = client.GetStream()
            _w = New TdsWriter(_stream)
        End Sub

        ''' <summary>Serves requests until the client goes away or its login fails.</summary>
        Public Sub Run()
            Dim type As Byte, status As Byte
            Try
                Do
                    Dim r = TdsReader.ReadMessage(_stream, type, status)
                    If r Is Nothing Then Exit Do
                    If _session IsNot Nothing AndAlso (status And 8) <> 0 Then ResetSession()
                    _pending = False : _procName = ""
                    Select Case type
                        Case 18 : PreLogin()
                        Case 16 : If Not Login(r) Then Exit Do
                        Case 1 : r.SkipAllHeaders() : Batch(r.Str((r.Data.Length - r.Pos) \ 2))
                        Case 3 : r.SkipAllHeaders() : Rpc(r)
                        Case 14 : r.SkipAllHeaders() : TransactionRequest(r)
                        Case 6 : WriteDone(DONE, &H20, 0, 0) : _w.EndMessage() ' attention acknowledged
                        Case Else : Exit Do
                    End Select
                Loop
            Catch ex As Exception
                ' the client went away or sent something we cannot read: drop the connection
            Finally
                Try
                    If _session IsNot Nothing Then _session.Dispose()
                Finally
                    _client.Close()
                End Try
            End Try
        End Sub

        Private Sub PreLogin()
            ' VERSION, ENCRYPTION = ENCRYPT_NOT_SUP, INSTOPT, THREADID, MARS = off
            Dim opts As Byte()() = {New Byte() {15, 0, 7, &HD0, 0, 0}, New Byte() {2}, New Byte() {0}, New Byte() {0, 0, 0, 0}, New Byte() {0}}
            Dim off = opts.Length * 5 + 1
            For i = 0 To opts.Length - 1
                _w.U8(CByte(i)) : _w.U8(0) : _w.U8(CByte(off)) : _w.U8(0) : _w.U8(CByte(opts(i).Length))
                off += opts(i).Length
            Next
            _w.U8(&HFF)
            For Each o In opts : _w.Bytes(o) : Next
            _w.EndMessage()
        End Sub

        Private Function Login(r As TdsReader) As Boolean
            Dim d = r.Data
            Dim field = Function(at As Integer) d.Skip(BitConverter.ToUInt16(d, at)).Take(BitConverter.ToUInt16(d, at + 2) * 2).ToArray()
            Dim user = Encoding.Unicode.GetString(field(40))
            Dim password = Encoding.Unicode.GetString(field(44).Select(Function(b) CByte((((b Xor &HA5) << 4) Or ((b Xor &HA5) >> 4)) And &HFF)).ToArray())
            Dim size = BitConverter.ToInt32(d, 8)
            size = If(size = 0, 4096, Math.Max(512, Math.Min(32767, size)))
            If Not (String.Equals(user, _host.Login, StringComparison.OrdinalIgnoreCase) AndAlso password = _host.Password) Then
                Return LoginFailed(New SqlServerError(18456, "Login failed for user '" & user & "'.", 14))
            End If
            Try
                _session = _host.Engine.OpenSession(Encoding.Unicode.GetString(field(68)))
            Catch ex As SqlServerError
                Return LoginFailed(ex)
            End Try
            _loginDb = _session.Database
            EnvChange(1, BVar(_loginDb), BVar("master"))
            EnvChange(7, New Byte() {5}.Concat(TdsType.Collation).ToArray(), {0})
            Const prog = "Microsoft SQL Server"
            _w.U8(&HAD) : _w.Num(1 + 4 + 1 + prog.Length * 2 + 4, 2) : _w.U8(1)
            _w.Bytes({&H74, 0, 0, 4}) : _w.BVarChar(prog) : _w.Bytes({15, 0, 7, &HD0})
            EnvChange(4, BVar(CStr(size)), BVar("4096"))
            WriteDone(DONE, 0, 0, 0)
            _w.PacketSize = size
            _w.EndMessage()
            Return True
        End Function

        Private Function LoginFailed(e As SqlServerError) As Boolean
            WriteMessage(&HAA, e.Number, e.State, e.Severity, e.Message)
            WriteDone(DONE, 2, 0, 0)
            _w.EndMessage()
            Return False
        End Function

        ''' <summary>sp_reset_connection: a pooled connection is handed out again.</summary>
        Private Sub ResetSession()
            If _session.InTransaction Then _session.RollbackTransaction()
            _session.Dispose()
            _session = Nothing
            _session = _host.Engine.OpenSession(_loginDb)
            _prepared.Clear()
        End Sub

        Private Sub Batch(sql As String)
            _doneToken = DONE
            Dim wasIn = _session.InTransaction, db = _session.Database
            Dim ok = Guarded(Sub() _session.Execute(sql, New List(Of SqlParam), Me))
            SyncState(wasIn, db, CByte(If(sql.IndexOf("rollback", StringComparison.OrdinalIgnoreCase) >= 0, 10, 9)))
            Finish(ok)
        End Sub

        ''' <summary>One or more RPC calls (separated by 0xFF): sp_executesql, prepared statements, procedures by name.</summary>
        Private Sub Rpc(r As TdsReader)
            _doneToken = DONEINPROC
            Dim last As Boolean
            Do
                Dim ps As New List(Of SqlParam), types As New List(Of TdsType), ret = 0
                Dim wasIn = _session.InTransaction, db = _session.Database
                last = True : _procName = ""
                Dim ok = Guarded(
                    Sub()
                        Dim n = r.U16(), id = 0
                        If n = &HFFFF Then id = r.U16() Else _procName = r.Str(n)
                        r.U16() ' option flags
                        Do Until r.AtEnd OrElse r.Data(r.Pos) >= &HFE
                            Dim name = r.BVarChar(), flags = r.U8(), t = TdsType.Read(r)
                            types.Add(t)
                            ps.Add(New SqlParam With {.Name = name, .IsOutput = (flags And 1) <> 0, .SqlType = t.SqlTypeName(), .Value = t.ReadValue(r)})
                        Loop
                        last = r.AtEnd : r.Pos += 1
                        ret = Execute(id, ps)
                    End Sub)
                FlushPending()
                SyncState(wasIn, db, 9)
                If ok Then
                    _w.U8(&H79) : _w.Num(ret, 4)
                    For i = 0 To ps.Count - 1
                        If Not ps(i).IsOutput Then Continue For
                        _w.U8(&HAC) : _w.Num(i, 2) : _w.BVarChar(ps(i).Name) : _w.U8(1) : _w.Num(0, 4) : _w.Num(0, 2)
                        types(i).WriteInfo(_w) : types(i).WriteValue(_w, ps(i).Value)
                    Next
                End If
                WriteDone(DONEPROC, If(last, 0, 1) Or If(ok, 0, 2), 0, 0)
            Loop Until last
            _w.EndMessage()
        End Sub

        Private Function Execute(procId As Integer, ps As List(Of SqlParam)) As Integer
            If _procName.Equals("sp_executesql", StringComparison.OrdinalIgnoreCase) Then procId = 10
            Select Case procId
                Case 0 : Return _session.ExecuteProcedure(_procName, ps, Me)
                Case 10 ' sp_executesql: @stmt, @params, arguments
                    If ps.Count > 1 Then ApplyDeclarations(ps(1).Value, ps.Skip(2))
                    _session.Execute(CStr(ps(0).Value), ps.Skip(2).ToList(), Me)
                Case 11, 13 ' sp_prepare / sp_prepexec: @handle OUTPUT, @params, @stmt, arguments
                    ApplyDeclarations(ps(1).Value, ps.Skip(3))
                    Dim handle = _prepared.Keys.DefaultIfEmpty(0).Max() + 1
                    _prepared(handle) = CStr(ps(2).Value) : ps(0).Value = handle
                    If procId = 13 Then _session.Execute(CStr(ps(2).Value), ps.Skip(3).ToList(), Me)
                Case 12 : _session.Execute(_prepared(CInt(ps(0).Value)), ps.Skip(1).ToList(), Me) ' sp_execute
                Case 15 : _prepared.Remove(CInt(ps(0).Value)) ' sp_unprepare
                Case Else : Throw New SqlServerError(2812, "Could not find stored procedure with id " & procId & ".")
            End Select
            Return 0
        End Function

        ''' <summary>Gives the arguments the types declared in @params ("@a int, @b nvarchar(4000) output"), as SqlClient sizes them.</summary>
        Private Shared Sub ApplyDeclarations(declarations As Object, args As IEnumerable(Of SqlParam))
            Dim types As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
            Dim s = TryCast(declarations, String) & ",", depth = 0, start = 0
            For i = 0 To s.Length - 1
                If s(i) = "("c Then depth += 1
                If s(i) = ")"c Then depth -= 1
                If s(i) <> ","c OrElse depth <> 0 Then Continue For
                Dim parts = s.Substring(start, i - start).Trim().Split(New Char() {" "c, ControlChars.Tab}, 2, StringSplitOptions.RemoveEmptyEntries)
                If parts.Length = 2 Then types(parts(0)) = Regex.Replace(parts(1), "\s+(output|out)\s*$", "", RegexOptions.IgnoreCase).Trim()
                start = i + 1
            Next
            For Each p In args
                Dim t As String = Nothing
                If types.TryGetValue(p.Name, t) Then p.SqlType = t
            Next
        End Sub

        ''' <summary>Transaction manager request: begin (5), commit (7), rollback (8), save (9).</summary>
        Private Sub TransactionRequest(r As TdsReader)
            _doneToken = DONE
            Dim req = r.U16(), wasIn = _session.InTransaction
            Dim ok = Guarded(
                Sub()
                    Select Case req
                        Case 5 : _session.BeginTransaction()
                        Case 7, 8
                            Dim name = r.Str(r.U8() \ 2), flags = If(r.AtEnd, 0, r.U8()) ' SqlClient sends the name length in bytes
                            If req = 8 AndAlso name <> "" Then
                                _session.Execute("ROLLBACK TRANSACTION [" & name.Replace("]", "]]") & "]", New List(Of SqlParam), Me)
                            ElseIf req = 7 Then
                                _session.CommitTransaction()
                            Else
                                _session.RollbackTransaction()
                            End If
                            If (flags And 1) <> 0 Then
                                SyncState(wasIn, _session.Database, CByte(If(req = 7, 9, 10)))
                                wasIn = _session.InTransaction
                                _session.BeginTransaction()
                            End If
                        Case 9 : _session.Execute("SAVE TRANSACTION [" & r.Str(r.U8() \ 2).Replace("]", "]]") & "]", New List(Of SqlParam), Me)
                        Case Else : Throw New SqlServerError(3933, "Transaction manager request " & req & " is not supported.")
                    End Select
                End Sub)
            SyncState(wasIn, _session.Database, CByte(If(req = 8, 10, 9)))
            Finish(ok)
        End Sub

        ''' <summary>Runs engine work; an error becomes an ERROR token and False.</summary>
        Private Function Guarded(work As Action) As Boolean
            Try
                work()
                Return True
            Catch ex As SqlServerError
                FlushPending()
                WriteMessage(&HAA, ex.Number, ex.State, ex.Severity, ex.Message)
            Catch ex As Exception When Not (TypeOf ex Is IOException OrElse TypeOf ex Is SocketException OrElse TypeOf ex Is ObjectDisposedException)
                FlushPending()
                WriteMessage(&HAA, 50000, 1, 16, ex.Message)
            End Try
            Return False
        End Function

        ''' <summary>Ends a batch or transaction request with its final DONE.</summary>
        Private Sub Finish(ok As Boolean)
            If ok AndAlso _pending Then
                FlushPending(True)
            Else
                FlushPending()
                WriteDone(DONE, If(ok, 0, 2), 0, 0)
            End If
            _w.EndMessage()
        End Sub

        ''' <summary>Tells the client of a transaction begun or ended, or a database changed, by the work just done.</summary>
        Private Sub SyncState(wasIn As Boolean, oldDb As String, endType As Byte)
            Dim isIn = _session.InTransaction
            If isIn AndAlso Not wasIn Then _tranId += 1 : EnvChange(8, Descriptor(), {0})
            If wasIn AndAlso Not isIn Then EnvChange(endType, {0}, Descriptor())
            If _session.Database <> oldDb Then EnvChange(1, BVar(_session.Database), BVar(oldDb))
        End Sub

        Private Function Descriptor() As Byte()
            Return New Byte() {8}.Concat(BitConverter.GetBytes(_tranId)).ToArray()
        End Function

        Public Sub ResultSet(columns As IList(Of ResultColumn), rows As IEnumerable(Of Object())) Implements IResultSink.ResultSet
            If columns.Count = 0 Then Return
            FlushPending()
            Dim types = columns.Select(Function(c) TdsType.FromSqlType(c.SqlType)).ToArray()
            _w.U8(&H81) : _w.Num(types.Length, 2)
            For i = 0 To types.Length - 1
                _w.Num(0, 4) : _w.Num(If(columns(i).Nullable, 9, 8) Or If(columns(i).IsIdentity, &H10, 0), 2) ' user type; flags: nullable, updatable unknown, identity
                types(i).WriteInfo(_w)
                Dim name = If(columns(i).Name, "")
                _w.BVarChar(name.Substring(0, Math.Min(name.Length, 128)))
            Next
            If columns.Any(Function(c) c.BaseTable IsNot Nothing) Then WriteBrowseInfo(columns)
            Dim n = 0L
            For Each row In If(rows, Enumerable.Empty(Of Object()))
                _w.U8(&HD1)
                For i = 0 To types.Length - 1 : types(i).WriteValue(_w, row(i)) : Next
                n += 1
            Next
            _pending = True : _pendingFromRows = True : _pendingSelect = True : _pendingCount = n
        End Sub

        ''' <summary>Browse mode: TABNAME (each base table, a one-part name) and COLINFO (each column's table, or an
        ''' expression; key; base name when it differs), as SQL Server sends them between COLMETADATA and the rows.</summary>
        Private Sub WriteBrowseInfo(columns As IList(Of ResultColumn))
            Dim tables = columns.Where(Function(c) c.BaseTable IsNot Nothing).Select(Function(c) c.BaseTable).Distinct(StringComparer.OrdinalIgnoreCase).ToList()
            _w.U8(&HA4) : _w.Num(tables.Sum(Function(t) 3 + t.Length * 2), 2)
            For Each t In tables
                _w.U8(1) : _w.UsVarChar(t)
            Next
            Dim info As New List(Of Byte)
            For i = 0 To columns.Count - 1
                Dim c = columns(i)
                Dim table = If(c.BaseTable Is Nothing, 0, tables.FindIndex(Function(t) t.Equals(c.BaseTable, StringComparison.OrdinalIgnoreCase)) + 1)
                Dim renamed = table > 0 AndAlso Not c.BaseColumn.Equals(c.Name)
                info.AddRange({CByte(i + 1), CByte(table), CByte(If(table = 0, &H4, 0) Or If(c.IsKey, &H8, 0) Or If(renamed, &H20, 0))})
                If renamed Then info.Add(CByte(c.BaseColumn.Length)) : info.AddRange(Encoding.Unicode.GetBytes(c.BaseColumn))
            Next
            _w.U8(&HA5) : _w.Num(info.Count, 2) : _w.Bytes(info.ToArray())
        End Sub

        Public Sub StatementDone(rowCount As Long?) Implements IResultSink.StatementDone
            If _pending AndAlso _pendingFromRows Then
                _pendingFromRows = False
                If rowCount.HasValue Then _pendingCount = rowCount
                Return
            End If
            FlushPending()
            _pending = True : _pendingSelect = False : _pendingCount = rowCount
        End Sub

        Public Sub Message(text As String) Implements IResultSink.Message
            FlushPending()
            WriteMessage(&HAB, 0, 1, 0, text)
        End Sub

        Private Sub FlushPending(Optional final As Boolean = False)
            If Not _pending Then Return
            _pending = False : _pendingFromRows = False
            WriteDone(_doneToken, If(final, 0, 1) Or If(_pendingCount.HasValue, &H10, 0), If(_pendingSelect, &HC1, 0), If(_pendingCount, 0))
        End Sub

        Private Sub WriteDone(token As Byte, status As Integer, curCmd As Integer, count As Long)
            _w.U8(token) : _w.Num(status, 2) : _w.Num(curCmd, 2) : _w.Num(count, 8)
        End Sub

        ''' <summary>An ERROR (0xAA) or INFO (0xAB) token.</summary>
        Private Sub WriteMessage(token As Byte, number As Integer, state As Byte, severity As Byte, text As String)
            Dim server = Environment.MachineName
            text = If(text, "")
            If text.Length > 4000 Then text = text.Substring(0, 4000)
            _w.U8(token) : _w.Num(4 + 1 + 1 + 2 + text.Length * 2 + 1 + server.Length * 2 + 1 + _procName.Length * 2 + 4, 2)
            _w.Num(number, 4) : _w.U8(state) : _w.U8(severity) : _w.UsVarChar(text)
            _w.BVarChar(server) : _w.BVarChar(_procName) : _w.Num(1, 4)
        End Sub

        ''' <summary>ENVCHANGE (0xE3); the values come with their length prefix.</summary>
        Private Sub EnvChange(type As Byte, newValue As Byte(), oldValue As Byte())
            _w.U8(&HE3) : _w.Num(1 + newValue.Length + oldValue.Length, 2) : _w.U8(type)
            _w.Bytes(newValue) : _w.Bytes(oldValue)
        End Sub

        Private Shared Function BVar(s As String) As Byte()
            Return New Byte() {CByte(s.Length)}.Concat(Encoding.Unicode.GetBytes(s)).ToArray()
        End Function
    End Class

End Namespace
