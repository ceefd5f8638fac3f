Imports System.Text
Imports LORVAVEX.PROCNASA.DataAccess.SqlHelper
Imports LORVAVEX.PROCNASA.BusinessLayer.CLS_Encryption
Imports LORVAVEX.PROCNASA.GLOBAL
Imports LORVAVEX.MINETRA.CoreFoundation.CHK_NET.EntityObjects

Namespace CHK_NET.DataLayer
''' <summary>
''' Reads one row of local license data through CONFIG.SystemConnectionString, decrypting each
''' stored field into a CLS_LocalLicenseInfo. It writes that data back as encrypted values built
''' into query text by Insert, Update or Save. GetColumns is queried before each write, so the
''' Enabled column is written only when the table has it.
''' </summary>
Public Class CLS_LocalLicense

    ''' <summary>
    ''' Runs the lookup query and maps only the first row. It returns Nothing when no table comes
    ''' back or the table has zero rows. Any failure is rethrown as a new Exception carrying only
    ''' the formatted message, so callers see neither the original exception type nor the inner
    ''' exception.
    ''' </summary>
    Public Function GetEntityObject() As CLS_LocalLicenseInfo

        Dim ch_Result As CLS_LocalLicenseInfo = Nothing
        Try
            'obtener datatable
            Dim dt_LocalLicenseSource As DataTable
            dt_LocalLicenseSource = LORVAVEX.PROCNASA.DataAccess.SqlHelper.ExecuteDatatable(ag.ec(1335845180), CONFIG.SystemConnectionString)

            If Not dt_LocalLicenseSource Is Nothing Then
                If dt_LocalLicenseSource.Rows.Count > 0 Then
                    ch_Result = DataRowToEntity(dt_LocalLicenseSource.Rows(0))
                End If
            End If

        Catch ex As Exception
            ' The message is written to the console before it is rethrown, so failures stay
            ' visible even if a caller swallows the exception.
            Dim ms_Error As String = String.Format(ag.ec(1335845144), ex.Message)
            Console.WriteLine(ms_Error)
            Throw New Exception(ms_Error)
        End Try

        'retornar resultado
        Return ch_Result

    End Function
    ''' <summary>
    ''' Each field is read as text, decrypted and assigned; the two dates are also parsed back into
    ''' dates. A Nothing row yields Nothing. A failure on any field except IsLibrary aborts the
    ''' whole mapping and goes to the Catch below.
    ''' </summary>
    Private Function DataRowToEntity(ByVal dr As DataRow) As CLS_LocalLicenseInfo

        Dim ch_Result As CLS_LocalLicenseInfo = Nothing
        Try
            If Not dr Is Nothing Then

                Dim ch_LocalLicense As New CLS_LocalLicenseInfo
                With ch_LocalLicense

                    .ClientId = Decrypt(dr(ag.ec(1335845228)).ToString())
                    .ClientType = Decrypt(dr(ag.ec(1335845214)).ToString())
                    ' The decrypted text is parsed with the same format that ConvertDate(DateTime)
                    ' writes, so dates stored by the writers below read back unchanged.
                    .ExpirationDate = ConvertDate(Decrypt(dr(ag.ec(1335845200)).ToString()))
                    .LastVerification = ConvertDate(Decrypt(dr(ag.ec(1335845186)).ToString()))

                    ' This own Try means a missing IsLibrary column or an unconvertible value
                    ' leaves IsLibrary at its default instead of failing the whole load.
                    Try
                        .IsLibrary = Decrypt(dr(ag.ec(1335845300)).ToString())
                    Catch

                    End Try

                    ' Any conversion from decrypted text to the property's type happens
                    ' implicitly; a value that cannot convert raises an error that reaches the
                    ' outer Catch.
                    .LicenseCode = Decrypt(dr(ag.ec(1335845286)).ToString())
                    .LicenseId = Decrypt(dr(ag.ec(1335845272)).ToString())
                    .LicenseStatus = Decrypt(dr(ag.ec(1335845258)).ToString())
                    .LicenseType = Decrypt(dr(ag.ec(1335845372)).ToString())
                    .MaxProjects = Decrypt(dr(ag.ec(1335845358)).ToString())
                    .MaxUsers = Decrypt(dr(ag.ec(1335845344)).ToString())
                    .ProductVersion = Decrypt(dr(ag.ec(1335845330)).ToString())

                    .ProjectId = Decrypt(dr(ag.ec(1335845316)).ToString())
                    .ProjectName = Decrypt(dr(ag.ec(1335844918)).ToString())

                    ' There are three cases for Enabled. If the column is absent, or present but
                    ' blank or whitespace, Enabled is 1. Otherwise the decrypted value is used.
                    ' For example, a table created without this column still loads with Enabled =
                    ' 1.
                    If dr.Table.Columns.Contains(ag.ec(1335844904)) Then
                        If Not String.IsNullOrWhiteSpace(dr(ag.ec(1335844904)).ToString()) Then
                            .Enabled = Decrypt(dr(ag.ec(1335844904)).ToString())
                        Else
                            .Enabled = 1
                        End If
                    Else
                        .Enabled = 1
                    End If

                End With

                ch_Result = ch_LocalLicense

            End If
        Catch ex As Exception
            Dim ms_Error As String = String.Format(ag.ec(1335845144), ex.Message)
            Console.WriteLine(ms_Error)
            Throw New Exception(ms_Error)
        End Try

        Return ch_Result

    End Function
    ''' <summary>
    ''' Writes a date as text in the fixed format that ConvertDate(String) parses. The writers call
    ''' this before encrypting, so the stored text always uses one format.
    ''' </summary>
    Private Function ConvertDate(ByVal pd_DateFormat As DateTime) As String
        Return Format(pd_DateFormat, ag.ec(1335844890))
    End Function
    ''' <summary>
    ''' ParseExact throws when the text does not match the format exactly. It uses CurrentCulture,
    ''' so culture-sensitive parts of the format are read with the machine's current settings.
    ''' </summary>
    Private Function ConvertDate(ByVal pd_DateString As String) As Date
        Return DateTime.ParseExact(pd_DateString, ag.ec(1335844890), System.Globalization.CultureInfo.CurrentCulture)
    End Function
    ''' <summary>
    ''' Builds the query text that Save runs: lines of column names followed by lines of encrypted
    ''' values in the same positions. Nothing input returns an empty string.
    ''' </summary>
    Private Function EntityToQuery(ByVal pcl_LocalLicenseInfo As CLS_LocalLicenseInfo) As String

        Dim ms_Result As String = String.Empty
        Try
            If Not pcl_LocalLicenseInfo Is Nothing Then

                'obtener columnas de la tabla
                Dim lcol_Columns As List(Of String) = GetColumns()

                'crear query
                Dim ch_Query As New StringBuilder
                With pcl_LocalLicenseInfo

                    ' Names are listed three per line. Their order must match the value lines
                    ' below exactly, because names and values pair up by position. The column keys
                    ' are the same ones DataRowToEntity reads each property from.
                    ch_Query.AppendLine(String.Format(ag.ec(1335844869), ag.ec(1335845228), ag.ec(1335845214), ag.ec(1335845200)))
                    ch_Query.AppendLine(String.Format(ag.ec(1335844949), ag.ec(1335845300), ag.ec(1335845186), ag.ec(1335845286)))
                    ch_Query.AppendLine(String.Format(ag.ec(1335844949), ag.ec(1335845272), ag.ec(1335845258), ag.ec(1335845372)))
                    ch_Query.AppendLine(String.Format(ag.ec(1335844949), ag.ec(1335845358), ag.ec(1335845344), ag.ec(1335845330)))
                    ' The optional Enabled name is appended only when GetColumns reports that
                    ' column. The same test guards the value on the final value line, which keeps
                    ' the name count and the value count equal.
                    ch_Query.AppendLine(String.Format(ag.ec(1335845050), ag.ec(1335845316), ag.ec(1335844918), String.Format(If(lcol_Columns.Contains(ag.ec(1335844904)), String.Format(ag.ec(1335845025), ag.ec(1335844904)), String.Empty))))
                    ch_Query.AppendLine(String.Format(ag.ec(1335845011), Encrypt(.ClientId), Encrypt(.ClientType), Encrypt(ConvertDate(.ExpirationDate))))
                    ' The Boolean IsLibrary is stored as 1 or 0 before encryption, so a True value
                    ' is written as the encrypted text of 1.
                    ch_Query.AppendLine(String.Format(ag.ec(1335845106), Encrypt(IIf(.IsLibrary, 1, 0)), Encrypt(ConvertDate(.LastVerification)), Encrypt(.LicenseCode)))
                    ch_Query.AppendLine(String.Format(ag.ec(1335845106), Encrypt(.LicenseId), Encrypt(.LicenseStatus), Encrypt(.LicenseType)))
                    ch_Query.AppendLine(String.Format(ag.ec(1335845106), Encrypt(.MaxProjects), Encrypt(.MaxUsers), Encrypt(.ProductVersion)))
                    ' Enabled is written as 1 when True and 0 otherwise, and only under the same
                    ' column test as its name above.
                    ch_Query.AppendLine(String.Format(ag.ec(1335845079), Encrypt(.ProjectId), Encrypt(.ProjectName), String.Format(If(lcol_Columns.Contains(ag.ec(1335844904)), String.Format(ag.ec(1335845694), Encrypt(If(.Enabled = True, 1, 0))), String.Empty))))
                    ch_Query.AppendLine(ag.ec(1335845680))

                End With

                'retornar query
                ms_Result = ch_Query.ToString()

            End If
        Catch ex As Exception
            Dim ms_Error As String = String.Format(ag.ec(1335845649), ex.Message)
            Console.WriteLine(ms_Error)
            Throw New Exception(ms_Error)
        End Try

        Return ms_Result

    End Function
    ''' <summary>
    ''' Builds the same name and value lines as EntityToQuery, inline, with a different closing
    ''' text, then runs them. It returns 1 after execution. With Nothing input nothing runs and the
    ''' function returns the Integer default of 0.
    ''' </summary>
    Public Function Insert(ByVal LocalLicenseInfo As CLS_LocalLicenseInfo) As Integer

        Try
            If Not LocalLicenseInfo Is Nothing Then

                Dim ch_Query As New StringBuilder
                Dim lcol_Columns As List(Of String) = GetColumns()

                With LocalLicenseInfo

                    ch_Query.AppendLine(String.Format(ag.ec(1335844869), ag.ec(1335845228), ag.ec(1335845214), ag.ec(1335845200)))
                    ch_Query.AppendLine(String.Format(ag.ec(1335844949), ag.ec(1335845300), ag.ec(1335845186), ag.ec(1335845286)))
                    ch_Query.AppendLine(String.Format(ag.ec(1335844949), ag.ec(1335845272), ag.ec(1335845258), ag.ec(1335845372)))
                    ch_Query.AppendLine(String.Format(ag.ec(1335844949), ag.ec(1335845358), ag.ec(1335845344), ag.ec(1335845330)))
                    ch_Query.AppendLine(String.Format(ag.ec(1335845050), ag.ec(1335845316), ag.ec(1335844918), String.Format(If(lcol_Columns.Contains(ag.ec(1335844904)), String.Format(ag.ec(1335845025), ag.ec(1335844904)), String.Empty))))
                    ch_Query.AppendLine(String.Format(ag.ec(1335845011), Encrypt(.ClientId), Encrypt(.ClientType), Encrypt(ConvertDate(.ExpirationDate))))

                    ch_Query.AppendLine(String.Format(ag.ec(1335845106), Encrypt(CStr(IIf(.IsLibrary, 1, 0))), Encrypt(ConvertDate(.LastVerification)), Encrypt(.LicenseCode)))
                    ch_Query.AppendLine(String.Format(ag.ec(1335845106), Encrypt(.LicenseId), Encrypt(.LicenseStatus), Encrypt(.LicenseType)))
                    ch_Query.AppendLine(String.Format(ag.ec(1335845106), Encrypt(.MaxProjects), Encrypt(.MaxUsers), Encrypt(.ProductVersion)))
                    ch_Query.AppendLine(String.Format(ag.ec(1335845079), Encrypt(.ProjectId), Encrypt(.ProjectName), String.Format(If(lcol_Columns.Contains(ag.ec(1335844904)), String.Format(ag.ec(1335845694), Encrypt(If(.Enabled = True, 1, 0))), String.Empty))))
                    ch_Query.AppendLine(ag.ec(1335845747))

                End With

                ' The scalar result is discarded; success is reported only by the fixed return
                ' value below.
                ExecuteScalar(ch_Query.ToString(), CONFIG.SystemConnectionString)

                Return 1

            End If
        Catch ex As Exception
            Dim ms_Error As String = String.Format(ag.ec(1335845710), ex.Message)
            Console.WriteLine(ms_Error)
            Throw New Exception(ms_Error)
        End Try


    End Function
    ''' <summary>
    ''' Emits one name/value pair per line, with a distinct format for the first line and for the
    ''' ProjectName line, and the Enabled pair appended after them. It returns the ExecuteScalar
    ''' result converted to Integer. With Nothing input it returns 0.
    ''' </summary>
    Public Function Update(ByVal LocalLicenseInfo As CLS_LocalLicenseInfo) As Integer

        Try
            If Not LocalLicenseInfo Is Nothing Then

                Dim lcol_Columns As List(Of String) = GetColumns()

                Dim ch_Query As New StringBuilder
                With LocalLicenseInfo

                    ch_Query.AppendLine(String.Format(ag.ec(1335845803), ag.ec(1335845228), Encrypt(.ClientId)))
                    ch_Query.AppendLine(String.Format(ag.ec(1335845760), ag.ec(1335845214), Encrypt(.ClientType)))
                    ch_Query.AppendLine(String.Format(ag.ec(1335845760), ag.ec(1335845200), Encrypt(ConvertDate(.ExpirationDate))))
                    ch_Query.AppendLine(String.Format(ag.ec(1335845760), ag.ec(1335845300), Encrypt(IIf(.IsLibrary, 1, 0))))
                    ch_Query.AppendLine(String.Format(ag.ec(1335845760), ag.ec(1335845186), Encrypt(ConvertDate(.LastVerification))))
                    ch_Query.AppendLine(String.Format(ag.ec(1335845760), ag.ec(1335845286), Encrypt(.LicenseCode)))
                    ch_Query.AppendLine(String.Format(ag.ec(1335845760), ag.ec(1335845272), Encrypt(.LicenseId)))
                    ch_Query.AppendLine(String.Format(ag.ec(1335845760), ag.ec(1335845258), Encrypt(.LicenseStatus)))
                    ch_Query.AppendLine(String.Format(ag.ec(1335845760), ag.ec(1335845372), Encrypt(.LicenseType)))
                    ch_Query.AppendLine(String.Format(ag.ec(1335845760), ag.ec(1335845358), Encrypt(.MaxProjects)))
                    ch_Query.AppendLine(String.Format(ag.ec(1335845760), ag.ec(1335845344), Encrypt(.MaxUsers)))
                    ch_Query.AppendLine(String.Format(ag.ec(1335845760), ag.ec(1335845330), Encrypt(.ProductVersion)))
                    ch_Query.AppendLine(String.Format(ag.ec(1335845760), ag.ec(1335845316), Encrypt(.ProjectId)))
                    ch_Query.AppendLine(String.Format(ag.ec(1335845866), ag.ec(1335844918), Encrypt(.ProjectName)))

                    ' This check skips the Enabled pair on tables that lack the column, so the
                    ' query never names a column that does not exist.
                    If lcol_Columns.Contains(ag.ec(1335844904)) Then
                        ch_Query.AppendLine(String.Format(ag.ec(1335845846), ag.ec(1335844904), Encrypt(If(.Enabled = True, 1, 0))))
                    End If

                    ch_Query.AppendLine(ag.ec(1335845439))

                End With

                Return ExecuteScalar(ch_Query.ToString(), CONFIG.SystemConnectionString)

            End If
        Catch ex As Exception
            Dim ms_Error As String = String.Format(ag.ec(1335845403), ex.Message)
            Console.WriteLine(ms_Error)
            Throw New Exception(ms_Error)
        End Try


    End Function
    ''' <summary>
    ''' Prefixes a fixed text to EntityToQuery's output, runs it, and returns the entity's
    ''' ProjectId. With Nothing input, reading ProjectId throws, and that error surfaces through the
    ''' Catch as a general Exception.
    ''' </summary>
    Public Function Save(ByVal LocalLicenseInfo As CLS_LocalLicenseInfo) As Integer

        Try
            Dim ch_Query As New System.Text.StringBuilder(ag.ec(1335845496))
            ch_Query.AppendLine()
            ch_Query.AppendLine(EntityToQuery(LocalLicenseInfo))
            ExecuteScalar(ch_Query.ToString(), CONFIG.SystemConnectionString)
            ' ProjectId is converted implicitly to Integer; a value that cannot convert lands in
            ' the Catch.
            Return LocalLicenseInfo.ProjectId
        Catch ex As Exception
            Dim ms_Error As String = String.Format(ag.ec(1335845464), ex.Message)
            Console.WriteLine(ms_Error)
            Throw New Exception(ms_Error)
        End Try

    End Function
    ''' <summary>
    ''' Writes through CONFIG_CORP.DbMinetraConnectionString rather than the system connection,
    ''' using plain, unencrypted values from a CLS_LicenseInfo. SerialKey is formatted into the text
    ''' twice. Unlike the other writers, it writes nothing to the console on failure.
    ''' </summary>
    Public Function SaveDbMinetraLocal(ByVal LicenseInfo As CLS_LicenseInfo) As Int32

        Try
            Dim ms_Query As New StringBuilder
            ms_Query.AppendFormat(ag.ec(1335845559), LicenseInfo.SerialKey)
            ms_Query.Append(ag.ec(1335845504))
            ms_Query.Append(ag.ec(1335845598))

            ms_Query.Append(ag.ec(1335846181))
            ms_Query.AppendFormat(ag.ec(1335846163), LicenseInfo.SerialKey)
            ms_Query.AppendFormat(ag.ec(1335846163), LicenseInfo.MaximumProjects)
            ms_Query.AppendFormat(ag.ec(1335846163), LicenseInfo.MaximumUsers)
            ' ToString with a format string uses the current culture, so culture-sensitive parts
            ' of the date text follow the machine's settings.
            ms_Query.AppendFormat(ag.ec(1335839235), LicenseInfo.ExpirationDate.ToString(ag.ec(1335838185)))
            ms_Query.Append(ag.ec(1335846150))

            Return ExecuteScalar(ms_Query.ToString(), CONFIG_CORP.DbMinetraConnectionString)
        Catch ex As Exception
            Throw New Exception(Format(ag.ec(1335846269), ex.Message))
        End Try

    End Function
    ''' <summary>
    ''' Returns one upper-cased name per row of the query result, taken from a single named column.
    ''' Because names are upper-cased, the writers' Contains checks match only when the compared
    ''' name is also upper case. An empty result gives an empty list, and every writer then omits
    ''' Enabled.
    ''' </summary>
    Public Function GetColumns() As List(Of String)

        Try
            'OBTENER COLUMNAS DE LA TABLA
            Dim lcol_Result As List(Of String)
            ' Wrapping the text in a StringBuilder and calling ToString yields the same text.
            Dim dt_ProjectList As DataTable = ExecuteDatatable(New StringBuilder(ag.ec(1335846239)).ToString(), CONFIG.SystemConnectionString)

            'CREAR LISTA
            lcol_Result = New List(Of String)
            For Each dr As DataRow In dt_ProjectList.Rows
                ' A null table here raises an error that is rethrown below with only its message.
                lcol_Result.Add(dr(ag.ec(1335846278)).ToString.ToUpper())
            Next

            Return lcol_Result
        Catch ex As Exception
            Throw New Exception(Format(ag.ec(1335846388), ex.Message))
        End Try

    End Function

End Class
End Namespace
