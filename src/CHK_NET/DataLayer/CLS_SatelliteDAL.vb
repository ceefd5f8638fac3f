' Reads and writes satellite records through SqlHelper, using SQL text built with String.Format;
' single-record lookups and changes take ProgramCode as the key. Every satellite read passes its
' rows through GetSatellite(DataRow), which decrypts the serial key and the date and flag columns
' with CLS_Encryption and fills in defaults where values are absent. The register methods encrypt
' the expiration date, and for serial keys the key itself, before formatting them into one
' multi-statement batch. UpdateSatellite first asks GetColumns which optional columns exist, so
' the same code runs against tables with or without them. Most calls use the ConnectionString
' property, but GetSatellites(), GetAllSatellites and GetColumns use the global
' SystemConnectionString.
Imports System.Data
Imports System.Data.SqlClient
Imports System.Collections.Generic
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.PROCNASA.BusinessLayer
Imports LORVAVEX.PROCNASA
Imports LORVAVEX.MINETRA.CoreFoundation.CHK_NET.EntityObjects
Namespace CHK_NET.DataLayer
Public Class CLS_SatelliteDAL
    Public Sub New()
        ' ConnectionString is left Nothing when the global configuration or its connection string
        ' is missing; callers can set it afterwards.
        If (LORVAVEX.PROCNASA.GLOBAL.CONFIG IsNot Nothing AndAlso Not String.IsNullOrEmpty(LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString)) Then
            ConnectionString = LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString
        End If
    End Sub
    Public Property ConnectionString As String


    ''' <summary>
    ''' ProgramCode, serial key, creation date, active flag and expiration are read without a
    ''' Columns.Contains check, so the row must have those columns, while version, verification date
    ''' and license flag are optional. Returns Nothing only for a Nothing row.
    ''' </summary>
    Public Function GetSatellite(ByVal Row As DataRow) As CLS_SatelliteInfo
        Dim Result As CLS_SatelliteInfo = Nothing
        If Row Is Nothing Then Return Result
        Dim Entity As New CLS_SatelliteInfo
        With Entity
            .ProgramCode = Row(ag.ec(1335847140)).ToString.Trim
            .SerialKey = CLS_Encryption.Decrypt(Row(ag.ec(1335847122)).ToString.Trim)
            ' CreationDate and IsActive are set only for non-null cells; otherwise they keep the
            ' entity's defaults.
            If Not IsDBNull(Row(ag.ec(1335847106))) Then
                .CreationDate = CType(Row(ag.ec(1335847106)), Date)
            End If
            If Not IsDBNull(Row(ag.ec(1335847727))) Then
                .IsActive = CType(Row(ag.ec(1335847727)), Boolean)
            End If
            ' If the decrypted text is blank or fails IsDate, expiration falls back to one month
            ' after CreationDate. AddMonths clamps, so a creation day of the 31st lands on the
            ' 30th of a 30-day month, and a null CreationDate yields one month past the default
            ' Date.
            Dim ExpirationDate = CLS_Encryption.Decrypt(Row(ag.ec(1335847712)).ToString.Trim)
            If Not String.IsNullOrEmpty(ExpirationDate) AndAlso IsDate(ExpirationDate) Then
                .ExpirationDate = CType(ExpirationDate, Date)
            Else
                .ExpirationDate = .CreationDate.AddMonths(1)
            End If
            If Row.Table.Columns.Contains(ag.ec(1335847691)) AndAlso Not IsDBNull(Row(ag.ec(1335847691))) Then
                .Version = Row(ag.ec(1335847691)).ToString
            End If
            ' VerificationDate is set only when the column exists, the cell is non-blank and its
            ' decrypted text passes IsDate; otherwise it is left as is.
            If Row.Table.Columns.Contains(ag.ec(1335845200)) AndAlso Not String.IsNullOrWhiteSpace(Row(ag.ec(1335845200)).ToString.Trim) Then
                Dim VerificationDate As String = CLS_Encryption.Decrypt(Row(ag.ec(1335845200)).ToString.Trim)
                If Not String.IsNullOrWhiteSpace(VerificationDate) AndAlso IsDate(VerificationDate) Then
                    .VerificationDate = CType(VerificationDate, Date)
                End If
            End If
            ' A missing column or a blank cell counts as enabled. A filled cell enables only when
            ' its decrypted text equals the marker UpdateSatellite writes for True; any other
            ' value leaves LicenseEnabled untouched.
            If Row.Table.Columns.Contains(ag.ec(1335845358)) Then
                If Not String.IsNullOrWhiteSpace(Row(ag.ec(1335845358)).ToString.Trim) Then
                    If CLS_Encryption.Decrypt(Row(ag.ec(1335845358)).ToString.Trim) = ag.ec(1335847805) Then
                        .LicenseEnabled = True
                    End If
                Else
                    .LicenseEnabled = True
                End If
            Else
                .LicenseEnabled = True
            End If
        End With
        Result = Entity
        Return Result
    End Function

    ''' <summary>
    ''' Only the first matching row is mapped; Nothing comes back when the query returns no table or
    ''' no rows.
    ''' </summary>
    Public Function GetSatellite(ByVal ProgramCode As String) As CLS_SatelliteInfo
        Dim result As CLS_SatelliteInfo = Nothing
        Dim data As DataTable = SqlHelper.ExecuteDatatable(String.Format(ag.ec(1335847795), Funciones.sqlEscape(ProgramCode)), ConnectionString)
        If data IsNot Nothing AndAlso data.Rows.Count > 0 Then
            result = GetSatellite(data.Rows(0))
        End If
        Return result
    End Function


    ''' <summary>
    ''' Uses the global SystemConnectionString rather than the ConnectionString property, and
    ''' returns an empty list, never Nothing, when no rows come back.
    ''' </summary>
    Public Function GetSatellites() As List(Of CLS_SatelliteInfo)
        Dim TempDataTable As DataTable = SqlHelper.ExecuteDatatable(ag.ec(1335847864), LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
        Dim ListEntities As New List(Of CLS_SatelliteInfo)
        If TempDataTable IsNot Nothing AndAlso TempDataTable.Rows.Count > 0 Then
            For Each Row As DataRow In TempDataTable.Rows
                ListEntities.Add(GetSatellite(Row))
            Next
        End If
        Return ListEntities
    End Function
    ''' <summary>
    ''' Same mapping as GetSatellites() but with a different fixed query, also run on the global
    ''' connection string.
    ''' </summary>
    Public Function GetAllSatellites() As List(Of CLS_SatelliteInfo)
        Dim TempDataTable As DataTable = SqlHelper.ExecuteDatatable(ag.ec(1335847812), LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
        Dim ListEntities As New List(Of CLS_SatelliteInfo)
        If TempDataTable IsNot Nothing AndAlso TempDataTable.Rows.Count > 0 Then
            For Each Row As DataRow In TempDataTable.Rows
                ListEntities.Add(GetSatellite(Row))
            Next
        End If
        Return ListEntities
    End Function
    ''' <summary>
    ''' Runs the same query as GetSatellites() against the caller's connection string; the parameter
    ''' shadows the ConnectionString property here.
    ''' </summary>
    Public Function GetSatellites(ByVal ConnectionString As String) As List(Of CLS_SatelliteInfo)
        Dim TempDataTable As DataTable = SqlHelper.ExecuteDatatable(ag.ec(1335847864), ConnectionString)
        Dim ListEntities As New List(Of CLS_SatelliteInfo)
        If TempDataTable IsNot Nothing AndAlso TempDataTable.Rows.Count > 0 Then
            For Each Row As DataRow In TempDataTable.Rows
                ListEntities.Add(GetSatellite(Row))
            Next
        End If
        Return ListEntities
    End Function

    ''' <summary>
    ''' Sets the expiration to one month from the current local time.
    ''' </summary>
    Public Function RegisterSatellite(ByVal ProgramCode As String, ByVal Version As String) As Boolean
        Return RegisterSatellite(ProgramCode, Version, Now.AddMonths(1))
    End Function

    ''' <summary>
    ''' Throws before any SQL is built when ProgramCode is Nothing or empty; Version is not checked.
    ''' The seven batch lines, three formatted and four fixed, run in one ExecuteNonQuery call. The
    ''' encrypted expiration reaches only the second formatted line, while the last receives just
    ''' ProgramCode and Version. Returns True whenever nothing throws.
    ''' </summary>
    Public Function RegisterSatellite(ByVal ProgramCode As String, ByVal Version As String, ByVal ExpirationDate As Date) As Boolean
        If String.IsNullOrEmpty(ProgramCode) Then Throw New Exception(ag.ec(1335847907))
        Dim sql = New System.Text.StringBuilder
        sql.AppendLine(String.Format(ag.ec(1335847471), Funciones.sqlEscape(ProgramCode)))
        sql.AppendLine(ag.ec(1335840834))
        sql.AppendLine(ag.ec(1335847515))
        sql.AppendLine(String.Format(ag.ec(1335847675), Funciones.sqlEscape(ProgramCode), CLS_Encryption.Encrypt(Format(ExpirationDate, ag.ec(1335847627))), Funciones.sqlEscape(Version)))
        sql.AppendLine(ag.ec(1335837125))
        sql.AppendLine(ag.ec(1335848250))
        sql.AppendLine(String.Format(ag.ec(1335848239), Funciones.sqlEscape(ProgramCode), Funciones.sqlEscape(Version)))
        Dim Result As Integer = SqlHelper.ExecuteNonQuery(sql.ToString, ConnectionString)
        Return True
    End Function

    ''' <summary>
    ''' Uses the same batch shape as RegisterSatellite, but both the second and the last formatted
    ''' lines carry the encrypted serial key and the encrypted expiration. ProgramCode and SerialKey
    ''' must be non-empty, or an exception is thrown before any SQL runs.
    ''' </summary>
    Public Function RegisterSatelliteSerialKey(ByVal ProgramCode As String, ByVal SerialKey As String) As Boolean
        If String.IsNullOrEmpty(ProgramCode) Then Throw New Exception(ag.ec(1335847907))
        If String.IsNullOrEmpty(SerialKey) Then Throw New Exception(ag.ec(1335848280))
        ' Serial-key registrations without an explicit date get this fixed far-future expiration.
        Dim ExpirationDate As Date = New Date(2999, 12, 12)
        Dim sql = New System.Text.StringBuilder
        sql.AppendLine(String.Format(ag.ec(1335847471), Funciones.sqlEscape(ProgramCode)))
        sql.AppendLine(ag.ec(1335840834))
        sql.AppendLine(ag.ec(1335848357))
        sql.AppendLine(String.Format(ag.ec(1335848389), Funciones.sqlEscape(ProgramCode), Funciones.sqlEscape(CLS_Encryption.Encrypt(SerialKey)), CLS_Encryption.Encrypt(Format(ExpirationDate, ag.ec(1335847627)))))
        sql.AppendLine(ag.ec(1335837125))
        sql.AppendLine(ag.ec(1335848250))
        sql.AppendLine(String.Format(ag.ec(1335847957), Funciones.sqlEscape(CLS_Encryption.Encrypt(SerialKey)), CLS_Encryption.Encrypt(Format(ExpirationDate, ag.ec(1335847627))), Funciones.sqlEscape(ProgramCode)))
        Dim Result As Integer = SqlHelper.ExecuteNonQuery(sql.ToString, ConnectionString)
        Return True
    End Function

    ''' <summary>
    ''' Identical to the two-argument overload except that the caller supplies the expiration date.
    ''' </summary>
    Public Function RegisterSatelliteSerialKey(ByVal ProgramCode As String, ByVal SerialKey As String, ByVal ExpirationDate As Date) As Boolean
        If String.IsNullOrEmpty(ProgramCode) Then Throw New Exception(ag.ec(1335847907))
        If String.IsNullOrEmpty(SerialKey) Then Throw New Exception(ag.ec(1335848280))
        Dim sql = New System.Text.StringBuilder
        sql.AppendLine(String.Format(ag.ec(1335847471), Funciones.sqlEscape(ProgramCode)))
        sql.AppendLine(ag.ec(1335840834))
        sql.AppendLine(ag.ec(1335848357))
        sql.AppendLine(String.Format(ag.ec(1335848389), Funciones.sqlEscape(ProgramCode), Funciones.sqlEscape(CLS_Encryption.Encrypt(SerialKey)), CLS_Encryption.Encrypt(Format(ExpirationDate, ag.ec(1335847627)))))
        sql.AppendLine(ag.ec(1335837125))
        sql.AppendLine(ag.ec(1335848250))
        sql.AppendLine(String.Format(ag.ec(1335847957), Funciones.sqlEscape(CLS_Encryption.Encrypt(SerialKey)), CLS_Encryption.Encrypt(Format(ExpirationDate, ag.ec(1335847627))), Funciones.sqlEscape(ProgramCode)))
        Dim Result As Integer = SqlHelper.ExecuteNonQuery(sql.ToString, ConnectionString)
        Return True
    End Function

    ''' <summary>
    ''' The first format argument is the same program-code column expression that GetSatellite
    ''' reads; returns True whenever the command does not throw.
    ''' </summary>
    Public Function UnRegisterSatellite(ProgramCode As String) As Boolean
        SqlHelper.ExecuteNonQuery(String.Format(ag.ec(1335848101), ag.ec(1335847140), Funciones.sqlEscape(ProgramCode)), ConnectionString)
        Return True
    End Function

    ''' <summary>
    ''' Always appends the expiration clause; the verification and license clauses are added only
    ''' when GetColumns reports those columns, which costs one extra query per call. Dates use the
    ''' same format pattern as the register methods before encryption. LicenseEnabled is written as
    ''' one of two encrypted markers, the first being the value GetSatellite treats as enabled.
    ''' Returns the count from SqlHelper.ExecuteNonQuery.
    ''' </summary>
    Public Function UpdateSatellite(ProgramCode As String, ExpirationDate As Date, VerificationDate As Date, LicenseEnabled As Boolean) As Integer
        Dim Columns As List(Of String) = GetColumns()
        Dim sql = New System.Text.StringBuilder(ag.ec(1335848167))
        sql.AppendFormat(ag.ec(1335848136), ag.ec(1335847712), CLS_Encryption.Encrypt(ExpirationDate.ToString(ag.ec(1335847627))))
        If Columns.Contains(ag.ec(1335845200)) Then
            sql.AppendFormat(ag.ec(1335845846), ag.ec(1335845200), CLS_Encryption.Encrypt(VerificationDate.ToString(ag.ec(1335847627))))
        End If
        If Columns.Contains(ag.ec(1335845358)) Then
            sql.AppendFormat(ag.ec(1335845846), ag.ec(1335845358), CLS_Encryption.Encrypt(If(LicenseEnabled, ag.ec(1335847805), ag.ec(1335848755))))
        End If
        sql.AppendFormat(ag.ec(1335848746), ag.ec(1335847140), Funciones.sqlEscape(ProgramCode))
        Dim result As Integer = SqlHelper.ExecuteNonQuery(sql.ToString, ConnectionString)
        Return result
    End Function

    ''' <summary>
    ''' Collects one field from each row of a fixed query on the global connection string,
    ''' upper-cased. Any failure is rethrown as a new Exception whose text includes only the
    ''' original message; the original exception is not attached.
    ''' </summary>
    Public Function GetColumns() As List(Of String)
        Try
            Dim dtb As DataTable = SqlHelper.ExecuteDatatable((New System.Text.StringBuilder(ag.ec(1335848721))).ToString, LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
            Dim Result As New List(Of String)
            For Each dt As DataRow In dtb.Rows
                Result.Add(dt(ag.ec(1335846278)).ToString.ToUpper)
            Next
            Return Result
        Catch ex As Exception
            Throw New Exception(String.Format(ag.ec(1335846388), ex.Message))
        End Try
    End Function

End Class
End Namespace
