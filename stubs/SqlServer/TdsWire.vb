' Part of a stand-in for Microsoft SQL Server: TDS packets (MS-TDS 2.2.3), read into messages and written in packets.

Namespace SqlServerStandIn

    ''' <summary>One client message (all its packets joined) and a cursor over it.</summary>
    Friend Class TdsReader
        Public ReadOnly Data As Byte()
        Public Pos As Integer

        Public Sub New(data As Byte())
            Me.Data = data
        End Sub

        ''' <summary>Reads packets up to the one with the EOM bit; Nothing when the client has gone.</summary>
        Public Shared Function ReadMessage(s As Stream, ByRef type As Byte, ByRef status As Byte) As TdsReader
            Dim ms As New MemoryStream(), hdr(7) As Byte, first = True
            Do
                If Not ReadFull(s, hdr) Then Return Nothing
                If first Then type = hdr(0) : status = hdr(1) : first = False
                Dim body((CInt(hdr(2)) << 8 Or hdr(3)) - 9) As Byte
                If Not ReadFull(s, body) Then Return Nothing
                ms.Write(body, 0, body.Length)
            Loop Until (hdr(1) And 1) <> 0
            Return New TdsReader(ms.ToArray())
        End Function

        Private Shared Function ReadFull(s As Stream, buf As Byte()) As Boolean
            Dim got = 0
            While got < buf.Length
                Dim n = s.Read(buf, got, buf.Length - got)
                If n <= 0 Then Return False
                got += n
            End While
            Return True
        End Function

        Public ReadOnly Property AtEnd As Boolean
            Get
                Return Pos >= Data.Length
            End Get
        End Property

        Public Function U8() As Byte
            Pos += 1
            Return Data(Pos - 1)
        End Function

        Public Function U16() As Integer
            Pos += 2
            Return BitConverter.ToUInt16(Data, Pos - 2)
        End Function

        Public Function I32() As Integer
            Pos += 4
            Return BitConverter.ToInt32(Data, Pos - 4)
        End Function

        Public Function Bytes(n As Integer) As Byte()
            Dim b(n - 1) As Byte
            Array.Copy(Data, Pos, b, 0, n)
            Pos += n
            Return b
        End Function

        Public Function Str(chars As Integer) As String
            Pos += chars * 2
            Return Encoding.Unicode.GetString(Data, Pos - chars * 2, chars * 2)
        End Function

        Public Function BVarChar() As String
            Return Str(U8())
        End Function

        ''' <summary>A PLP value (8-byte length, chunks, 0 terminator); Nothing for PLP_NULL.</summary>
        Public Function Plp() As Byte()
            Pos += 8
            If BitConverter.ToInt64(Data, Pos - 8) = -1 Then Return Nothing
            Dim ms As New MemoryStream()
            Do
                Dim n = I32()
                If n = 0 Then Exit Do
                ms.Write(Data, Pos, n)
                Pos += n
            Loop
            Return ms.ToArray()
        End Function

        ''' <summary>Skips ALL_HEADERS (transaction descriptor, notifications, trace).</summary>
        Public Sub SkipAllHeaders()
            Pos += BitConverter.ToInt32(Data, Pos)
        End Sub
    End Class

    ''' <summary>Writes one server message (type 4, tabular result), cut into packets of the negotiated size.</summary>
    Friend Class TdsWriter
        Private ReadOnly _s As Stream
        Private _buf(4095) As Byte
        Private _pos As Integer = 8
        Private _id As Integer = 1
        Public PacketSize As Integer = 4096

        Public Sub New(s As Stream)
            _s = s
        End Sub

        Public Sub U8(b As Byte)
            If _pos = _buf.Length Then Send(False)
            _buf(_pos) = b
            _pos += 1
        End Sub

        Public Sub Bytes(b As Byte())
            Dim done = 0
            While done < b.Length
                If _pos = _buf.Length Then Send(False)
                Dim n = Math.Min(b.Length - done, _buf.Length - _pos)
                Array.Copy(b, done, _buf, _pos, n)
                _pos += n : done += n
            End While
        End Sub

        ''' <summary>The n low bytes of v, little-endian.</summary>
        Public Sub Num(v As Long, n As Integer)
            For i = 0 To n - 1
                U8(CByte((v >> (8 * i)) And &HFF))
            Next
        End Sub

        Public Sub BVarChar(s As String)
            U8(CByte(s.Length))
            Bytes(Encoding.Unicode.GetBytes(s))
        End Sub

        Public Sub UsVarChar(s As String)
            Num(s.Length, 2)
            Bytes(Encoding.Unicode.GetBytes(s))
        End Sub

        Public Sub EndMessage()
            Send(True)
            _s.Flush()
            _id = 1
            If _buf.Length <> PacketSize Then ReDim _buf(PacketSize - 1)
        End Sub

        Private Sub Send(last As Boolean)
            _buf(0) = 4 : _buf(1) = CByte(If(last, 1, 0))
            _buf(2) = CByte(_pos >> 8) : _buf(3) = CByte(_pos And &HFF)
            ' The SPID field is always 51 here, whereas SQL Server writes the session's own
            ' process ID.
            _buf(4) = 0 : _buf(5) = 51 : _buf(6) = CByte(_id) : _buf(7) = 0
            _s.Write(_buf, 0, _pos)
            _id = (_id + 1) And &HFF
            _pos = 8
        End Sub
    End Class

End Namespace
