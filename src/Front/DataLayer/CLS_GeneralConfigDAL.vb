' Reads and writes a single general configuration record kept in an eBOOK book named by BookName,
' then uses that record to find the tables behind a statistics report. CLS_GeneralConfigDAL maps
' between the book's header table and CLS_GeneralConfigInfo. Its parameterless GetEntityObject
' resolves the table, selects its rows and hands the first row to the DataRow overload, while
' Insert and Update send the same numeric book-id fields through the eBOOK insert and update
' functions. CLS_StatisticReportsDAL.GetStatisticReport loads that configuration first, turns
' three of its book ids into table names, looks up one or two codes and then runs a batch text
' against the system connection string. Every method writes a failure to the console and rethrows
' it as a new Exception whose message is prefixed with the class and method name.
Imports System.Text
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.DataAccess.SQL
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.Front.EntityObjects


Namespace Front.DataLayer
''' <summary>
''' Data access for the configuration book; every member is Shared, so no instance state is kept
''' between calls.
''' </summary>
Public Class CLS_GeneralConfigDAL

    ''' <summary>
    ''' Book name passed to the eBOOK functions; GetEntityObject, Insert and Update all address the
    ''' same book through it, so changing it moves every read and write at once.
    ''' </summary>
    Public Const BookName As String = "iFrontGeneralConfig"

