' Stand-in for Microsoft SQL Server (not the real product): T-SQL types, conversions and built-in functions.

Namespace SqlServerStandIn

    Friend Module SqlTypes
        Private ReadOnly Inv As CultureInfo = CultureInfo.InvariantCulture

        Friend Function BaseType(t As String) As String
            If t Is Nothing Then Return ""
            Dim i = t.IndexOf("("c)
            Return If(i < 0, t, t.Substring(0, i)).Trim().ToLowerInvariant()
        End Function

        Friend Function IsString(t As String) As Boolean
            Return {"char", "varchar", "nchar", "nvarchar", "text", "ntext", "xml", "sysname"}.Contains(BaseType(t))
        End Function

        Friend Function IsDate(t As String) As Boolean
            Return {"datetime", "date", "smalldatetime", "datetime2", "datetimeoffset"}.Contains(BaseType(t))
        End Function

        Friend Function IsNumeric(t As String) As Boolean
            Return Precedence(t) > 0
        End Function

        ''' <summary>SQL Server's data type precedence among numbers (higher wins); 0 when not a number.</summary>
        Friend Function Precedence(t As String) As Integer
            Return Array.IndexOf({"bit", "tinyint", "smallint", "int", "bigint", "smallmoney", "money", "numeric", "decimal", "real", "float"}, BaseType(t)) + 1
        End Function

        ''' <summary>A declared type as the engine reports it: lower case, SQL Server's defaults filled in.</summary>
        Friend Function Canonical(t As String) As String
            If String.IsNullOrEmpty(t) Then Return Nothing
            t = t.Replace(" ", "").ToLowerInvariant().Replace("(-1)", "(max)")
            Dim b = BaseType(t)
            Select Case b
                Case "integer" : Return "int"
                Case "sysname" : Return "nvarchar(128)"
                Case "decimal", "numeric" : Return If(t = b, b & "(18,0)", t)
                Case "char", "varchar", "nchar", "nvarchar", "binary", "varbinary" : Return If(t = b, b & "(1)", t)
            End Select
            Return t
        End Function

        ''' <summary>Size of a char/binary type: its length, -1 for max, Nothing otherwise.</summary>
        Friend Function TypeLength(t As String) As Integer?
            Dim i = t.IndexOf("("c)
            If i < 0 OrElse Not (IsString(t) OrElse BaseType(t).Contains("binary")) Then Return Nothing
            Dim s = t.Substring(i + 1).TrimEnd(")"c)
            Return If(s = "max", -1, CInt(s))
        End Function

        Private Function Scale(t As String) As Integer
            Dim i = t.IndexOf(","c)
            If BaseType(t).EndsWith("money") Then Return 4
            Return If(i < 0, 0, CInt(t.Substring(i + 1).TrimEnd(")"c)))
        End Function

        Private Function ConvError(v As Object, t As String) As SqlServerError
            If TypeOf v Is String Then
                If BaseType(t) = "uniqueidentifier" Then Return New SqlServerError(8169, "Conversion failed when converting from a character string to uniqueidentifier.")
                If IsDate(t) Then Return New SqlServerError(241, "Conversion failed when converting date and/or time from character string.")
                Return New SqlServerError(245, $"Conversion failed when converting the varchar value '{v}' to data type {BaseType(t)}.")
            End If
            Return New SqlServerError(529, $"Explicit conversion from data type {v.GetType().Name} to {BaseType(t)} is not allowed.")
        End Function

        ''' <summary>CAST/CONVERT: a value (as .NET or SQLite gives it) as the .NET value of type t.</summary>
        Friend Function Conv(v As Object, t As String, Optional style As Integer = 0, Optional strict As Boolean = False) As Object
            If v Is Nothing OrElse v Is DBNull.Value Then Return DBNull.Value
            Dim b = BaseType(t)
            Try
                Select Case b
                    Case "int", "bigint", "smallint", "tinyint"
                        Dim n As Long
                        If TypeOf v Is String Then
                            n = Long.Parse(CStr(v).Trim(), NumberStyles.AllowLeadingSign, Inv)
                        ElseIf TypeOf v Is Boolean Then
                            n = If(CBool(v), 1, 0)
                        ElseIf TypeOf v Is DateTime Then
                            ' Whole days are counted down with Floor here, so 1900-01-01 18:00
                            ' gives 0. SQL Server rounds a datetime to the nearest day when
                            ' casting to int and gives 1 for that value.
                            n = CLng(Math.Floor((CDate(v) - New DateTime(1900, 1, 1)).TotalDays))
                        Else
                            n = CLng(Math.Truncate(Convert.ToDecimal(v)))
                        End If
                        Select Case b
                            Case "int" : Return CInt(n)
                            Case "smallint" : Return CShort(n)
                            Case "tinyint" : Return CByte(n)
                        End Select
                        Return n
                    Case "bit"
                        If TypeOf v Is String Then
                            Dim s = CStr(v).Trim()
                            If s.Equals("true", StringComparison.OrdinalIgnoreCase) Then Return True
                            If s.Equals("false", StringComparison.OrdinalIgnoreCase) Then Return False
                            Return Decimal.Parse(s, Inv) <> 0
                        End If
                        Return Convert.ToDecimal(v) <> 0
                    Case "decimal", "numeric", "money", "smallmoney"
                        Dim d = If(TypeOf v Is String, Decimal.Parse(CStr(v).Trim(), NumberStyles.Float, Inv), Convert.ToDecimal(v))
                        Return Decimal.Parse(Math.Round(d, Scale(t), MidpointRounding.AwayFromZero).ToString("F" & Scale(t), Inv), Inv)
                    Case "float" : Return If(TypeOf v Is String, Double.Parse(CStr(v), Inv), Convert.ToDouble(v))
                    Case "real" : Return If(TypeOf v Is String, Single.Parse(CStr(v), Inv), Convert.ToSingle(v))
                    Case "datetime", "date", "smalldatetime", "datetime2", "datetimeoffset"
                        Dim d As DateTime
                        If TypeOf v Is DateTime Then
                            d = CDate(v)
                        ElseIf TypeOf v Is String Then
                            d = ParseDate(CStr(v), style)
                        Else
                            d = New DateTime(1900, 1, 1).AddDays(Convert.ToDouble(v))
                        End If
                        Return If(b = "date", d.Date, d)
                    Case "uniqueidentifier" : Return If(TypeOf v Is Guid, v, Guid.Parse(CStr(v)))
                    Case "varbinary", "binary", "image"
                        If TypeOf v Is Byte() Then Return v
                        Return Text.Encoding.Unicode.GetBytes(CStr(v))
                    Case "time" : Return If(TypeOf v Is DateTime, CDate(v).TimeOfDay, TimeSpan.Parse(CStr(v)))
                End Select
                Dim str = ToText(v, style)
                ' A bare varchar or nvarchar becomes length 1 through Canonical, so CAST('abc' AS
                ' varchar) yields 'a' here. SQL Server gives a bare type in CAST or CONVERT a
                ' length of 30 and returns 'abc'.
                Dim len = TypeLength(Canonical(t))
                If len.HasValue AndAlso len.Value > 0 AndAlso str.Length > len.Value Then
                    If strict Then Throw New SqlServerError(8152, "String or binary data would be truncated.")
                    str = str.Substring(0, len.Value)
                End If
                Return str
            Catch ex As Exception When TypeOf ex Is FormatException OrElse TypeOf ex Is InvalidCastException
                Throw ConvError(v, t)
            Catch ex As OverflowException
                Throw New SqlServerError(8115, $"Arithmetic overflow error converting expression to data type {b}.")
            End Try
        End Function

        Private ReadOnly DateStyles As New Dictionary(Of Integer, String) From {
            {101, "MM/dd/yyyy"}, {103, "dd/MM/yyyy"}, {104, "dd.MM.yyyy"}, {105, "dd-MM-yyyy"}, {112, "yyyyMMdd"},
            {120, "yyyy-MM-dd HH:mm:ss"}, {121, "yyyy-MM-dd HH:mm:ss.fff"}, {23, "yyyy-MM-dd"}, {126, "yyyy-MM-ddTHH:mm:ss.fff"},
            {108, "HH:mm:ss"}, {111, "yyyy/MM/dd"}, {102, "yyyy.MM.dd"}, {110, "MM-dd-yyyy"}, {106, "dd MMM yyyy"}, {107, "MMM dd, yyyy"}}

        Friend Function ParseDate(s As String, style As Integer) As DateTime
            s = s.Trim()
            Dim f As String = Nothing
            If DateStyles.TryGetValue(style, f) Then
                Dim d As DateTime
                If DateTime.TryParseExact(s, {f, f & " HH:mm:ss", f & " HH:mm"}, Inv, DateTimeStyles.None, d) Then Return d
            End If
            Dim unseparated As DateTime
            If DateTime.TryParseExact(s, {"yyyyMMdd", "yyyyMMdd HH:mm", "yyyyMMdd HH:mm:ss", "yyyyMMdd HH:mm:ss.fff"}, Inv, DateTimeStyles.None, unseparated) Then Return unseparated
            Dim parsed = DateTime.Parse(s, Inv, DateTimeStyles.AllowWhiteSpaces Or DateTimeStyles.NoCurrentDateDefault)
            ' A time alone falls on 1900-01-01, as in SQL Server (not on today, nor on year 1, where NoCurrentDateDefault leaves it).
            Return If(parsed.Year = 1 AndAlso DateTime.Parse(s, Inv, DateTimeStyles.AllowWhiteSpaces).Year > 1, parsed.AddYears(1899), parsed)
        End Function

        ''' <summary>A value as text, as CONVERT(varchar, v, style) writes it.</summary>
        Friend Function ToText(v As Object, Optional style As Integer = 0) As String
            Select Case True
                Case TypeOf v Is DateTime
                    Dim d = CDate(v)
                    Dim f As String = Nothing
                    If DateStyles.TryGetValue(style, f) Then Return d.ToString(f, Inv)
                    Return d.ToString("MMM ", Inv) & d.Day.ToString().PadLeft(2) & d.ToString(" yyyy ", Inv) & d.ToString("h:mmtt", Inv).PadLeft(7)
                Case TypeOf v Is Boolean : Return If(CBool(v), "1", "0")
                Case TypeOf v Is Guid : Return v.ToString().ToUpperInvariant()
                ' Floats are written with up to 13 decimals here. SQL Server's default style
                ' writes at most six significant digits, so 1234567e0 becomes 1.23457e+006 there
                ' but 1234567 here.
                Case TypeOf v Is Double, TypeOf v Is Single : Return Convert.ToDouble(v).ToString("0.#############", Inv)
                Case TypeOf v Is Byte() : Return Text.Encoding.Unicode.GetString(CType(v, Byte()))
            End Select
            Return Convert.ToString(v, Inv)
        End Function

        ''' <summary>A value read from SQLite as the .NET value SqlClient gives for type t.</summary>
        Friend Function ToClr(v As Object, t As String) As Object
            If v Is Nothing OrElse v Is DBNull.Value Then Return DBNull.Value
            If IsDate(t) AndAlso TypeOf v Is String Then Return ParseDate(CStr(v), 121)
            If IsString(t) Then Return If(TypeOf v Is String, v, ToText(v))
            Try
                Return Conv(v, t, 121)
            Catch ex As SqlServerError
                Return If(TypeOf v Is String, v, ToText(v))
            End Try
        End Function

        ''' <summary>The type SQL Server gives values when nothing else tells it.</summary>
        Friend Function TypeOfValues(values As IEnumerable(Of Object)) As String
            Dim present = values.Where(Function(v) v IsNot DBNull.Value).ToList()
            If present.Count = 0 Then Return "int"
            If present.All(Function(v) TypeOf v Is Long) Then
                Return If(present.All(Function(v) CLng(v) >= Integer.MinValue AndAlso CLng(v) <= Integer.MaxValue), "int", "bigint")
            End If
            If present.All(Function(v) TypeOf v Is Long OrElse TypeOf v Is Double) Then Return "float"
            If present.All(Function(v) TypeOf v Is Byte()) Then Return "varbinary(max)"
            Return If(present.All(Function(v) ToText(v).Length <= 4000), "nvarchar(4000)", "nvarchar(max)")
        End Function

        Friend Function AsDate(v As Object) As DateTime
            If TypeOf v Is DateTime Then Return CDate(v)
            If TypeOf v Is String Then Return ParseDate(CStr(v), 121)
            Return New DateTime(1900, 1, 1).AddDays(Convert.ToDouble(v))
        End Function

        Friend Function DatePart(part As String, d As DateTime) As Integer
            Select Case part.ToLowerInvariant()
                Case "year", "yy", "yyyy" : Return d.Year
                Case "quarter", "qq", "q" : Return (d.Month + 2) \ 3
                Case "month", "mm", "m" : Return d.Month
                Case "dayofyear", "dy", "y" : Return d.DayOfYear
                Case "day", "dd", "d" : Return d.Day
                ' Weeks here always start on Sunday, whatever SET DATEFIRST says. SQL Server uses
                ' the session's DATEFIRST setting for week and weekday.
                Case "week", "wk", "ww" : Return (d.DayOfYear + CInt(New DateTime(d.Year, 1, 1).DayOfWeek) - 1) \ 7 + 1
                Case "weekday", "dw", "w" : Return CInt(d.DayOfWeek) + 1
                Case "hour", "hh" : Return d.Hour
                Case "minute", "mi", "n" : Return d.Minute
                Case "second", "ss", "s" : Return d.Second
                Case "millisecond", "ms" : Return d.Millisecond
            End Select
            Throw New SqlServerError(155, $"'{part}' is not a recognized datepart option.")
        End Function

        Friend Function DateAdd(part As String, n As Double, d As DateTime) As DateTime
            Select Case part.ToLowerInvariant()
                ' CInt rounds in the year, quarter and month cases, so DATEADD(month, 1.5, d) adds
                ' two months here. SQL Server truncates a fractional number and adds one.
                Case "year", "yy", "yyyy" : Return d.AddYears(CInt(n))
                Case "quarter", "qq", "q" : Return d.AddMonths(CInt(n) * 3)
                Case "month", "mm", "m" : Return d.AddMonths(CInt(n))
                Case "day", "dd", "d", "dayofyear", "dy", "y", "weekday", "dw", "w" : Return d.AddDays(Math.Truncate(n))
                Case "week", "wk", "ww" : Return d.AddDays(Math.Truncate(n) * 7)
                Case "hour", "hh" : Return d.AddHours(Math.Truncate(n))
                Case "minute", "mi", "n" : Return d.AddMinutes(Math.Truncate(n))
                Case "second", "ss", "s" : Return d.AddSeconds(Math.Truncate(n))
                Case "millisecond", "ms" : Return d.AddMilliseconds(Math.Truncate(n))
            End Select
            Throw New SqlServerError(155, $"'{part}' is not a recognized dateadd option.")
        End Function

        Friend Function DateDiff(part As String, a As DateTime, b As DateTime) As Long
            Select Case part.ToLowerInvariant()
                Case "year", "yy", "yyyy" : Return b.Year - a.Year
                Case "quarter", "qq", "q" : Return (b.Year - a.Year) * 4 + (b.Month - 1) \ 3 - (a.Month - 1) \ 3
                Case "month", "mm", "m" : Return (b.Year - a.Year) * 12 + b.Month - a.Month
                Case "day", "dd", "d", "dayofyear", "dy", "y" : Return CLng((b.Date - a.Date).TotalDays)
                Case "week", "wk", "ww" : Return CLng((b.Date.AddDays(-CInt(b.DayOfWeek)) - a.Date.AddDays(-CInt(a.DayOfWeek))).TotalDays) \ 7
                Case "hour", "hh" : Return b.Ticks \ TimeSpan.TicksPerHour - a.Ticks \ TimeSpan.TicksPerHour
                Case "minute", "mi", "n" : Return b.Ticks \ TimeSpan.TicksPerMinute - a.Ticks \ TimeSpan.TicksPerMinute
                Case "second", "ss", "s" : Return b.Ticks \ TimeSpan.TicksPerSecond - a.Ticks \ TimeSpan.TicksPerSecond
                Case "millisecond", "ms" : Return b.Ticks \ TimeSpan.TicksPerMillisecond - a.Ticks \ TimeSpan.TicksPerMillisecond
            End Select
            Throw New SqlServerError(155, $"'{part}' is not a recognized datediff option.")
        End Function
    End Module

    ''' <summary>CI_AS: text compared, sorted and grouped as SQL_Latin1_General_CP1_CI_AS does, without regard to case for every letter, accents significant.</summary>
    <SqliteFunction(Name:="CI_AS", FuncType:=FunctionType.Collation)>
    Friend Class CaseInsensitiveCollation
        Inherits SqliteFunction

        Public Overrides Function Compare(param1 As String, param2 As String) As Integer
            Return String.Compare(param1, param2, CultureInfo.InvariantCulture, CompareOptions.IgnoreCase)
        End Function
    End Class

    ''' <summary>tsql('name', args…): the T-SQL built-ins SQLite lacks, registered on every connection.</summary>
    <SqliteFunction(Name:="tsql", Arguments:=-1, FuncType:=FunctionType.Scalar)>
    Friend Class TsqlFunction
        Inherits SqliteFunction

        Public Overrides Function Invoke(args() As Object) As Object
            Try
                Return Session.ToDb(Evaluate(CStr(args(0)).ToLowerInvariant(), args.Skip(1).ToArray()))
            Catch ex As SqlServerError
                Session.PendingError = ex
                Return ex
            Catch ex As Exception
                Session.PendingError = New SqlServerError(40000, "stand-in: " & ex.Message)
                Return ex
            End Try
        End Function

        Private Shared Function Evaluate(name As String, a() As Object) As Object
            Dim isNull = Function(i As Integer) a.Length > i AndAlso a(i) Is DBNull.Value
            Select Case name
                Case "getdate" : Return DateTime.Now
                Case "getutcdate" : Return DateTime.UtcNow
                Case "newid" : Return Guid.NewGuid()
                Case "udf" : Return Session.Current.CallFunction(CStr(a(0)), a.Skip(1).ToArray())
                Case "objname"
                    Dim parts = ToText(a(0)).Replace("[", "").Replace("]", "").Split("."c)
                    Dim schema = If(parts.Length > 1, parts(parts.Length - 2), "")
                    Return If(schema = "" OrElse schema.Equals("dbo", StringComparison.OrdinalIgnoreCase) OrElse parts.Last().StartsWith("#"), parts.Last(), schema & "." & parts.Last())
                Case "typeid", "maxlen", "precision", "scale", "basetype", "charlen" : Return TypeInfo(name, If(CStr(a(0)) = "INTEGER", "int", Canonical(CStr(a(0)))))
                Case "like"
                    If a(0) Is DBNull.Value OrElse a(1) Is DBNull.Value Then Return DBNull.Value
                    Return If(Text.RegularExpressions.Regex.IsMatch(ToText(a(0)), LikeRegex(ToText(a(1)), If(a(2) Is DBNull.Value, Nothing, ToText(a(2)))),
                                                                    Text.RegularExpressions.RegexOptions.IgnoreCase Or Text.RegularExpressions.RegexOptions.Singleline), 1L, 0L)
                Case "concat" : Return String.Concat(a.Select(Function(x) If(x Is DBNull.Value, "", ToText(x))))
            End Select
            If a.Any(Function(x) x Is DBNull.Value) AndAlso name <> "cv" AndAlso name <> "cvs" AndAlso name <> "like" AndAlso name <> "isnumeric" AndAlso name <> "isdate" AndAlso name <> "charindex" Then Return DBNull.Value
            Select Case name
                Case "cv" : Return Conv(a(0), CStr(a(1)), If(a.Length > 2, CInt(a(2)), 0), a.Length > 3)
                Case "cvs"
                    Dim source = CStr(a(3))
                    If BaseType(source).EndsWith("money") AndAlso IsString(CStr(a(1))) AndAlso CInt(a(2)) = 0 Then source = "decimal(19,2)"
                    Return Conv(ToClr(a(0), source), CStr(a(1)), CInt(a(2)))
                Case "add"
                    If TypeOf a(0) Is String OrElse TypeOf a(1) Is String Then
                        If TypeOf a(0) Is String AndAlso TypeOf a(1) Is String Then Return CStr(a(0)) & CStr(a(1))
                        Dim s = If(TypeOf a(0) Is String, a(0), a(1))
                        Dim n = If(TypeOf a(0) Is String, a(1), a(0))
                        Dim num = Conv(s, If(TypeOf n Is Double, "float", "int"))
                        Return If(TypeOf n Is Double, CDbl(num) + CDbl(n), CLng(num) + CLng(n))
                    End If
                    If TypeOf a(0) Is Byte() Then Return CType(a(0), Byte()).Concat(CType(a(1), Byte())).ToArray()
                    If TypeOf a(0) Is Long AndAlso TypeOf a(1) Is Long Then Return CLng(a(0)) + CLng(a(1))
                    Return Convert.ToDouble(a(0)) + Convert.ToDouble(a(1))
                Case "div", "mod"
                    If Convert.ToDouble(a(1)) = 0 Then Throw New SqlServerError(8134, "Divide by zero error encountered.")
                    If TypeOf a(0) Is Long AndAlso TypeOf a(1) Is Long Then Return If(name = "div", CLng(a(0)) \ CLng(a(1)), CLng(a(0)) Mod CLng(a(1)))
                    ' Operands that are not both Long are divided as Double, so dividing decimals
                    ' gives a float here. SQL Server keeps a decimal type for decimal division.
                    Return If(name = "div", Convert.ToDouble(a(0)) / Convert.ToDouble(a(1)), Convert.ToDouble(a(0)) Mod Convert.ToDouble(a(1)))
                Case "len" : Return CLng(ToText(a(0)).TrimEnd(" "c).Length)
                Case "datalength" : Return CLng(If(TypeOf a(0) Is Byte(), CType(a(0), Byte()).Length, ToText(a(0)).Length))
                Case "charindex"
                    If isNull(0) OrElse isNull(1) Then Return DBNull.Value
                    Dim start = If(a.Length > 2 AndAlso Not isNull(2), Math.Max(CInt(a(2)), 1), 1)
                    Dim hay = ToText(a(1))
                    If start > hay.Length Then Return 0L
                    Return CLng(hay.IndexOf(ToText(a(0)), start - 1, StringComparison.OrdinalIgnoreCase) + 1)
                Case "left" : Dim s = ToText(a(0)) : Return s.Substring(0, Math.Min(s.Length, Math.Max(0, CInt(a(1)))))
                Case "right" : Dim s = ToText(a(0)) : Dim n = Math.Min(s.Length, Math.Max(0, CInt(a(1)))) : Return s.Substring(s.Length - n)
                Case "replicate" : Return String.Concat(Enumerable.Repeat(ToText(a(0)), Math.Max(0, CInt(a(1)))))
                Case "space" : Return New String(" "c, Math.Max(0, CInt(a(0))))
                Case "reverse" : Return New String(ToText(a(0)).Reverse().ToArray())
                Case "stuff"
                    Dim s = ToText(a(0)) : Dim st = CInt(a(1)) - 1 : Dim ln = CInt(a(2))
                    ' A negative length is not rejected here: STUFF('abcdef', 2, -1, 'x') becomes
                    ' 'a' & 'x' & 'abcdef'. SQL Server returns NULL when the length is negative.
                    If st < 0 OrElse st > s.Length Then Return DBNull.Value
                    Return s.Substring(0, st) & ToText(a(3)) & s.Substring(Math.Min(s.Length, st + ln))
                Case "char" : Return ChrW(CInt(a(0))).ToString()
                Case "ascii" : Dim s = ToText(a(0)) : Return If(s = "", CObj(DBNull.Value), CLng(AscW(s(0))))
                Case "isnumeric"
                    Dim d As Double
                    ' Only forms that Double.TryParse accepts count here, so ISNUMERIC('$') and
                    ' ISNUMERIC('1,000') give 0. SQL Server returns 1 for both because it accepts
                    ' currency symbols and commas.
                    Return If(Not isNull(0) AndAlso Double.TryParse(ToText(a(0)), NumberStyles.Float, CultureInfo.InvariantCulture, d), 1L, 0L)
                Case "isdate"
                    Dim d As DateTime
                    Return If(Not isNull(0) AndAlso DateTime.TryParse(ToText(a(0)), CultureInfo.InvariantCulture, DateTimeStyles.None, d), 1L, 0L)
                ' No length limit is applied here. SQL Server's QUOTENAME returns NULL when its
                ' input is longer than 128 characters.
                Case "quotename" : Return "[" & ToText(a(0)).Replace("]", "]]") & "]"
                Case "dateadd" : Return DateAdd(CStr(a(0)), Convert.ToDouble(a(1)), AsDate(a(2)))
                Case "datediff" : Return DateDiff(CStr(a(0)), AsDate(a(1)), AsDate(a(2)))
                Case "datepart" : Return CLng(DatePart(CStr(a(0)), AsDate(a(1))))
                Case "datename"
                    Dim d = AsDate(a(1))
                    Select Case CStr(a(0)).ToLowerInvariant()
                        Case "month", "mm", "m" : Return d.ToString("MMMM", CultureInfo.InvariantCulture)
                        Case "weekday", "dw" : Return d.DayOfWeek.ToString()
                    End Select
                    Return DatePart(CStr(a(0)), d).ToString()
                Case "eomonth" : Dim d = AsDate(a(0)).Date : Return New DateTime(d.Year, d.Month, 1).AddMonths(1).AddDays(-1)
                Case "datefromparts" : Return New DateTime(CInt(a(0)), CInt(a(1)), CInt(a(2)))
                Case "round"
                    Dim digits = CInt(a(1))
                    Dim scale = CDec(Math.Pow(10, Math.Max(0, -digits)))
                    Dim r = Math.Round(Convert.ToDecimal(a(0)) / scale, Math.Max(0, digits), MidpointRounding.AwayFromZero) * scale
                    Return If(TypeOf a(0) Is Long, CObj(CLng(r)), CDbl(r))
                Case "floor" : Return If(TypeOf a(0) Is Long, a(0), Math.Floor(CDbl(a(0))))
                Case "ceiling" : Return If(TypeOf a(0) Is Long, a(0), Math.Ceiling(CDbl(a(0))))
                ' POWER always returns a float here, so POWER(2, 0.5) gives 1.414…. SQL Server
                ' returns the first argument's type and gives 1 for that call.
                Case "power" : Return Math.Pow(Convert.ToDouble(a(0)), Convert.ToDouble(a(1)))
                Case "sqrt" : Return Math.Sqrt(Convert.ToDouble(a(0)))
                Case "square" : Return Math.Pow(Convert.ToDouble(a(0)), 2)
                Case "sign" : Return CLng(Math.Sign(Convert.ToDouble(a(0))))
            End Select
            Throw New SqlServerError(195, $"'{name}' is not a recognized built-in function name.")
        End Function

        ''' <summary>A LIKE pattern (%, _, [a-z], [^a]) as a regular expression.</summary>
        Private Shared Function LikeRegex(pattern As String, escape As String) As String
            Dim sb As New StringBuilder("^")
            Dim i = 0
            While i < pattern.Length
                Dim c = pattern(i)
                If escape IsNot Nothing AndAlso c = escape(0) AndAlso i + 1 < pattern.Length Then
                    i += 1
                    sb.Append(Text.RegularExpressions.Regex.Escape(pattern(i).ToString()))
                ElseIf c = "%"c Then
                    sb.Append(".*")
                ElseIf c = "_"c Then
                    sb.Append(".")
                ElseIf c = "["c AndAlso pattern.IndexOf("]"c, i + 1) > i Then
                    Dim close = pattern.IndexOf("]"c, i + 1)
                    Dim body = pattern.Substring(i + 1, close - i - 1)
                    sb.Append("[" & If(body.StartsWith("^"), "^" & body.Substring(1).Replace("\", "\\"), body.Replace("\", "\\")) & "]")
                    i = close
                Else
                    sb.Append(Text.RegularExpressions.Regex.Escape(c.ToString()))
                End If
                i += 1
            End While
            Return sb.Append("$").ToString()
        End Function

        ''' <summary>What the catalog views tell of a declared type.</summary>
        Private Shared Function TypeInfo(what As String, t As String) As Object
            If t Is Nothing Then Return DBNull.Value
            Dim b = BaseType(t)
            Dim ids As New Dictionary(Of String, Integer) From {{"int", 56}, {"bigint", 127}, {"smallint", 52}, {"tinyint", 48}, {"bit", 104}, {"decimal", 106}, {"numeric", 108},
                {"money", 60}, {"smallmoney", 122}, {"float", 62}, {"real", 59}, {"datetime", 61}, {"date", 40}, {"smalldatetime", 58}, {"datetime2", 42}, {"time", 41},
                {"char", 175}, {"varchar", 167}, {"nchar", 239}, {"nvarchar", 231}, {"text", 35}, {"ntext", 99}, {"binary", 173}, {"varbinary", 165}, {"image", 34},
                {"uniqueidentifier", 36}, {"xml", 241}}
            ' Decimal and numeric always report 9 bytes here. SQL Server's storage size grows with
            ' precision (5, 9, 13 or 17 bytes), so decimal(38,2) reports 17 there.
            Dim sizes As New Dictionary(Of String, Integer) From {{"int", 4}, {"bigint", 8}, {"smallint", 2}, {"tinyint", 1}, {"bit", 1}, {"decimal", 9}, {"numeric", 9}, {"money", 8},
                {"smallmoney", 4}, {"float", 8}, {"real", 4}, {"datetime", 8}, {"date", 3}, {"smalldatetime", 4}, {"datetime2", 8}, {"time", 5}, {"text", 16}, {"ntext", 16},
                {"image", 16}, {"uniqueidentifier", 16}, {"xml", -1}}
            Dim numeric = {"int", "bigint", "smallint", "tinyint", "money", "float", "real"}.ToList()
            Dim len = TypeLength(t)
            Dim prec As Long = 0, sc As Long = 0
            If b = "decimal" OrElse b = "numeric" Then
                Dim ps = t.Substring(t.IndexOf("("c) + 1).TrimEnd(")"c).Split(","c)
                prec = CLng(ps(0)) : sc = CLng(ps(1))
            ElseIf numeric.Contains(b) Then
                ' Numeric types outside this list, such as smallmoney and bit, report precision 0
                ' and scale 0 here. SQL Server's catalog gives smallmoney precision 10 and scale
                ' 4, and bit precision 1.
                prec = {10, 19, 5, 3, 19, 53, 24}(numeric.IndexOf(b)) : sc = If(b = "money", 4, 0)
            End If
            Select Case what
                Case "typeid" : Return If(ids.ContainsKey(b), CLng(ids(b)), CObj(DBNull.Value))
                Case "basetype" : Return b
                Case "charlen" : Return If(len.HasValue, CLng(len.Value), If(b = "text" OrElse b = "ntext", 2147483647L, CObj(DBNull.Value)))
                Case "maxlen" : Return CLng(If(len.HasValue, If(len.Value = -1, -1, If(b.StartsWith("n"), 2, 1) * len.Value), If(sizes.ContainsKey(b), sizes(b), 0)))
                Case "precision" : Return prec
            End Select
            Return sc
        End Function
    End Class

End Namespace

