' Part of a stand-in for Microsoft SQL Server: TDS data types (MS-TDS 2.2.5), their TYPE_INFO and values.

Namespace SqlServerStandIn

    ''' <summary>
    ''' Every character type is described with this one fixed collation, whereas SQL Server sends
    ''' each column's own collation.
    ''' </summary>
    Friend Class TdsType
        Public Const INTN As Byte = &H26, BITN As Byte = &H68, FLTN As Byte = &H6D, MONEYN As Byte = &H6E,
            DATETIMN As Byte = &H6F, DECIMALN As Byte = &H6A, NUMERICN As Byte = &H6C, DATEN As Byte = &H28,
            TIMEN As Byte = &H29, DATETIME2N As Byte = &H2A, DTOFFSETN As Byte = &H2B, GUIDN As Byte = &H24,
            BIGVARCHR As Byte = &HA7, BIGCHAR As Byte = &HAF, NVARCHAR As Byte = &HE7, NCHAR As Byte = &HEF,
            BIGVARBIN As Byte = &HA5, BIGBINARY As Byte = &HAD, TEXT As Byte = &H23, NTEXT As Byte = &H63,
            IMAGE As Byte = &H22, XML As Byte = &HF1, SSVARIANT As Byte = &H62
        ''' <summary>SQL_Latin1_General_CP1_CI_AS.</summary>
        Public Shared ReadOnly Collation As Byte() = {&H9, &H4, &HD0, &H0, &H34}
        Private Shared ReadOnly Ansi As Encoding = GetAnsi()
        Private Shared ReadOnly Inv As CultureInfo = CultureInfo.InvariantCulture
        Private Shared ReadOnly Epoch1900 As New DateTime(1900, 1, 1)

        Public Code As Byte
        ''' <summary>Maximum length in bytes; &amp;HFFFF for (max), sent as PLP.</summary>
        Public Length As Integer
        Public Precision As Byte
        Public Scale As Byte

        Public Sub New(code As Byte, Optional length As Integer = 0, Optional precision As Integer = 0, Optional scale As Integer = 0)
            Me.Code = code : Me.Length = length : Me.Precision = CByte(precision) : Me.Scale = CByte(scale)
        End Sub

        Private Shared Function GetAnsi() As Encoding
            Try
                Return Encoding.GetEncoding(1252)
            Catch ex As Exception
                Return Encoding.GetEncoding(28591)
            End Try
        End Function

        Private ReadOnly Property IsUnicode As Boolean
            Get
                Return Code = NVARCHAR OrElse Code = NCHAR OrElse Code = NTEXT OrElse Code = XML
            End Get
        End Property

        Private ReadOnly Property IsShortLen As Boolean
            Get
                Return Code = BIGVARCHR OrElse Code = BIGCHAR OrElse Code = NVARCHAR OrElse Code = NCHAR OrElse
                    Code = BIGVARBIN OrElse Code = BIGBINARY
            End Get
        End Property

        Private ReadOnly Property IsPlp As Boolean
            Get
                Return Code = XML OrElse (IsShortLen AndAlso Length = &HFFFF)
            End Get
        End Property

        ''' <summary>The TDS type for a SQL Server type name such as "nvarchar(50)" or "decimal(18,2)".</summary>
        Public Shared Function FromSqlType(sqlType As String) As TdsType
            Dim s = If(sqlType, "").ToLowerInvariant().Replace(" ", "")
            Dim p = s.IndexOf("("c), name = If(p < 0, s, s.Substring(0, p))
            Dim args = If(p < 0, New String() {}, s.Substring(p + 1).TrimEnd(")"c).Split(","c))
            Dim n = -1, sc = 0
            If args.Length > 0 AndAlso Not Integer.TryParse(args(0), n) Then n = &HFFFF
            If args.Length > 1 Then Integer.TryParse(args(1), sc)
            ' Any name not matched below becomes nvarchar. That includes ntext, xml and unknown
            ' names. SQL Server instead keeps ntext and xml as their own types and rejects a type
            ' name it does not know.
            Select Case name
                Case "tinyint" : Return New TdsType(INTN, 1)
                Case "smallint" : Return New TdsType(INTN, 2)
                Case "int" : Return New TdsType(INTN, 4)
                Case "bigint" : Return New TdsType(INTN, 8)
                Case "bit" : Return New TdsType(BITN, 1)
                Case "real" : Return New TdsType(FLTN, 4)
                Case "float" : Return New TdsType(FLTN, If(n > 0 AndAlso n <= 24, 4, 8))
                Case "smallmoney" : Return New TdsType(MONEYN, 4)
                Case "money" : Return New TdsType(MONEYN, 8)
                Case "smalldatetime" : Return New TdsType(DATETIMN, 4)
                Case "datetime" : Return New TdsType(DATETIMN, 8)
                Case "date" : Return New TdsType(DATEN, 3)
                Case "time" : Return New TdsType(TIMEN, 0, 0, If(n < 0, 7, n))
                Case "datetime2" : Return New TdsType(DATETIME2N, 0, 0, If(n < 0, 7, n))
                Case "datetimeoffset" : Return New TdsType(DTOFFSETN, 0, 0, If(n < 0, 7, n))
                Case "decimal", "numeric", "dec"
                    ' An explicit precision of 0 or above 38 quietly becomes 18 here, whereas SQL
                    ' Server rejects it. When no precision is given, 18 is SQL Server's default
                    ' too.
                    Dim prec = If(n < 1 OrElse n > 38, 18, n)
                    Return New TdsType(If(name = "numeric", NUMERICN, DECIMALN), If(prec <= 9, 5, If(prec <= 19, 9, If(prec <= 28, 13, 17))), prec, sc)
                Case "uniqueidentifier" : Return New TdsType(GUIDN, 16)
                Case "sql_variant" : Return New TdsType(SSVARIANT, 8016)
                Case "rowversion", "timestamp" : Return New TdsType(BIGBINARY, 8)
                Case "sysname" : Return New TdsType(NVARCHAR, 256)
                Case "varchar" : Return Sized(BIGVARCHR, BIGVARCHR, n, 1)
                Case "char" : Return Sized(BIGCHAR, BIGVARCHR, n, 1)
                Case "nchar" : Return Sized(NCHAR, NVARCHAR, n, 2)
                Case "varbinary" : Return Sized(BIGVARBIN, BIGVARBIN, n, 1)
                Case "binary" : Return Sized(BIGBINARY, BIGVARBIN, n, 1)
                ' text and image become varchar(max) and varbinary(max) here, while SQL Server
                ' keeps them as the separate text and image types.
                Case "text" : Return New TdsType(BIGVARCHR, &HFFFF)
                Case "image" : Return New TdsType(BIGVARBIN, &HFFFF)
                Case Else : Return Sized(NVARCHAR, NVARCHAR, n, 2) ' nvarchar, ntext, xml and anything unknown
            End Select
        End Function

        Private Shared Function Sized(code As Byte, varCode As Byte, n As Integer, width As Integer) As TdsType
            If n < 0 Then n = If(code = varCode, &HFFFF, 1)
            ' A size over 8000 bytes, such as char(9000) or nvarchar(5000), quietly becomes the
            ' (max) variable type here, whereas SQL Server rejects such a declaration.
            If n = &HFFFF OrElse n * width > 8000 Then Return New TdsType(varCode, &HFFFF)
            Return New TdsType(code, n * width)
        End Function

        ''' <summary>The declared type as SQL Server names it, for SqlParam.SqlType.</summary>
        Public Function SqlTypeName() As String
            Dim size = "(" & If(IsPlp, "max", CStr(If(IsUnicode, Length \ 2, Length))) & ")"
            Select Case Code
                Case INTN : Return If(Length = 1, "tinyint", If(Length = 2, "smallint", If(Length = 8, "bigint", "int")))
                Case BITN : Return "bit"
                Case FLTN : Return If(Length = 4, "real", "float")
                Case MONEYN : Return If(Length = 4, "smallmoney", "money")
                Case DATETIMN : Return If(Length = 4, "smalldatetime", "datetime")
                ' numeric is named decimal here, while SQL Server reports a numeric declaration as
                ' numeric.
                Case DECIMALN, NUMERICN : Return "decimal(" & Precision & "," & Scale & ")"
                Case DATEN : Return "date"
                Case TIMEN : Return "time(" & Scale & ")"
                Case DATETIME2N : Return "datetime2(" & Scale & ")"
                Case DTOFFSETN : Return "datetimeoffset(" & Scale & ")"
                Case GUIDN : Return "uniqueidentifier"
                Case BIGVARCHR : Return "varchar" & size
                Case BIGCHAR : Return "char" & size
                Case NVARCHAR : Return "nvarchar" & size
                Case NCHAR : Return "nchar" & size
                Case BIGVARBIN : Return "varbinary" & size
                Case BIGBINARY : Return "binary" & size
                Case TEXT : Return "text"
                Case NTEXT : Return "ntext"
                Case IMAGE : Return "image"
                Case XML : Return "xml"
                Case Else : Return "sql_variant"
            End Select
        End Function

        ''' <summary>Reads a TYPE_INFO of an RPC parameter.</summary>
        Public Shared Function Read(r As TdsReader) As TdsType
            Dim t As New TdsType(r.U8())
            Select Case t.Code
                Case INTN, BITN, FLTN, MONEYN, DATETIMN, GUIDN : t.Length = r.U8()
                Case DECIMALN, NUMERICN : t.Length = r.U8() : t.Precision = r.U8() : t.Scale = r.U8()
                Case DATEN
                Case TIMEN, DATETIME2N, DTOFFSETN : t.Scale = r.U8()
                Case BIGVARBIN, BIGBINARY : t.Length = r.U16()
                Case BIGVARCHR, BIGCHAR, NVARCHAR, NCHAR : t.Length = r.U16() : r.Pos += 5
                Case TEXT, NTEXT : t.Length = r.I32() : r.Pos += 5
                Case IMAGE : t.Length = r.I32()
                Case XML : If r.U8() = 1 Then r.BVarChar() : r.BVarChar() : r.Str(r.U16())
                ' Only the listed codes are accepted. The fixed-length types, such as the 4-byte
                ' int, and sql_variant are also valid RPC parameter types in SQL Server, but they
                ' raise 8009 here.
                Case Else : Throw New SqlServerError(8009, String.Format("The incoming tabular data stream (TDS) remote procedure call (RPC) protocol stream is incorrect. Data type 0x{0:X2} is unknown.", t.Code))
            End Select
            Return t
        End Function

        Public Sub WriteInfo(w As TdsWriter)
            w.U8(Code)
            Select Case Code
                Case INTN, BITN, FLTN, MONEYN, DATETIMN, GUIDN : w.U8(CByte(Length))
                Case DECIMALN, NUMERICN : w.U8(CByte(Length)) : w.U8(Precision) : w.U8(Scale)
                Case TIMEN, DATETIME2N, DTOFFSETN : w.U8(Scale)
                Case BIGVARCHR, BIGCHAR, NVARCHAR, NCHAR : w.Num(Length, 2) : w.Bytes(Collation)
                Case BIGVARBIN, BIGBINARY : w.Num(Length, 2)
                Case SSVARIANT : w.Num(Length, 4)
            End Select
        End Sub

        Public Function ReadValue(r As TdsReader) As Object
            Dim b As Byte(), n As Integer
            If IsPlp Then
                b = r.Plp()
            ElseIf Code = TEXT OrElse Code = NTEXT OrElse Code = IMAGE Then
                n = r.I32() : b = If(n < 0, Nothing, r.Bytes(n))
            ElseIf IsShortLen Then
                n = r.U16() : b = If(n = &HFFFF, Nothing, r.Bytes(n))
            Else
                n = r.U8() : b = If(n = 0, Nothing, r.Bytes(n))
            End If
            Return If(b Is Nothing, DBNull.Value, Decode(b))
        End Function

        Public Sub WriteValue(w As TdsWriter, v As Object)
            Dim b = Encode(v)
            If IsPlp Then
                w.Num(If(b Is Nothing, -1L, b.Length), 8)
                If b Is Nothing Then Return
                If b.Length > 0 Then w.Num(b.Length, 4) : w.Bytes(b)
                w.Num(0, 4)
                Return
            End If
            If Code = SSVARIANT Then
                w.Num(If(b Is Nothing, 0, b.Length), 4)
            ElseIf IsShortLen Then
                w.Num(If(b Is Nothing, &HFFFF, b.Length), 2)
            Else
                w.U8(CByte(If(b Is Nothing, 0, b.Length)))
            End If
            If b IsNot Nothing Then w.Bytes(b)
        End Sub

        ''' <summary>The bytes of a value without its length prefix; Nothing for NULL.</summary>
        Private Function Encode(v As Object) As Byte()
            If v Is Nothing OrElse TypeOf v Is DBNull Then Return Nothing
            Select Case Code
                Case INTN : Return Le(Convert.ToInt64(v, Inv), Length)
                Case BITN : Return {CByte(If(ToBool(v), 1, 0))}
                Case FLTN : Return If(Length = 4, BitConverter.GetBytes(Convert.ToSingle(v, Inv)), BitConverter.GetBytes(Convert.ToDouble(v, Inv)))
                Case MONEYN
                    Dim m = Decimal.ToInt64(Math.Round(Convert.ToDecimal(v, Inv) * 10000D))
                    Return If(Length = 4, Le(m, 4), Le(m >> 32, 4).Concat(Le(m, 4)).ToArray())
                Case DATETIMN
                    Dim d = ToDate(v), days = CLng((d.Date - Epoch1900).Days)
                    If Length = 4 Then Return Le(days, 2).Concat(Le(CLng(Math.Round(d.TimeOfDay.TotalMinutes)), 2)).ToArray()
                    Dim t = CLng(Math.Round(d.TimeOfDay.Ticks * 3 / 100000.0))
                    If t >= 25920000 Then days += 1 : t = 0
                    Return Le(days, 4).Concat(Le(t, 4)).ToArray()
                Case DECIMALN, NUMERICN : Return DecimalBytes(Convert.ToDecimal(v, Inv))
                Case DATEN : Return Le(ToDate(v).Ticks \ TimeSpan.TicksPerDay, 3)
                Case TIMEN : Return TimeBytes(ToTime(v))
                Case DATETIME2N
                    Dim d = ToDate(v)
                    Return TimeBytes(d.TimeOfDay).Concat(Le(d.Ticks \ TimeSpan.TicksPerDay, 3)).ToArray()
                Case DTOFFSETN
                    Dim o = ToDto(v), u = o.UtcDateTime
                    Return TimeBytes(u.TimeOfDay).Concat(Le(u.Ticks \ TimeSpan.TicksPerDay, 3)).Concat(Le(CLng(o.Offset.TotalMinutes), 2)).ToArray()
                Case GUIDN : Return ToGuid(v).ToByteArray()
                Case BIGVARBIN, BIGBINARY
                    If TypeOf v Is Guid Then Return DirectCast(v, Guid).ToByteArray()
                    Return If(TryCast(v, Byte()), Encoding.UTF8.GetBytes(ToStr(v)))
                Case SSVARIANT : Return VariantBytes(v)
                Case Else : Return If(IsUnicode, Encoding.Unicode, Ansi).GetBytes(ToStr(v))
            End Select
        End Function

        Private Function Decode(b As Byte()) As Object
            Select Case Code
                Case INTN
                    Select Case b.Length
                        Case 1 : Return b(0)
                        Case 2 : Return BitConverter.ToInt16(b, 0)
                        Case 4 : Return BitConverter.ToInt32(b, 0)
                        Case Else : Return BitConverter.ToInt64(b, 0)
                    End Select
                Case BITN : Return b(0) <> 0
                Case FLTN : Return If(b.Length = 4, CObj(BitConverter.ToSingle(b, 0)), BitConverter.ToDouble(b, 0))
                Case MONEYN : Return If(b.Length = 4, BitConverter.ToInt32(b, 0), (CLng(BitConverter.ToInt32(b, 0)) << 32) Or BitConverter.ToUInt32(b, 4)) / 10000D
                Case DATETIMN
                    If b.Length = 4 Then Return Epoch1900.AddDays(BitConverter.ToUInt16(b, 0)).AddMinutes(BitConverter.ToUInt16(b, 2))
                    Return Epoch1900.AddDays(BitConverter.ToInt32(b, 0)).AddTicks(CLng(Math.Round(BitConverter.ToUInt32(b, 4) * 100000.0 / 3)))
                Case DECIMALN, NUMERICN
                    Dim m(15) As Byte
                    Array.Copy(b, 1, m, 0, b.Length - 1)
                    ' A value needing more than 96 bits, or a scale above 28, raises 8115 here
                    ' because a .NET Decimal cannot hold it, although SQL Server stores up to 38
                    ' digits.
                    If BitConverter.ToInt32(m, 12) <> 0 OrElse Scale > 28 Then Throw New SqlServerError(8115, "Arithmetic overflow error converting numeric to data type numeric.")
                    Return New Decimal(BitConverter.ToInt32(m, 0), BitConverter.ToInt32(m, 4), BitConverter.ToInt32(m, 8), b(0) = 0, Scale)
                Case DATEN : Return New DateTime(LeRead(b, 0, 3) * TimeSpan.TicksPerDay)
                Case TIMEN : Return New TimeSpan(LeRead(b, 0, b.Length) * TimeUnit)
                Case DATETIME2N : Return New DateTime(LeRead(b, b.Length - 3, 3) * TimeSpan.TicksPerDay + LeRead(b, 0, b.Length - 3) * TimeUnit)
                Case DTOFFSETN
                    Dim off = BitConverter.ToInt16(b, b.Length - 2)
                    Dim utc = LeRead(b, b.Length - 5, 3) * TimeSpan.TicksPerDay + LeRead(b, 0, b.Length - 5) * TimeUnit
                    Return New DateTimeOffset(utc + off * TimeSpan.TicksPerMinute, TimeSpan.FromMinutes(off))
                Case GUIDN : Return New Guid(b)
                Case BIGVARBIN, BIGBINARY, IMAGE : Return b
                Case Else : Return If(IsUnicode, Encoding.Unicode, Ansi).GetString(b)
            End Select
        End Function

        ''' <summary>100-ns ticks per unit of a time with this scale.</summary>
        Private ReadOnly Property TimeUnit As Long
            Get
                Return CLng(10 ^ (7 - Scale))
            End Get
        End Property

        Private Function TimeBytes(t As TimeSpan) As Byte()
            Return Le(t.Ticks \ TimeUnit, If(Scale <= 2, 3, If(Scale <= 4, 4, 5)))
        End Function

        ''' <summary>Sign byte and the unscaled integer, little-endian, in Length bytes.</summary>
        Private Function DecimalBytes(d As Decimal) As Byte()
            d = Math.Round(d, Math.Min(CInt(Scale), 28))
            Dim bits = Decimal.GetBits(d), m(16) As Byte
            m(0) = CByte(If(d < 0, 0, 1))
            Buffer.BlockCopy(bits, 0, m, 1, 12)
            For k = (bits(3) >> 16) And &HFF To Scale - 1
                Dim c = 0
                For i = 1 To 16
                    c += m(i) * 10 : m(i) = CByte(c And &HFF) : c >>= 8
                Next
            Next
            ' A value wider than the declared precision is sent in more bytes instead of failing,
            ' whereas SQL Server raises an arithmetic overflow for it.
            Dim n = Length ' grows when the value is wider than the declared precision allows
            While n < 17 AndAlso m.Skip(n).Any(Function(x) x <> 0) : n += 4 : End While
            Return m.Take(n).ToArray()
        End Function

        ''' <summary>A sql_variant value: base type, property bytes, data (MS-TDS 2.2.5.5.4).</summary>
        Private Shared Function VariantBytes(v As Object) As Byte()
            Dim name = "nvarchar(4000)", code = NVARCHAR
            Select Case Type.GetTypeCode(v.GetType())
                Case TypeCode.Int32 : name = "int" : code = &H38
                Case TypeCode.Int64 : name = "bigint" : code = &H7F
                Case TypeCode.Int16 : name = "smallint" : code = &H34
                Case TypeCode.Byte : name = "tinyint" : code = &H30
                Case TypeCode.Boolean : name = "bit" : code = &H32
                Case TypeCode.Double : name = "float" : code = &H3E
                Case TypeCode.Single : name = "real" : code = &H3B
                Case TypeCode.DateTime : name = "datetime" : code = &H3D
                Case TypeCode.Decimal : name = "decimal(38," & ((Decimal.GetBits(CDec(v))(3) >> 16) And &HFF) & ")" : code = DECIMALN
                Case Else
                    If TypeOf v Is Guid Then
                        name = "uniqueidentifier" : code = GUIDN
                    ElseIf TypeOf v Is Byte() Then
                        name = "varbinary(8000)" : code = BIGVARBIN
                    End If
            End Select
            Dim t = FromSqlType(name)
            Dim props As Byte() = If(code = DECIMALN, {t.Precision, t.Scale},
                If(code = NVARCHAR, Collation.Concat(Le(8000, 2)).ToArray(), If(code = BIGVARBIN, Le(8000, 2), New Byte() {})))
            Return {code, CByte(props.Length)}.Concat(props).Concat(t.Encode(v)).ToArray()
        End Function

        Private Shared Function Le(v As Long, n As Integer) As Byte()
            Dim b(n - 1) As Byte
            For i = 0 To n - 1 : b(i) = CByte((v >> (8 * i)) And &HFF) : Next
            Return b
        End Function

        Private Shared Function LeRead(b As Byte(), at As Integer, n As Integer) As Long
            Dim v = 0L
            For i = n - 1 To 0 Step -1 : v = (v << 8) Or b(at + i) : Next
            Return v
        End Function

        Private Shared Function ToStr(v As Object) As String
            Return Convert.ToString(v, Inv)
        End Function

        Private Shared Function ToBool(v As Object) As Boolean
            If TypeOf v Is String Then Return CStr(v) = "1" OrElse CStr(v).Equals("true", StringComparison.OrdinalIgnoreCase)
            Return Convert.ToBoolean(v, Inv)
        End Function

        Private Shared Function ToDate(v As Object) As DateTime
            If TypeOf v Is DateTimeOffset Then Return DirectCast(v, DateTimeOffset).DateTime
            Return Convert.ToDateTime(v, Inv)
        End Function

        Private Shared Function ToTime(v As Object) As TimeSpan
            If TypeOf v Is TimeSpan Then Return DirectCast(v, TimeSpan)
            If TypeOf v Is DateTime Then Return DirectCast(v, DateTime).TimeOfDay
            Return TimeSpan.Parse(ToStr(v), Inv)
        End Function

        Private Shared Function ToDto(v As Object) As DateTimeOffset
            If TypeOf v Is DateTimeOffset Then Return DirectCast(v, DateTimeOffset)
            If TypeOf v Is DateTime Then Return New DateTimeOffset(DirectCast(v, DateTime).Ticks, TimeSpan.Zero)
            Return DateTimeOffset.Parse(ToStr(v), Inv)
        End Function

        Private Shared Function ToGuid(v As Object) As Guid
            If TypeOf v Is Guid Then Return DirectCast(v, Guid)
            If TypeOf v Is Byte() Then Return New Guid(DirectCast(v, Byte()))
            Return New Guid(ToStr(v))
        End Function
    End Class

End Namespace