#Region "Public Function"

    ''' <summary>
    ''' Returns the configuration from the first row of the book's header table and ignores any
    ''' further rows. An empty or Nothing table yields a new blank CLS_GeneralConfigInfo rather than
    ''' Nothing, while a missing header table name is an error.
    ''' </summary>
    Public Shared Function GetEntityObject() As CLS_GeneralConfigInfo
        Dim Result As CLS_GeneralConfigInfo = Nothing

        Try
            Dim HeaderTableName As String = eBOOK.DataLayer.Functions.GetHeaderTableName(BookName)
            If Not String.IsNullOrEmpty(HeaderTableName) Then
                Dim Sqlstr As String
                ' The table name comes from the eBOOK lookup, not from a caller, and is placed
                ' into the text directly.
                Sqlstr = String.Format("SELECT * FROM {0}", HeaderTableName)
                Dim ConnStr As String = LORVAVEX.PROCNASA.[GLOBAL].CONFIG.SystemConnectionString
                Dim Table As DataTable = SQLDisconectedSchema.ExecuteDatatable(Sqlstr, ConnStr)
                If Not Table Is Nothing AndAlso Table.Rows.Count > 0 Then
                    Result = GetEntityObject(Table.Rows(0))
                Else
                    Result = New CLS_GeneralConfigInfo()
                End If
            Else
                Throw New Exception(String.Format("No se encontro libro con nombre [{0}]", BookName))
            End If

        Catch ex As Exception
            ' Wrapping repeats at each level. When GetStatisticReport calls this and the book is
            ' missing, its caller sees "CLS_StatisticReportsDAL --> GetStatisticReport() --> Error
            ' Message:CLS_GeneralConfigDAL --> GetEntityObject() --> Error Message:No se encontro
            ' libro...". Only the message text travels upward; the original exception is not
            ' attached.
            Dim msgException As String = String.Format("CLS_GeneralConfigDAL --> GetEntityObject() --> Error Message:{0}", ex.Message)
            Console.WriteLine(msgException)
            Throw New Exception(msgException)
        End Try

        Return Result
    End Function

    ''' <summary>
    ''' Copies each column to the matching property and skips DBNull, so that property keeps the
    ''' value the new instance started with. The row must contain every listed column, because the
    ''' DataRow indexer throws for an unknown column name, and that error is wrapped like any other.
    ''' </summary>
    Public Shared Function GetEntityObject(ByVal Row As DataRow) As CLS_GeneralConfigInfo
        Dim Result As CLS_GeneralConfigInfo = Nothing

        Try
            If Not Row Is Nothing Then
                Result = New CLS_GeneralConfigInfo
                With Result
                    ' CType to Integer needs a value convertible to Integer; a non-numeric string
                    ' would throw here and be wrapped below.
                    If Not IsDBNull(Row("Id")) Then .Id = CType(Row("Id"), Integer)
                    If Not IsDBNull(Row("Db_CapctBookId")) Then .Db_CapctBookId = CType(Row("Db_CapctBookId"), Integer)
                    If Not IsDBNull(Row("Db_DatosBookId")) Then .Db_DatosBookId = CType(Row("Db_DatosBookId"), Integer)
                    If Not IsDBNull(Row("Tab_EstBookId")) Then .Tab_EstBookId = CType(Row("Tab_EstBookId"), Integer)
                    If Not IsDBNull(Row("Tabcia73BookId")) Then .Tabcia73BookId = CType(Row("Tabcia73BookId"), Integer)
                    If Not IsDBNull(Row("Tab_htBookId")) Then .Tab_htBookId = CType(Row("Tab_htBookId"), Integer)
                    If Not IsDBNull(Row("Tab_tcBookId")) Then .Tab_tcBookId = CType(Row("Tab_tcBookId"), Integer)
                    If Not IsDBNull(Row("TabConfBookId")) Then .TabConfBookId = CType(Row("TabConfBookId"), Integer)
                    If Not IsDBNull(Row("FR240010BookId")) Then .FR240010BookId = CType(Row("FR240010BookId"), Integer)
                End With
            Else
                Throw New Exception("Row es nothing")
            End If

        Catch ex As Exception
            Dim msgException As String = String.Format("CLS_GeneralConfigDAL --> GetEntityObject() --> Error Message:{0}", ex.Message)
            Console.WriteLine(msgException)
            Throw New Exception(msgException)
        End Try

        Return Result
    End Function

    ''' <summary>
    ''' Sends the eight book-id fields to InsertinBook and returns whatever it returns. Id is not in
    ''' the list, and the third argument is passed as Nothing.
    ''' </summary>
    Public Shared Function Insert(ByVal GeneralCfg As CLS_GeneralConfigInfo) As Integer
        Dim Result As Integer

        Try
            If GeneralCfg Is Nothing = False Then
                With GeneralCfg
                    Dim FieldValues As New List(Of CLS_FieldValues)
                    ' Each value travels as a string through CStr, with FieldType.Numero marking
                    ' it numeric; a property left at 0 is sent as "0", not omitted.
                    FieldValues.Add(New CLS_FieldValues("Db_CapctBookId", CStr(.Db_CapctBookId), ModEnums.FieldType.Numero))
                    FieldValues.Add(New CLS_FieldValues("Db_DatosBookId", CStr(.Db_DatosBookId), ModEnums.FieldType.Numero))
                    FieldValues.Add(New CLS_FieldValues("Tab_EstBookId", CStr(.Tab_EstBookId), ModEnums.FieldType.Numero))
                    FieldValues.Add(New CLS_FieldValues("Tabcia73BookId", CStr(.Tabcia73BookId), ModEnums.FieldType.Numero))
                    FieldValues.Add(New CLS_FieldValues("Tab_htBookId", CStr(.Tab_htBookId), ModEnums.FieldType.Numero))
                    FieldValues.Add(New CLS_FieldValues("Tab_tcBookId", CStr(.Tab_tcBookId), ModEnums.FieldType.Numero))
                    FieldValues.Add(New CLS_FieldValues("TabConfBookId", CStr(.TabConfBookId), ModEnums.FieldType.Numero))
                    FieldValues.Add(New CLS_FieldValues("FR240010BookId", CStr(.FR240010BookId), ModEnums.FieldType.Numero))
                    Result = eBOOK.DataLayer.Functions.InsertinBook(BookName, FieldValues, Nothing)
                End With
            Else
                Throw New Exception("GeneralCfg es Nothing")
            End If
        Catch ex As Exception
            Dim msgException As String = String.Format("CLS_GeneralConfigDAL --> Insert() --> Error Message:{0}", ex.Message)
            Console.WriteLine(msgException)
            Throw New Exception(msgException)
        End Try

        Return Result
    End Function

    ''' <summary>
    ''' Sends the same field list as Insert plus Id, and also passes .Id as the last argument to
    ''' UpdateinBook to choose the record. An Id never set on the object, for example on the blank
    ''' instance GetEntityObject returns for an empty table, is passed unchanged.
    ''' </summary>
    Public Shared Function Update(ByVal GeneralCfg As CLS_GeneralConfigInfo) As Integer
        Dim Result As Integer

        Try
            If GeneralCfg Is Nothing = False Then
                With GeneralCfg
                    Dim FieldValues As New List(Of CLS_FieldValues)
                    FieldValues.Add(New CLS_FieldValues("Id", CStr(.Id), ModEnums.FieldType.Numero))
                    FieldValues.Add(New CLS_FieldValues("Db_CapctBookId", CStr(.Db_CapctBookId), ModEnums.FieldType.Numero))
                    FieldValues.Add(New CLS_FieldValues("Db_DatosBookId", CStr(.Db_DatosBookId), ModEnums.FieldType.Numero))
                    FieldValues.Add(New CLS_FieldValues("Tab_EstBookId", CStr(.Tab_EstBookId), ModEnums.FieldType.Numero))
                    FieldValues.Add(New CLS_FieldValues("Tabcia73BookId", CStr(.Tabcia73BookId), ModEnums.FieldType.Numero))
                    FieldValues.Add(New CLS_FieldValues("Tab_htBookId", CStr(.Tab_htBookId), ModEnums.FieldType.Numero))
                    FieldValues.Add(New CLS_FieldValues("Tab_tcBookId", CStr(.Tab_tcBookId), ModEnums.FieldType.Numero))
                    FieldValues.Add(New CLS_FieldValues("TabConfBookId", CStr(.TabConfBookId), ModEnums.FieldType.Numero))
                    FieldValues.Add(New CLS_FieldValues("FR240010BookId", CStr(.FR240010BookId), ModEnums.FieldType.Numero))
                    Result = eBOOK.DataLayer.Functions.UpdateinBook(BookName, FieldValues, Nothing, .Id)
                End With
            Else
                Throw New Exception("GeneralCfg es Nothing")
            End If
        Catch ex As Exception
            Dim msgException As String = String.Format("CLS_GeneralConfigDAL --> Update() --> Error Message:{0}", ex.Message)
            Console.WriteLine(msgException)
            Throw New Exception(msgException)
        End Try

        Return Result
    End Function

#End Region

End Class

''' <summary>
''' Builds report data from the tables named in the general configuration; it holds no state of its
''' own.
''' </summary>
Public Class CLS_StatisticReportsDAL

#Region "Public Function"

    ''' <summary>
    ''' StatCode1 must be non-empty, while StatCode2 is optional. Steps run in order: load
    ''' configuration, resolve table names, look up the code or codes, then build and run the batch.
    ''' Each failing check throws a Spanish message that the catch below wraps.
    ''' </summary>
    Public Shared Function GetStatisticReport(ByVal CloseDate As DateTime, ByVal HotelId As Integer, ByVal StatCode1 As String, ByVal StatCode2 As String) As DataTable
        Dim Result As DataTable
        Dim ST52TableName As String
        Dim FR240010TableName As String
        Dim TS018TableName As String

        Try
            If Not String.IsNullOrEmpty(StatCode1) Then
                Dim Cfg As CLS_GeneralConfigInfo = CLS_GeneralConfigDAL.GetEntityObject
                ' An Id above zero is the test for a real configuration row; the blank instance
                ' from an empty header table fails it and leads to "No se encontró configuración
                ' general del sistema."
                If Cfg.Id > 0 Then
                    ' Table names are resolved here by book id, through the overload that takes an
                    ' Integer, unlike GetEntityObject, which resolves by book name.
                    ST52TableName = eBOOK.DataLayer.Functions.GetHeaderTableName(Cfg.TabConfBookId)
                    FR240010TableName = eBOOK.DataLayer.Functions.GetHeaderTableName(Cfg.FR240010BookId)
                    TS018TableName = eBOOK.DataLayer.Functions.GetHeaderTableName(Cfg.Tab_EstBookId)
                    ' Only the ST52 and FR240010 names are checked before continuing.
                    If Not String.IsNullOrEmpty(ST52TableName) AndAlso Not String.IsNullOrEmpty(FR240010TableName) Then
                        ' Starts at 0, so when StatCode2 is empty the later "> 0" check fails and
                        ' no second code condition is built.
                        Dim QueConsSWHD As Object = 0
                        ' Single quotes in StatCode1 are doubled so the code stays one SQL string
                        ' literal, e.g. O'Neil becomes 'O''Neil'. HotelId is an Integer and goes
                        ' in unquoted. Column names are used exactly as written.
                        Dim SQLStr As String = String.Format("SELECT 礫碼 FROM {0} WHERE "" Co. ""='{1}' and 嶺離 = {2}", ST52TableName, StatCode1.Replace("'", "''"), HotelId)
                        Dim ConnStr As String = LORVAVEX.PROCNASA.[GLOBAL].CONFIG.SystemConnectionString
                        Dim PFConsScalar As Object = SQLDisconectedSchema.ExecuteScalar(SQLStr, ConnStr)
                        If Not String.IsNullOrEmpty(StatCode2) Then
                            QueConsSWHD = SQLDisconectedSchema.ExecuteScalar(String.Format("SELECT 礫碼 FROM {0} WHERE "" Co. ""='{1}' and 嶺離 = {2}", ST52TableName, StatCode2.Replace("'", "''"), HotelId), ConnStr)
                        End If
                        ' The first lookup must give a positive number; Nothing, a non-numeric
                        ' value or 0 all end in "No se encontro el consignatario".
                        If Not PFConsScalar Is Nothing AndAlso IsNumeric(PFConsScalar) AndAlso CType(PFConsScalar, Integer) > 0 Then
                            ' Example: a lookup result of 15 gives ts004sts='15', so the next
                            ' query text becomes SELECT konst FROM <FR240010 table> WHERE
                            ' ts004sts='15'.
                            Dim TS004STSCode As String = String.Format("ts004sts='{0}'", PFConsScalar)
                            Dim TS004STS2 As String = String.Empty
                            ' The second result is used only if it is also numeric and positive;
                            ' otherwise TS004STS2 stays empty and the following block is skipped.
                            If Not QueConsSWHD Is Nothing AndAlso IsNumeric(QueConsSWHD) AndAlso CType(QueConsSWHD, Integer) > 0 Then
                                TS004STS2 = String.Format("ts004sts='{0}'", QueConsSWHD)
                            End If

                            Dim FR240010Consign As String = String.Format("SELECT konst FROM {0} WHERE {1}", FR240010TableName, TS004STSCode)
                            Dim FR240010Consign2 As String = String.Empty
                            Dim FR240010ConsignFilter As New StringBuilder(String.Format("", FR240010Consign))
                            Dim FR240010ConsignSend As New StringBuilder(String.Format("SELECT konst FROM {0} WHERE {1}", FR240010TableName, TS004STSCode))
                            If Not String.IsNullOrEmpty(TS004STS2) Then
                                ' With a second result of 20 this becomes SELECT konst FROM
                                ' <FR240010 table> WHERE ts004sts='20', whose konst values the
                                ' next line excludes through NOT IN.
                                FR240010Consign2 = String.Format("SELECT konst FROM {0} WHERE {1}", FR240010TableName, TS004STS2)
                                FR240010ConsignFilter.Append(String.Format(" AND konst not IN ({0})", FR240010Consign2))
                                FR240010ConsignSend.Append(String.Format("", FR240010TableName, TS004STS2))
                            End If

                            Dim StatusVar As New StringBuilder

                            StatusVar.AppendLine(String.Format("", TS018TableName))
                            StatusVar.AppendLine(String.Format("", FR240010Consign, TS018TableName))
                            StatusVar.AppendLine(String.Format("", FR240010TableName, Format(CloseDate, "")))
                            StatusVar.AppendLine(String.Format("", FR240010TableName, Format(CloseDate, "")))
                            StatusVar.AppendLine(String.Format("", FR240010TableName, Format(CloseDate, "")))
                            StatusVar.AppendLine(String.Format("", FR240010TableName, Format(CloseDate, "")))
                            StatusVar.AppendLine(String.Format("", FR240010TableName, Format(CloseDate, "")))
                            StatusVar.AppendLine(String.Format("", FR240010TableName))
                            StatusVar.AppendLine(String.Format("", FR240010TableName))
                            StatusVar.AppendLine(String.Format("", FR240010TableName))
                            StatusVar.AppendLine(String.Format("", FR240010TableName))
                            StatusVar.AppendLine(String.Format("", FR240010TableName))
                            StatusVar.AppendLine(String.Format("", FR240010TableName))
                            StatusVar.AppendLine(String.Format("", TS018TableName))
                            StatusVar.AppendLine(String.Format("", TS018TableName, FR240010Consign, HotelId))
                            StatusVar.AppendLine(String.Format("", FR240010TableName, Format(CloseDate, "")))
                            StatusVar.AppendLine(String.Format("", FR240010TableName, HotelId))
                            StatusVar.AppendLine(String.Format("", TS018TableName, FR240010ConsignSend.ToString, FR240010TableName))

                            ' The accumulated lines are sent as one command text over the system
                            ' connection string, and the returned table becomes the result.
                            Result = SQLDisconectedSchema.ExecuteDatatable(StatusVar.ToString, ConnStr)
                        Else
                            Throw New Exception("No se encontro el consignatario")
                        End If
                    Else
                        Throw New Exception("No se encontraron los  libros con las tablas TAB_CONF y FR240010.")
                    End If
                Else
                    Throw New Exception("No se encontró configuración general del sistema.")
                End If
            Else
                Throw New Exception("El parámetro de código estadístico es inválido")
            End If
        Catch ex As Exception
            Dim msgException As String = String.Format("CLS_StatisticReportsDAL --> GetStatisticReport() --> Error Message:{0}", ex.Message)
            Console.WriteLine(msgException)
            Throw New Exception(msgException)
        End Try

        Return Result
    End Function

#End Region

End Class
End Namespace
