Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.PROCNASA.GLOBAL
Imports LORVAVEX.PROCNASA.Funciones
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer
Imports System.Text
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer

Namespace eBOOK.DataLayer
Public Class CLS_Conf_Bloq

#Region " 1. Contructores "

    ''' <summary>
    ''' Connection string that every query in this class runs against unless a method takes its own;
    ''' it stays Nothing when the parameterless constructor runs while CONFIG is Nothing.
    ''' </summary>
    Dim _ConnectionString As String
    ''' <summary>
    ''' Read only by GetBookId(String). When it is set, that lookup goes through this object instead
    ''' of opening by connection string.
    ''' </summary>
    Dim _Transaction As CLS_SqlCommandWithTransaction

    ''' <summary>
    ''' Takes the system connection string from the global CONFIG when one exists. Otherwise
    ''' ConnectionString stays Nothing and must be assigned before any query method is called.
    ''' </summary>
    Public Sub New()
        If Not CONFIG Is Nothing Then
            _ConnectionString = CONFIG.SystemConnectionString
        End If
    End Sub

    ''' <summary>
    ''' Uses the given connection string as is, with no check for empty or Nothing; the methods
    ''' below pass it straight to the SQL helpers.
    ''' </summary>
    Public Sub New(ByVal ConnectionString As String)
        Me._ConnectionString = ConnectionString
    End Sub

    Public Property ConnectionString As String
        Get
            Return Me._ConnectionString
        End Get
        Set(ByVal value As String)
            Me._ConnectionString = value
        End Set
    End Property

    ''' <summary>
    ''' Only GetBookId(String) consults this property. Setting it does not change how Insert,
    ''' Update, Delete or the other lookups run.
    ''' </summary>
    Public Property Transaction As CLS_SqlCommandWithTransaction
        Get
            Return _Transaction
        End Get
        Set(ByVal value As CLS_SqlCommandWithTransaction)
            _Transaction = value
        End Set
    End Property

#End Region


#Region "Insert Block"

    ''' <summary>
    ''' Builds a T-SQL batch: an INSERT into CONF_CTL_BLOQUE followed by SELECT SCOPE_IDENTITY(), so
    ''' the single scalar the batch returns is the identity generated for the new row. It is
    ''' Protected Friend Overridable, so a subclass can replace the script while Insert still
    ''' executes whatever this returns. The 38 column names and the 38 values must stay in the same
    ''' order and count; adding a column means adding its value at the same position in the value
    ''' list.
    ''' </summary>
    Protected Friend Overridable Function GetInsertScript(ByVal BookInfo As CLS_BookInfo) As String
        Dim SqlScript As String = Nothing

        Try
            If Not BookInfo Is Nothing Then
                With BookInfo
                    ' A table name that is Nothing or empty is written as the SQL keyword NULL,
                    ' not as an empty quoted string. A non-empty name is escaped and wrapped in
                    ' single quotes. The detail name on the next line follows the same rule.
                    Dim HeaderTN As String = IIf(Not String.IsNullOrEmpty(.HeaderTableName), String.Format("'{0}'", sqlEscape(.HeaderTableName)), "NULL")
                    Dim DetailTN As String = IIf(Not String.IsNullOrEmpty(.DetailTableName), String.Format("'{0}'", sqlEscape(.DetailTableName)), "NULL")

                    ' Value positions, in order: TemplateId is written twice, into NUMPLANT and
                    ' TEMPLATE_ID; Status becomes FLGOK only for eStatus.Active and FLGCANCEL for
                    ' any other value; isMonthlyBook chooses FLGMONTHLYBOOK or FLGDAILYBOOK; the
                    ' four Boolean flags after ISVIRTUAL are written as 1 or 0; a projectId of 0
                    ' is stored as NULL; annexCount and doubleSigned get NULL and
                    ' startToFirstDocument gets 0. The date columns are not part of the insert.
                    ' Update writes a slightly different set of columns, so any column added here
                    ' must be checked there as well.
                    SqlScript = "INSERT INTO CONF_CTL_BLOQUE " & vbCrLf & _
                                "(BLOQDS, BLOQDSC, BLOQTEXT, NUMPLANT, BLOQINI, BLOQACT, " & vbCrLf & _
                                    "BLOQSTATUS, BLOQLOGIN, BLOQREP, BLOQPOS, BLOQEST, BLOQREP2, " & vbCrLf & _
                                    "BLOQPREPRO, BLOQPARAMPRE, BLOQNPREPRO, BLOQNPARAMPRE, ISVIRTUAL, ISWORKSPACE, " & vbCrLf & _
                                    "ISINTERNAL, ISEXCEL, Partial_Name_1, Partial_Name_2, Partial_Name_3, Partial_Name_4, " & vbCrLf & _
                                    "Partial_Name_5, TASKLIST_A, TASKLIST_B, CARPETA, ISFORMODULE, MODULE_NAME, " & vbCrLf & _
                                    "ID_OBJETO_OBLIG, project_id, annexCount, doubleSigned, startToFirstDocument, TEMPLATE_ID, HEADER_TABLE_NAME, DETAIL_TABLE_NAME )" & vbCrLf & _
                                "VALUES" & vbCrLf & _
                                "(" & _
                                PROP & sqlEscape(.Name) & PROP & VIRGULILLA & sqlEscape(.sobrenombre) & PROP & VIRGULILLA & sqlEscape(.Description) & PROP & VIRGULA & _
                                CStr(.TemplateId) & VIRGULA & _
                                CStr(.InitialFolio) & VIRGULA & CStr(.ActualFolio) & VIRGULA & _
                                PROP & IIf(.Status = CLS_BookInfo.eStatus.Active, FLGOK, FLGCANCEL) & (PROP & VIRGULILLA) & sqlEscape(.LastUser) & (PROP & VIRGULILLA) & _
                                sqlEscape(.Report1) & (PROP & VIRGULA) & _
                                .Position & (VIRGULA & PROP) & _
                                IIf(.isMonthlyBook, FLGMONTHLYBOOK, FLGDAILYBOOK) & (PROP & VIRGULILLA) & _
                                sqlEscape(.Report2) & (PROP & VIRGULILLA) & _
                                sqlEscape(.OptionalProcess) & (PROP & VIRGULILLA) & _
                                sqlEscape(.OptionalParameters) & (PROP & VIRGULILLA) & _
                                sqlEscape(.MandatoryProcess) & (PROP & VIRGULILLA) & _
                                sqlEscape(.MandatoryParameters) & (PROP & VIRGULA) & _
                                IIf(.IsVirtualBook, FLGVIRTUAL, FLGNOVIRTUAL) & VIRGULA & _
                                IIf(.IsWorkSpace, 1, 0) & VIRGULA & _
                                IIf(.IsInternalBook, 1, 0) & VIRGULA & _
                                IIf(.IsExcelBook, 1, 0) & (VIRGULA & PROP) & _
                                sqlEscape(.PartialName1) & (PROP & VIRGULILLA) & _
                                sqlEscape(.PartialName2) & (PROP & VIRGULILLA) & _
                                sqlEscape(.PartialName3) & (PROP & VIRGULILLA) & _
                                sqlEscape(.PartialName4) & (PROP & VIRGULILLA) & _
                                sqlEscape(.PartialName5) & (PROP & VIRGULA) & _
                                .TaskList1 & VIRGULA & .TaskList2 & (VIRGULA & PROP) & _
                                sqlEscape(.Folder) & (PROP & VIRGULA) & _
                                IIf(.IsForModule, 1, 0) & (VIRGULA & PROP) & _
                                sqlEscape(.ModuleName) & (PROP & VIRGULA) & _
                                .IdObjetoObligatorio & VIRGULA & _
                                IIf(.projectId <> 0, .projectId, "NULL") & ", NULL" & vbCrLf & _
                                ", NULL," & vbCrLf & _
                                " 0" & ", " & _
                                .TemplateId & VIRGULA & HeaderTN & VIRGULA & DetailTN & _
                                ")" & vbCrLf & "SELECT SCOPE_IDENTITY()" & vbCrLf
                End With
            Else
                ' This throw is caught by the Catch just below, so a Nothing BookInfo reaches the
                ' caller with the MESSAGE_SUBERRORINFO prefix. Through Insert it also gets the
                ' ERROR_SAVING_CONSTANTE wrapping.
                Throw New Exception(MESSAGE_DB_NOPARAMS)
            End If
        Catch ex As Exception
            ' The message is printed to the console and rethrown as a new Exception that carries
            ' only the text, with no inner exception attached. Every method in this class reports
            ' errors the same way.
            Dim Err = MESSAGE_SUBERRORINFO & ex.Message
            Console.WriteLine(Err)
            Throw New Exception(Err)
        End Try

        Return SqlScript
    End Function

    ''' <summary>
    ''' Returns the new BLOQID, which is the SCOPE_IDENTITY value the script's final SELECT
    ''' produces. The scalar result is converted to Integer implicitly.
    ''' </summary>
    Public Function Insert(ByVal BookInfo As CLS_BookInfo) As Integer
        Try
            ' The script is generated first, so failures from GetInsertScript, including a Nothing
            ' BookInfo, arrive here already wrapped once and are wrapped again below.
            Return SqlHelper.ExecuteScalar(GetInsertScript(BookInfo), ConnectionString)
        Catch ex As Exception
            Dim ErrText As String = String.Format(ERROR_SAVING_CONSTANTE, ex.Message)
            Console.WriteLine(ErrText)
            Throw New Exception(ErrText)
        End Try
    End Function

#End Region

#Region "Update Block"

    Public Function Update(ByVal BookInfo As CLS_BookInfo) As Integer
        Try

            ' When BookInfo is Nothing, no SQL runs and no exception is thrown. Execution falls
            ' out of the function, which then returns 0, the default Integer.
            If Not BookInfo Is Nothing Then
                With BookInfo
                    ' Dates are sent as Format(date, "yyyyMMdd") and CAST to DATETIME, so only
                    ' year, month and day reach the column and the time of day becomes midnight.
                    ' The unseparated digit form is read by SQL Server the same way under any
                    ' language setting. Unlike Insert, project_id is written as the raw number, so
                    ' a projectId of 0 is stored as 0 here rather than NULL. ISFORMODULE is
                    ' written as a quoted 1 or 0.
                    Return SqlHelper.ExecuteScalar("UPDATE CONF_CTL_BLOQUE " & vbCrLf & _
                                                            "SET" & vbCrLf & _
                                                                "BLOQDS = '" & sqlEscape(.Name) & "'," & vbCrLf & _
                                                                "BLOQDSC = '" & sqlEscape(.sobrenombre) & "'," & vbCrLf & _
                                                                "BLOQTEXT = '" & sqlEscape(.Description) & "'," & vbCrLf & _
                                                                "NUMPLANT = " & .TemplateId & "," & vbCrLf & _
                                                                "BLOQFBTC = CAST( '" & Format(.CloseDate, "yyyyMMdd") & "' AS DATETIME )," & vbCrLf & _
                                                                "BLOQSTATUS = " & IIf(.Status = CLS_BookInfo.eStatus.Active, FLGOK, FLGCANCEL) & _
                                                                ("," & vbCrLf & "BLOQLOGIN = '") & sqlEscape(.LastUser) & _
                                                                ("'," & vbCrLf & "BLOQFLM = CAST( '") & Format(.LastModification, "yyyyMMdd") & _
                                                                ("' AS DATETIME )," & vbCrLf & "BLOQREP = '") & sqlEscape(.Report1) & _
                                                                ("'," & vbCrLf & "BLOQPOS = ") & .Position & _
                                                                ("," & vbCrLf & "BLOQEST = '") & IIf(.isMonthlyBook, FLGMONTHLYBOOK, FLGDAILYBOOK) & _
                                                                ("'," & vbCrLf & "BLOQREP2 = '") & sqlEscape(.Report2) & _
                                                                ("'," & vbCrLf & "BLOQPREPRO = '") & sqlEscape(.OptionalProcess) & _
                                                                ("'," & vbCrLf & "BLOQPARAMPRE = '") & sqlEscape(.OptionalParameters) & _
                                                                ("'," & vbCrLf & "BLOQNPREPRO = '") & sqlEscape(.MandatoryProcess) & _
                                                                ("'," & vbCrLf & "BLOQNPARAMPRE = '") & sqlEscape(.MandatoryParameters) & _
                                                                ("'," & vbCrLf & "ISVIRTUAL = '") & IIf(.IsVirtualBook, FLGVIRTUAL, FLGNOVIRTUAL) & _
                                                                ("'," & vbCrLf & "ISWORKSPACE = ") & IIf(.IsWorkSpace, 1, 0) & _
                                                                ("," & vbCrLf & "ISINTERNAL = ") & IIf(.IsInternalBook, 1, 0) & _
                                                                ("," & vbCrLf & "ISEXCEL = ") & IIf(.IsExcelBook, 1, 0) & _
                                                                ("," & vbCrLf & "Partial_Name_1 = '") & sqlEscape(.PartialName1) & _
                                                                ("'," & vbCrLf & "Partial_Name_2 = '") & sqlEscape(.PartialName2) & _
                                                                ("'," & vbCrLf & "Partial_Name_3 = '") & sqlEscape(.PartialName3) & _
                                                                ("'," & vbCrLf & "Partial_Name_4 = '") & sqlEscape(.PartialName4) & _
                                                                ("'," & vbCrLf & "Partial_Name_5 = '") & sqlEscape(.PartialName5) & _
                                                                ("'," & vbCrLf & "TASKLIST_A = ") & .TaskList1 & _
                                                                ("," & vbCrLf & "TASKLIST_B = ") & .TaskList2 & _
                                                                ("," & vbCrLf & "CARPETA = '") & sqlEscape(.Folder) & _
                                                                ("'," & vbCrLf & "ISFORMODULE = '") & IIf(.IsForModule, 1, 0) & _
                                                                ("'," & vbCrLf & "MODULE_NAME = '") & sqlEscape(.ModuleName) & _
                                                                ("'," & vbCrLf & "ID_OBJETO_OBLIG = ") & .IdObjetoObligatorio & _
                                                                ("," & vbCrLf & "project_id = ") & .projectId & _
                                                            (vbCrLf & "WHERE BLOQID = ") & .Id & "; SELECT @@ROWCOUNT" & vbCrLf _
                                                        , ConnectionString)
                End With
            End If

        Catch ex As Exception
            ' Every failure is reported through ERROR_UPDATING with the original message text
            ' appended.
            Dim ErrText As String = String.Format(ERROR_UPDATING, ex.Message)
            Console.WriteLine(ErrText)
            Throw New Exception(ErrText)
        End Try
    End Function

#End Region

    Public Function Delete(ByVal BookId As Integer) As Integer
        Try
            ' The Integer parameter is concatenated directly, so the statement always contains a
            ' numeric literal.
            Return SqlHelper.ExecuteScalar("DELETE FROM CONF_CTL_BLOQUE WHERE BLOQID = " & BookId & " ; SELECT @@ROWCOUNT", ConnectionString)
        Catch ex As Exception
            Dim ErrText = MSG_ERRORDELETE + ex.Message
            Console.WriteLine(ErrText)
            Throw New Exception(ErrText)
        End Try
    End Function

    ''' <summary>
    ''' Soft-deletes a block. The block, its document bodies, its view column maps and its views are
    ''' marked with -1, and then the mother records tied to the block's header table are marked as
    ''' well. All statements go to the server as one batch in a single call. The status '-1' is the
    ''' value GetSimpleHelpTable shows as cancelled and that GetBookSimpleReport filters out.
    ''' </summary>
    Public Function DeleteLogic(ByVal BookId As Integer) As Integer
        Dim Script As New StringBuilder

        Try
            ' BLOQSTATUS is a character column, hence the quoted '-1'. GetBookSimpleReport lists
            ' only BLOQSTATUS = '1', so the block drops out of that report once this runs.
            Script.AppendLine("UPDATE CONF_CTL_BLOQUE SET BLOQSTATUS = '-1' WHERE BLOQID = " & BookId & ";")
            ' Document rows are marked through DocStatus. GetSimpleHelpTable counts only documents
            ' with DOCSTATUS = 1, so after this the block shows 0 documents.
            Script.AppendLine("UPDATE CONF_CTL_DOCSTOFILL_BODY SET DocStatus = '-1' WHERE BookId = " & BookId & ";")
            ' These two views tables use a numeric isDeleted flag rather than a status string,
            ' which is why the -1 is unquoted here.
            Script.AppendLine("UPDATE CONF_CTL_DOCSTOFILL_VIEWS_COLS_MAP SET isDeleted = -1 WHERE bookId = " & BookId & ";")
            Script.AppendLine("UPDATE CONF_CTL_DOCSTOFILL_VIEWS SET isDeleted = -1 WHERE bookId = " & BookId & ";")

            ' The header table name has to be resolved before the batch is built, because the
            ' INSERT-free UPDATE below names that table directly in its subquery.
            Dim Table As String = Functions.GetHeaderTableName(BookId, ConnectionString)
            Functions.GetDetailTableName(BookId)
            ' Marks every INFO_RADICADO_MADRE record whose Radicado appears as IDTRAMITE in the
            ' block's header table, limited to header rows whose IDNEXO is an IDDOCELEC in
            ' INFO_NEXOS for IDNEXO = BookId. This statement is appended last, so it runs after
            ' the four UPDATEs above within the same batch.
            Script.AppendLine(String.Format("UPDATE INFO_RADICADO_MADRE SET STATUS = '-1' WHERE Radicado IN ( SELECT IDTRAMITE FROM {0} WHERE IDNEXO IN (SELECT IDDOCELEC FROM INFO_NEXOS WHERE IDNEXO = {1}))", Table, BookId))

            ' Uses the SQLDisconectedSchema helper rather than SqlHelper, and runs against this
            ' instance's ConnectionString.
            Return LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.DataAccess.SQL.SQLDisconectedSchema.ExecuteScalar(Script.ToString, ConnectionString)
        Catch ex As Exception
            Dim ErrText = "Error al eliminar logicamente el bloque: " + ex.Message
            Console.WriteLine(ErrText)
            Throw New Exception(ErrText)
        End Try
    End Function

#Region "Select Block"

    ''' <summary>
    ''' Loads one block by primary key. It returns Nothing when no row matches, and maps only the
    ''' first row when there are several.
    ''' </summary>
    Public Function GetBook(ByVal BookId As Integer) As CLS_BookInfo
        Dim NewBookInfo As CLS_BookInfo = Nothing

        Try
            ' SELECT * is required because GetBook(DataRow) reads columns by name and needs all of
            ' them to be present.
            Dim dtBook As DataTable = SqlHelper.ExecuteDatatable("SELECT * FROM CONF_CTL_BLOQUE WHERE BLOQID = " & BookId, ConnectionString)
            If Not dtBook Is Nothing AndAlso dtBook.Rows.Count > 0 Then
                NewBookInfo = GetBook(dtBook.Rows(0))
            End If

        Catch ex As Exception
            Dim ErrText = "Error al obtener la constante " & ex.Message
            Console.WriteLine(ErrText)
            Throw New Exception(ErrText)
        End Try

        Return NewBookInfo

    End Function

    ''' <summary>
    ''' Looks the block up by BLOQDSC, the column filled from the sobrenombre property, not by
    ''' BLOQDS. GetBookId, by contrast, matches BLOQDS. It returns Nothing when no row matches.
    ''' </summary>
    Public Function GetBook(ByVal BookName As String) As CLS_BookInfo
        Dim NewBookInfo As CLS_BookInfo = Nothing

        Try
            ' Single quotes in the name are doubled before it is placed inside the literal. For
            ' example, O'Neil becomes O''Neil. The comparison is an exact equality, not a LIKE
            ' match.
            Dim dtBook As DataTable = SqlHelper.ExecuteDatatable("SELECT * FROM CONF_CTL_BLOQUE WHERE BLOQDSC = '" & Replace(BookName, "'", "''") & "'", ConnectionString)
            If Not dtBook Is Nothing AndAlso dtBook.Rows.Count > 0 Then
                NewBookInfo = GetBook(dtBook.Rows(0))
            End If

        Catch ex As Exception
            Dim ErrText = "Error al obtener la constante " & ex.Message
            Console.WriteLine(ErrText)
            Throw New Exception(ErrText)
        End Try

        Return NewBookInfo
    End Function

    ''' <summary>
    ''' Same lookup by BLOQDSC as GetBook(String), but the row is mapped into a CLS_BookInfo_Long
    ''' through GetBookLong. It returns Nothing when nothing matches.
    ''' </summary>
    Public Function GetBook_Long(ByVal BookName As String) As CLS_BookInfo_Long
        Dim NewBookInfo As CLS_BookInfo_Long = Nothing

        Try
            ' The query is identical to the one in GetBook(String), so both methods find the same
            ' row for the same name.
            Dim dtBook As DataTable = SqlHelper.ExecuteDatatable("SELECT * FROM CONF_CTL_BLOQUE WHERE BLOQDSC = '" & Replace(BookName, "'", "''") & "'", ConnectionString)
            If Not dtBook Is Nothing AndAlso dtBook.Rows.Count > 0 Then
                NewBookInfo = GetBookLong(dtBook.Rows(0))
            End If

        Catch ex As Exception
            Dim ErrText = "Error al obtener el bloque " & ex.Message
            Console.WriteLine(ErrText)
            Throw New Exception(ErrText)
        End Try

        Return NewBookInfo
    End Function

    ''' <summary>
    ''' Maps a CONF_CTL_BLOQUE row onto a new CLS_BookInfo. The row must contain every column read
    ''' here; a missing column makes Row.Item throw. This is why callers select * and why
    ''' SimpleHelp_FindBy, which selects three columns, builds its objects by hand. A Nothing row
    ''' throws MESSAGE_BOOKINFOROW_ROWIN_NOTHING, unwrapped.
    ''' </summary>
    Public Function GetBook(ByVal Row As DataRow) As CLS_BookInfo
        If Not Row Is Nothing Then
            Dim NewBookInfo As New CLS_BookInfo
            With NewBookInfo
                ' Numeric and date columns are converted only when they are not DBNull. A NULL
                ' leaves the property at whatever value the CLS_BookInfo constructor gave it.
                If Not IsDBNull(Row.Item("BLOQID")) Then
                    .Id = CInt(Row.Item("BLOQID"))
                End If
                ' Text columns skip the DBNull check, because DBNull.ToString returns an empty
                ' string. A NULL name therefore arrives as "", and surrounding spaces from
                ' fixed-width columns are trimmed away.
                .Name = Row.Item("BLOQDS").ToString.Trim
                .sobrenombre = Row.Item("BLOQDSC").ToString.Trim
                .Description = Row.Item("BLOQTEXT").ToString.Trim
                If Not IsDBNull(Row.Item("NUMPLANT")) Then
                    .TemplateId = CInt(Row.Item("NUMPLANT"))
                End If
                If Not IsDBNull(Row.Item("BLOQFCRE")) Then
                    .CreateDate = CDate(Row.Item("BLOQFCRE"))
                End If
                If Not IsDBNull(Row.Item("BLOQFBTC")) Then
                    .CloseDate = CDate(Row.Item("BLOQFBTC"))
                End If
                If Not IsDBNull(Row.Item("BLOQINI")) Then
                    .InitialFolio = CInt(Row.Item("BLOQINI"))
                End If
                If Not IsDBNull(Row.Item("BLOQACT")) Then
                    .ActualFolio = CInt(Row.Item("BLOQACT"))
                End If
                ' The status text is trimmed and upper-cased before comparison. A value matching
                ' neither FLGOK nor FLGCANCEL leaves Status at its constructor default instead of
                ' raising an error.
                Select Case Row.Item("BLOQSTATUS").ToString.Trim.ToUpper
                    Case FLGOK
                        .Status = CLS_BookInfo.eStatus.Active
                    Case FLGCANCEL
                        .Status = CLS_BookInfo.eStatus.Cancelled
                End Select
                .LastUser = Row.Item("BLOQLOGIN").ToString.Trim
                If Not IsDBNull(Row.Item("BLOQFLM")) Then
                    .LastModification = CDate(Row.Item("BLOQFLM"))
                End If
                .Report1 = Row.Item("BLOQREP").ToString.Trim
                If Not IsDBNull(Row.Item("BLOQPOS")) Then
                    .Position = CInt(Row.Item("BLOQPOS"))
                End If
                ' isMonthlyBook is only ever set to True here. Any other BLOQEST value, including
                ' NULL or the daily flag, keeps the constructor default.
                If Not IsDBNull(Row.Item("BLOQEST")) AndAlso Row.Item("BLOQEST").ToString.Trim.ToUpper = FLGMONTHLYBOOK Then
                    .isMonthlyBook = True
                End If
                .Report2 = Row.Item("BLOQREP2").ToString.Trim
                .OptionalProcess = Row.Item("BLOQPREPRO").ToString.Trim
                .OptionalParameters = Row.Item("BLOQPARAMPRE").ToString.Trim
                .MandatoryProcess = Row.Item("BLOQNPREPRO").ToString.Trim
                .MandatoryParameters = Row.Item("BLOQNPARAMPRE").ToString.Trim
                ' The comparison with FLGVIRTUAL is late-bound on the raw cell value. It is not
                ' trimmed or upper-cased, unlike the status and periodicity checks above.
                If Not IsDBNull(Row.Item("ISVIRTUAL")) AndAlso Row.Item("ISVIRTUAL") = FLGVIRTUAL Then
                    .IsVirtualBook = True
                End If
                If Not IsDBNull(Row.Item("ISWORKSPACE")) Then
                    .IsWorkSpace = CBool(Row.Item("ISWORKSPACE"))
                End If
                If Not IsDBNull(Row.Item("ISINTERNAL")) Then
                    .IsInternalBook = CBool(Row.Item("ISINTERNAL"))
                End If
                If Not IsDBNull(Row.Item("ISEXCEL")) Then
                    .IsExcelBook = CBool(Row.Item("ISEXCEL"))
                End If
                .PartialName1 = Row.Item("Partial_Name_1").ToString.Trim
                .PartialName2 = Row.Item("Partial_Name_2").ToString.Trim
                .PartialName3 = Row.Item("Partial_Name_3").ToString.Trim
                .PartialName4 = Row.Item("Partial_Name_4").ToString.Trim
                .PartialName5 = Row.Item("Partial_Name_5").ToString.Trim
                If Not IsDBNull(Row.Item("TASKLIST_A")) Then
                    .TaskList1 = CInt(Row.Item("TASKLIST_A"))
                End If
                If Not IsDBNull(Row.Item("TASKLIST_B")) Then
                    .TaskList2 = CInt(Row.Item("TASKLIST_B"))
                End If
                .Folder = Row.Item("CARPETA").ToString.Trim
                ' Accepts either 1 or True, so the column works whether it is stored as an integer
                ' or as a bit. Update writes it as '1' or '0'.
                If Not IsDBNull(Row.Item("ISFORMODULE")) AndAlso (Row.Item("ISFORMODULE") = 1 OrElse Row.Item("ISFORMODULE") = True) Then
                    .IsForModule = True
                End If
                .HeaderTableName = Row.Item("HEADER_TABLE_NAME").ToString.Trim
                .DetailTableName = Row.Item("DETAIL_TABLE_NAME").ToString.Trim
                .ModuleName = Row.Item("MODULE_NAME").ToString.Trim
                If Not IsDBNull(Row.Item("ID_OBJETO_OBLIG")) Then
                    .IdObjetoObligatorio = CInt(Row.Item("ID_OBJETO_OBLIG"))
                End If
                ' A NULL project_id becomes 0. This mirrors Insert, which writes a projectId of 0
                ' back as NULL, so the two stay symmetric.
                .projectId = IIf(Row.Item("project_id") Is DBNull.Value, 0, Row.Item("project_id"))
            End With
            Return NewBookInfo

        Else
            ' Thrown without the console logging and wrapping the query methods use. When reached
            ' from FindBy, FindBy's Catch wraps it.
            Throw New Exception(MESSAGE_BOOKINFOROW_ROWIN_NOTHING)
        End If
    End Function

    ''' <summary>
    ''' Same mapping as GetBook(DataRow), but into CLS_BookInfo_Long. It does not read BLOQDSC into
    ''' a sobrenombre property and does not read project_id. BLOQACT is the one value read as a Long
    ''' rather than an Integer.
    ''' </summary>
    Public Function GetBookLong(ByVal Row As DataRow) As CLS_BookInfo_Long
        If Not Row Is Nothing Then
            Dim NewBookInfo As New CLS_BookInfo_Long
            With NewBookInfo
                If Not IsDBNull(Row.Item("BLOQID")) Then
                    .Id = CInt(Row.Item("BLOQID"))
                End If
                .Name = Row.Item("BLOQDS").ToString.Trim
                .Description = Row.Item("BLOQTEXT").ToString.Trim
                If Not IsDBNull(Row.Item("NUMPLANT")) Then
                    .TemplateId = CInt(Row.Item("NUMPLANT"))
                End If
                If Not IsDBNull(Row.Item("BLOQFCRE")) Then
                    .CreateDate = CDate(Row.Item("BLOQFCRE"))
                End If
                If Not IsDBNull(Row.Item("BLOQFBTC")) Then
                    .CloseDate = CDate(Row.Item("BLOQFBTC"))
                End If
                If Not IsDBNull(Row.Item("BLOQINI")) Then
                    .InitialFolio = CInt(Row.Item("BLOQINI"))
                End If
                If Not IsDBNull(Row.Item("BLOQACT")) Then
                    ' CLng rather than CInt, so an ActualFolio above the Integer range can be
                    ' loaded here without overflowing.
                    .ActualFolio = CLng(Row.Item("BLOQACT"))
                End If
                Select Case Row.Item("BLOQSTATUS").ToString.Trim.ToUpper
                    Case FLGOK
                        .Status = CLS_BookInfo_Long.eStatus.Active
                    Case FLGCANCEL
                        .Status = CLS_BookInfo_Long.eStatus.Cancelled
                End Select
                .LastUser = Row.Item("BLOQLOGIN").ToString.Trim
                If Not IsDBNull(Row.Item("BLOQFLM")) Then
                    .LastModification = CDate(Row.Item("BLOQFLM"))
                End If
                .Report1 = Row.Item("BLOQREP").ToString.Trim
                If Not IsDBNull(Row.Item("BLOQPOS")) Then
                    .Position = CInt(Row.Item("BLOQPOS"))
                End If
                If Not IsDBNull(Row.Item("BLOQEST")) AndAlso Row.Item("BLOQEST").ToString.Trim.ToUpper = FLGMONTHLYBOOK Then
                    .isMonthlyBook = True
                End If
                .Report2 = Row.Item("BLOQREP2").ToString.Trim
                .OptionalProcess = Row.Item("BLOQPREPRO").ToString.Trim
                .OptionalParameters = Row.Item("BLOQPARAMPRE").ToString.Trim
                .MandatoryProcess = Row.Item("BLOQNPREPRO").ToString.Trim
                .MandatoryParameters = Row.Item("BLOQNPARAMPRE").ToString.Trim
                If Not IsDBNull(Row.Item("ISVIRTUAL")) AndAlso Row.Item("ISVIRTUAL") = FLGVIRTUAL Then
                    .IsVirtualBook = True
                End If
                If Not IsDBNull(Row.Item("ISWORKSPACE")) Then
                    .IsWorkSpace = CBool(Row.Item("ISWORKSPACE"))
                End If
                If Not IsDBNull(Row.Item("ISINTERNAL")) Then
                    .IsInternalBook = CBool(Row.Item("ISINTERNAL"))
                End If
                If Not IsDBNull(Row.Item("ISEXCEL")) Then
                    .IsExcelBook = CBool(Row.Item("ISEXCEL"))
                End If
                .PartialName1 = Row.Item("Partial_Name_1").ToString.Trim
                .PartialName2 = Row.Item("Partial_Name_2").ToString.Trim
                .PartialName3 = Row.Item("Partial_Name_3").ToString.Trim
                .PartialName4 = Row.Item("Partial_Name_4").ToString.Trim
                .PartialName5 = Row.Item("Partial_Name_5").ToString.Trim
                If Not IsDBNull(Row.Item("TASKLIST_A")) Then
                    .TaskList1 = CInt(Row.Item("TASKLIST_A"))
                End If
                If Not IsDBNull(Row.Item("TASKLIST_B")) Then
                    .TaskList2 = CInt(Row.Item("TASKLIST_B"))
                End If
                .Folder = Row.Item("CARPETA").ToString.Trim
                If Not IsDBNull(Row.Item("ISFORMODULE")) AndAlso (Row.Item("ISFORMODULE") = 1 OrElse Row.Item("ISFORMODULE") = True) Then
                    .IsForModule = True
                End If
                .HeaderTableName = Row.Item("HEADER_TABLE_NAME").ToString.Trim
                .DetailTableName = Row.Item("DETAIL_TABLE_NAME").ToString.Trim
                .ModuleName = Row.Item("MODULE_NAME").ToString.Trim
                If Not IsDBNull(Row.Item("ID_OBJETO_OBLIG")) Then
                    .IdObjetoObligatorio = CInt(Row.Item("ID_OBJETO_OBLIG"))
                End If
            End With
            Return NewBookInfo

        Else
            Throw New Exception(MESSAGE_BOOKINFOROW_ROWIN_NOTHING)
        End If
    End Function

    ''' <summary>
    ''' Query by example. Each property of Book that differs from the value on a freshly constructed
    ''' CLS_BookInfo becomes a WHERE condition, and all conditions are joined with AND. It returns
    ''' Nothing, not an empty list, when no rows match, and throws a wrapped
    ''' MESSAGE_BOOKINFO_IN_NOTHING when Book is Nothing.
    ''' </summary>
    Public Function FindBy(ByVal Book As CLS_BookInfo) As List(Of CLS_BookInfo)
        Dim TheBooks As List(Of CLS_BookInfo) = Nothing

        Try
            If Not Book Is Nothing Then

                ' The blank instance supplies the default of every property. A criterion set to
                ' exactly its default value cannot be searched for, because it looks as if it had
                ' not been filled in.
                Dim dummyBook As New CLS_BookInfo
                Dim StringCondition As String = String.Empty

                ' Every block below follows the same pattern: the first condition is added bare,
                ' and later ones get an " AND " prefix. The result is a valid list without a
                ' leading AND. For example, Id 7 plus TemplateId 3 gives " BLOQID = 7 AND NUMPLANT
                ' = 3".
                If Book.Id <> dummyBook.Id Then
                    If StringCondition.Trim = String.Empty Then
                        StringCondition &= " BLOQID = " & Book.Id
                    Else
                        StringCondition &= " AND BLOQID = " & Book.Id
                    End If
                End If

                If Book.TemplateId <> dummyBook.TemplateId Then
                    If StringCondition.Trim = String.Empty Then
                        StringCondition &= " NUMPLANT = " & Book.TemplateId
                    Else
                        StringCondition &= " AND NUMPLANT = " & Book.TemplateId
                    End If
                End If

                ' String criteria use String.Compare with ignoreCase True. A value differing from
                ' the default only in letter case is treated as unset. Matching values are written
                ' with LIKE rather than =.
                If String.Compare(Book.Name, dummyBook.Name, True) <> 0 Then
                    If StringCondition.Trim = String.Empty Then
                        StringCondition &= " BLOQDS LIKE '" & sqlEscape(Book.Name) & "' "
                    Else
                        StringCondition &= " AND BLOQDS LIKE '" & sqlEscape(Book.Name) & "' "
                    End If
                End If

                ' Status has no default check, so a status condition is always added. Every search
                ' is therefore limited to blocks whose status is FLGOK when Book.Status is Active,
                ' and to FLGCANCEL otherwise.
                If StringCondition.Trim = String.Empty Then
                    StringCondition &= " BLOQSTATUS = '" & IIf(Book.Status = CLS_BookInfo.eStatus.Active, FLGOK, FLGCANCEL) & "' "
                Else
                    StringCondition &= " AND BLOQSTATUS = '" & IIf(Book.Status = CLS_BookInfo.eStatus.Active, FLGOK, FLGCANCEL) & "' "
                End If

                If Book.ActualFolio <> dummyBook.ActualFolio Then
                    If StringCondition.Trim = String.Empty Then
                        StringCondition &= " BLOQACT = " & Book.ActualFolio
                    Else
                        StringCondition &= " AND BLOQACT = " & Book.ActualFolio
                    End If
                End If

                If Book.InitialFolio <> dummyBook.InitialFolio Then
                    If StringCondition.Trim = String.Empty Then
                        StringCondition &= " BLOQINI = " & Book.InitialFolio
                    Else
                        StringCondition &= " AND BLOQINI = " & Book.InitialFolio
                    End If
                End If

                If Book.TaskList1 <> dummyBook.TaskList1 Then
                    If StringCondition.Trim = String.Empty Then
                        StringCondition &= " TASKLIST_A = " & Book.TaskList1
                    Else
                        StringCondition &= " AND TASKLIST_A = " & Book.TaskList1
                    End If
                End If

                If Book.TaskList2 <> dummyBook.TaskList2 Then
                    If StringCondition.Trim = String.Empty Then
                        StringCondition &= " TASKLIST_B = " & Book.TaskList2
                    Else
                        StringCondition &= " AND TASKLIST_B = " & Book.TaskList2
                    End If
                End If

                If String.Compare(Book.Description, dummyBook.Description, True) <> 0 Then
                    If StringCondition.Trim = String.Empty Then
                        StringCondition &= " BLOQTEXT LIKE '" & sqlEscape(Book.Description) & "' "
                    Else
                        StringCondition &= " AND BLOQTEXT LIKE '" & sqlEscape(Book.Description) & "' "
                    End If
                End If

                If String.Compare(Book.MandatoryParameters, dummyBook.MandatoryParameters, True) <> 0 Then
                    If StringCondition.Trim = String.Empty Then
                        StringCondition &= " BLOQNPARAMPRE LIKE '" & sqlEscape(Book.MandatoryParameters) & "' "
                    Else
                        StringCondition &= " AND BLOQNPARAMPRE LIKE '" & sqlEscape(Book.MandatoryParameters) & "' "
                    End If
                End If

                If String.Compare(Book.OptionalParameters, dummyBook.OptionalParameters, True) <> 0 Then
                    If StringCondition.Trim = String.Empty Then
                        StringCondition &= " BLOQPARAMPRE LIKE '" & sqlEscape(Book.OptionalParameters) & "' "
                    Else
                        StringCondition &= " AND BLOQPARAMPRE LIKE '" & sqlEscape(Book.OptionalParameters) & "' "
                    End If
                End If

                If String.Compare(Book.PartialName1, dummyBook.PartialName1, True) <> 0 Then
                    If StringCondition.Trim = String.Empty Then
                        StringCondition &= " Partial_Name_1 LIKE '" & sqlEscape(Book.PartialName1) & "' "
                    Else
                        StringCondition &= " AND Partial_Name_1 LIKE '" & sqlEscape(Book.PartialName1) & "' "
                    End If
                End If

                If String.Compare(Book.PartialName2, dummyBook.PartialName2, True) <> 0 Then
                    If StringCondition.Trim = String.Empty Then
                        StringCondition &= " Partial_Name_2 LIKE '" & sqlEscape(Book.PartialName2) & "' "
                    Else
                        StringCondition &= " AND Partial_Name_2 LIKE '" & sqlEscape(Book.PartialName2) & "' "
                    End If
                End If

                If String.Compare(Book.PartialName3, dummyBook.PartialName3, True) <> 0 Then
                    If StringCondition.Trim = String.Empty Then
                        StringCondition &= " Partial_Name_3 LIKE '" & sqlEscape(Book.PartialName3) & "' "
                    Else
                        StringCondition &= " AND Partial_Name_3 LIKE '" & sqlEscape(Book.PartialName3) & "' "
                    End If
                End If

                If String.Compare(Book.PartialName4, dummyBook.PartialName4, True) <> 0 Then
                    If StringCondition.Trim = String.Empty Then
                        StringCondition &= " Partial_Name_4 LIKE '" & sqlEscape(Book.PartialName4) & "' "
                    Else
                        StringCondition &= " AND Partial_Name_4 LIKE '" & sqlEscape(Book.PartialName4) & "' "
                    End If
                End If

                If String.Compare(Book.PartialName5, dummyBook.PartialName5, True) <> 0 Then
                    If StringCondition.Trim = String.Empty Then
                        StringCondition &= " Partial_Name_5 LIKE '" & sqlEscape(Book.PartialName5) & "' "
                    Else
                        StringCondition &= " AND Partial_Name_5 LIKE '" & sqlEscape(Book.PartialName5) & "' "
                    End If
                End If

                If String.Compare(Book.MandatoryProcess, dummyBook.MandatoryProcess, True) <> 0 Then
                    If StringCondition.Trim = String.Empty Then
                        StringCondition &= " BLOQNPREPRO LIKE '" & sqlEscape(Book.MandatoryProcess) & "' "
                    Else
                        StringCondition &= " AND BLOQNPREPRO LIKE '" & sqlEscape(Book.MandatoryProcess) & "' "
                    End If
                End If

                If String.Compare(Book.OptionalProcess, dummyBook.OptionalProcess, True) <> 0 Then
                    If StringCondition.Trim = String.Empty Then
                        StringCondition &= " BLOQPREPRO LIKE '" & sqlEscape(Book.OptionalProcess) & "' "
                    Else
                        StringCondition &= " AND BLOQPREPRO LIKE '" & sqlEscape(Book.OptionalProcess) & "' "
                    End If
                End If

                If Book.Position <> dummyBook.Position Then
                    If StringCondition.Trim = String.Empty Then
                        StringCondition &= " BLOQPOS = " & Book.Position
                    Else
                        StringCondition &= " AND BLOQPOS = " & Book.Position
                    End If
                End If

                If String.Compare(Book.Report2, dummyBook.Report2, True) <> 0 Then
                    If StringCondition.Trim = String.Empty Then
                        StringCondition &= " BLOQREP2 LIKE '" & sqlEscape(Book.Report2) & "' "
                    Else
                        StringCondition &= " AND BLOQREP2 LIKE '" & sqlEscape(Book.Report2) & "' "
                    End If
                End If

                If String.Compare(Book.Report1, dummyBook.Report1, True) <> 0 Then
                    If StringCondition.Trim = String.Empty Then
                        StringCondition &= " BLOQREP LIKE '" & sqlEscape(Book.Report1) & "' "
                    Else
                        StringCondition &= " AND BLOQREP LIKE '" & sqlEscape(Book.Report1) & "' "
                    End If
                End If

                If String.Compare(Book.LastUser, dummyBook.LastUser, True) <> 0 Then
                    If StringCondition.Trim = String.Empty Then
                        StringCondition &= " BLOQLOGIN LIKE '" & sqlEscape(Book.LastUser) & "' "
                    Else
                        StringCondition &= " AND BLOQLOGIN LIKE '" & sqlEscape(Book.LastUser) & "' "
                    End If
                End If

                If String.Compare(Book.Folder, dummyBook.Folder, True) <> 0 Then
                    If StringCondition.Trim = String.Empty Then
                        StringCondition &= " CARPETA LIKE '" & sqlEscape(Book.Folder) & "' "
                    Else
                        StringCondition &= " AND CARPETA LIKE '" & sqlEscape(Book.Folder) & "' "
                    End If
                End If

                ' WHERE is prepended only once the whole condition is assembled. This keeps each
                ' block above independent of whether it happens to be the first condition.
                If Not StringCondition.Trim = String.Empty Then
                    StringCondition = " WHERE " & StringCondition
                End If

                ' SELECT * is needed so that GetBook(DataRow) can read every column it maps.
                Dim dtbook As DataTable = SqlHelper.ExecuteDatatable("SELECT * FROM CONF_CTL_BLOQUE " & StringCondition, ConnectionString)

                ' The list is created only when at least one row came back, which is why an empty
                ' result is Nothing rather than an empty list.
                If Not dtbook Is Nothing AndAlso dtbook.Rows.Count > 0 Then
                    TheBooks = New List(Of CLS_BookInfo)
                    For Each row As DataRow In dtbook.Rows
                        Dim aBook As CLS_BookInfo = GetBook(row)
                        If Not aBook Is Nothing Then
                            TheBooks.Add(aBook)
                        End If
                    Next
                End If
            Else
                Throw New Exception(MESSAGE_BOOKINFO_IN_NOTHING)
            End If

        Catch ex As Exception
            Dim ErrText As String = String.Format(ERROR_FINDING_CONSTANTE, ex.Message)
            Console.WriteLine(ErrText)
            Throw New Exception(ErrText)
        End Try
        Return TheBooks
    End Function

    ''' <summary>
    ''' Builds the same example-based WHERE clause as FindBy, plus a MODULE_NAME condition, but
    ''' fetches only BLOQID, BLOQDS and NUMPLANT. The returned objects have just Id, Name and
    ''' TemplateId filled in; every other property keeps its constructor default.
    ''' </summary>
    Public Function SimpleHelp_FindBy(ByVal Book As CLS_BookInfo) As List(Of CLS_BookInfo)
        Dim TheBooks As List(Of CLS_BookInfo) = Nothing

        Try
            If Not Book Is Nothing Then

                Dim dummyBook As New CLS_BookInfo
                Dim StringCondition As String = String.Empty

                If Book.Id <> dummyBook.Id Then
                    If StringCondition.Trim = String.Empty Then
                        StringCondition &= " BLOQID = " & Book.Id
                    Else
                        StringCondition &= " AND BLOQID = " & Book.Id
                    End If
                End If

                If Book.TemplateId <> dummyBook.TemplateId Then
                    If StringCondition.Trim = String.Empty Then
                        StringCondition &= " NUMPLANT = " & Book.TemplateId
                    Else
                        StringCondition &= " AND NUMPLANT = " & Book.TemplateId
                    End If
                End If

                If String.Compare(Book.Name, dummyBook.Name, True) <> 0 Then
                    If StringCondition.Trim = String.Empty Then
                        StringCondition &= " BLOQDS LIKE '" & sqlEscape(Book.Name) & "' "
                    Else
                        StringCondition &= " AND BLOQDS LIKE '" & sqlEscape(Book.Name) & "' "
                    End If
                End If

                ' As in FindBy, the status condition is unconditional, so only blocks of the
                ' requested status are returned.
                If StringCondition.Trim = String.Empty Then
                    StringCondition &= " BLOQSTATUS = '" & IIf(Book.Status = CLS_BookInfo.eStatus.Active, FLGOK, FLGCANCEL) & "' "
                Else
                    StringCondition &= " AND BLOQSTATUS = '" & IIf(Book.Status = CLS_BookInfo.eStatus.Active, FLGOK, FLGCANCEL) & "' "
                End If

                If Book.ActualFolio <> dummyBook.ActualFolio Then
                    If StringCondition.Trim = String.Empty Then
                        StringCondition &= " BLOQACT = " & Book.ActualFolio
                    Else
                        StringCondition &= " AND BLOQACT = " & Book.ActualFolio
                    End If
                End If

                If Book.InitialFolio <> dummyBook.InitialFolio Then
                    If StringCondition.Trim = String.Empty Then
                        StringCondition &= " BLOQINI = " & Book.InitialFolio
                    Else
                        StringCondition &= " AND BLOQINI = " & Book.InitialFolio
                    End If
                End If

                If Book.TaskList1 <> dummyBook.TaskList1 Then
                    If StringCondition.Trim = String.Empty Then
                        StringCondition &= " TASKLIST_A = " & Book.TaskList1
                    Else
                        StringCondition &= " AND TASKLIST_A = " & Book.TaskList1
                    End If
                End If

                If Book.TaskList2 <> dummyBook.TaskList2 Then
                    If StringCondition.Trim = String.Empty Then
                        StringCondition &= " TASKLIST_B = " & Book.TaskList2
                    Else
                        StringCondition &= " AND TASKLIST_B = " & Book.TaskList2
                    End If
                End If

                If String.Compare(Book.Description, dummyBook.Description, True) <> 0 Then
                    If StringCondition.Trim = String.Empty Then
                        StringCondition &= " BLOQTEXT LIKE '" & sqlEscape(Book.Description) & "' "
                    Else
                        StringCondition &= " AND BLOQTEXT LIKE '" & sqlEscape(Book.Description) & "' "
                    End If
                End If

                If String.Compare(Book.MandatoryParameters, dummyBook.MandatoryParameters, True) <> 0 Then
                    If StringCondition.Trim = String.Empty Then
                        StringCondition &= " BLOQNPARAMPRE LIKE '" & sqlEscape(Book.MandatoryParameters) & "' "
                    Else
                        StringCondition &= " AND BLOQNPARAMPRE LIKE '" & sqlEscape(Book.MandatoryParameters) & "' "
                    End If
                End If

                If String.Compare(Book.OptionalParameters, dummyBook.OptionalParameters, True) <> 0 Then
                    If StringCondition.Trim = String.Empty Then
                        StringCondition &= " BLOQPARAMPRE LIKE '" & sqlEscape(Book.OptionalParameters) & "' "
                    Else
                        StringCondition &= " AND BLOQPARAMPRE LIKE '" & sqlEscape(Book.OptionalParameters) & "' "
                    End If
                End If

                If String.Compare(Book.PartialName1, dummyBook.PartialName1, True) <> 0 Then
                    If StringCondition.Trim = String.Empty Then
                        StringCondition &= " Partial_Name_1 LIKE '" & sqlEscape(Book.PartialName1) & "' "
                    Else
                        StringCondition &= " AND Partial_Name_1 LIKE '" & sqlEscape(Book.PartialName1) & "' "
                    End If
                End If

                If String.Compare(Book.PartialName2, dummyBook.PartialName2, True) <> 0 Then
                    If StringCondition.Trim = String.Empty Then
                        StringCondition &= " Partial_Name_2 LIKE '" & sqlEscape(Book.PartialName2) & "' "
                    Else
                        StringCondition &= " AND Partial_Name_2 LIKE '" & sqlEscape(Book.PartialName2) & "' "
                    End If
                End If

                If String.Compare(Book.PartialName3, dummyBook.PartialName3, True) <> 0 Then
                    If StringCondition.Trim = String.Empty Then
                        StringCondition &= " Partial_Name_3 LIKE '" & sqlEscape(Book.PartialName3) & "' "
                    Else
                        StringCondition &= " AND Partial_Name_3 LIKE '" & sqlEscape(Book.PartialName3) & "' "
                    End If
                End If

                If String.Compare(Book.PartialName4, dummyBook.PartialName4, True) <> 0 Then
                    If StringCondition.Trim = String.Empty Then
                        StringCondition &= " Partial_Name_4 LIKE '" & sqlEscape(Book.PartialName4) & "' "
                    Else
                        StringCondition &= " AND Partial_Name_4 LIKE '" & sqlEscape(Book.PartialName4) & "' "
                    End If
                End If

                If String.Compare(Book.PartialName5, dummyBook.PartialName5, True) <> 0 Then
                    If StringCondition.Trim = String.Empty Then
                        StringCondition &= " Partial_Name_5 LIKE '" & sqlEscape(Book.PartialName5) & "' "
                    Else
                        StringCondition &= " AND Partial_Name_5 LIKE '" & sqlEscape(Book.PartialName5) & "' "
                    End If
                End If

                If String.Compare(Book.MandatoryProcess, dummyBook.MandatoryProcess, True) <> 0 Then
                    If StringCondition.Trim = String.Empty Then
                        StringCondition &= " BLOQNPREPRO LIKE '" & sqlEscape(Book.MandatoryProcess) & "' "
                    Else
                        StringCondition &= " AND BLOQNPREPRO LIKE '" & sqlEscape(Book.MandatoryProcess) & "' "
                    End If
                End If

                If String.Compare(Book.OptionalProcess, dummyBook.OptionalProcess, True) <> 0 Then
                    If StringCondition.Trim = String.Empty Then
                        StringCondition &= " BLOQPREPRO LIKE '" & sqlEscape(Book.OptionalProcess) & "' "
                    Else
                        StringCondition &= " AND BLOQPREPRO LIKE '" & sqlEscape(Book.OptionalProcess) & "' "
                    End If
                End If

                If Book.Position <> dummyBook.Position Then
                    If StringCondition.Trim = String.Empty Then
                        StringCondition &= " BLOQPOS = " & Book.Position
                    Else
                        StringCondition &= " AND BLOQPOS = " & Book.Position
                    End If
                End If

                If String.Compare(Book.Report2, dummyBook.Report2, True) <> 0 Then
                    If StringCondition.Trim = String.Empty Then
                        StringCondition &= " BLOQREP2 LIKE '" & sqlEscape(Book.Report2) & "' "
                    Else
                        StringCondition &= " AND BLOQREP2 LIKE '" & sqlEscape(Book.Report2) & "' "
                    End If
                End If

                If String.Compare(Book.Report1, dummyBook.Report1, True) <> 0 Then
                    If StringCondition.Trim = String.Empty Then
                        StringCondition &= " BLOQREP LIKE '" & sqlEscape(Book.Report1) & "' "
                    Else
                        StringCondition &= " AND BLOQREP LIKE '" & sqlEscape(Book.Report1) & "' "
                    End If
                End If

                If String.Compare(Book.LastUser, dummyBook.LastUser, True) <> 0 Then
                    If StringCondition.Trim = String.Empty Then
                        StringCondition &= " BLOQLOGIN LIKE '" & sqlEscape(Book.LastUser) & "' "
                    Else
                        StringCondition &= " AND BLOQLOGIN LIKE '" & sqlEscape(Book.LastUser) & "' "
                    End If
                End If

                If String.Compare(Book.Folder, dummyBook.Folder, True) <> 0 Then
                    If StringCondition.Trim = String.Empty Then
                        StringCondition &= " CARPETA LIKE '" & sqlEscape(Book.Folder) & "' "
                    Else
                        StringCondition &= " AND CARPETA LIKE '" & sqlEscape(Book.Folder) & "' "
                    End If
                End If

                ' This criterion exists only in this method. FindBy ignores ModuleName.
                If String.Compare(Book.ModuleName, dummyBook.ModuleName, True) <> 0 Then
                    If StringCondition.Trim = String.Empty Then
                        StringCondition &= " MODULE_NAME LIKE '" & sqlEscape(Book.ModuleName) & "' "
                    Else
                        StringCondition &= " AND MODULE_NAME LIKE '" & sqlEscape(Book.ModuleName) & "' "
                    End If
                End If

                If Not StringCondition.Trim = String.Empty Then
                    StringCondition = " WHERE " & StringCondition
                End If

                ' Only three columns are selected, so GetBook(DataRow) cannot be used here. Rows
                ' are mapped by hand in the loop below.
                Dim dtbook As DataTable = SqlHelper.ExecuteDatatable("SELECT BLOQID, BLOQDS, NUMPLANT FROM CONF_CTL_BLOQUE " & StringCondition, ConnectionString)
                If Not dtbook Is Nothing AndAlso dtbook.Rows.Count > 0 Then
                    TheBooks = New List(Of CLS_BookInfo)
                    For Each row As DataRow In dtbook.Rows
                        Dim aBook As New CLS_BookInfo
                        ' Unlike GetBook(DataRow), there is no DBNull guard here. A NULL BLOQID or
                        ' NUMPLANT makes CInt throw, and that error is wrapped by the Catch below.
                        aBook.Id = CInt(row.Item("BLOQID"))
                        aBook.Name = row.Item("BLOQDS").ToString.Trim
                        aBook.TemplateId = CInt(row.Item("NUMPLANT"))
                        TheBooks.Add(aBook)
                    Next
                End If
            Else
                Throw New Exception(MESSAGE_BOOKINFO_IN_NOTHING)
            End If

        Catch ex As Exception
            Dim ErrText As String = String.Format("Error al buscar los bloques: {0}", ex.Message)
            Console.WriteLine(ErrText)
            Throw New Exception(ErrText)
        End Try

        Return TheBooks
    End Function

    ''' <summary>
    ''' Devuelve un datatable con todas las caractreristicas del nexo.
    ''' </summary>
    Public Function GetBookSimpleReport() As DataTable
        ' Returns every active block (BLOQSTATUS '1') with all its columns, ordered by CARPETA and
        ' then by BLOQPOS within each folder.
        Dim dtBookSimpleReport As DataTable = Nothing
        Try
            dtBookSimpleReport = LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.DataAccess.SQL.SQLDisconectedSchema.ExecuteDatatable("SELECT * FROM CONF_CTL_BLOQUE " &
                                                                                     "WHERE BLOQSTATUS = '1' " &
                                                                                     "ORDER BY CARPETA,BLOQPOS", ConnectionString)

        Catch ex As Exception
            Console.WriteLine(String.Format(MESSAGE_ERRORSIMPLEREPORT, ex.Message))
            ' Logs and then rethrows the caught exception itself. Unlike the other methods, this
            ' one does not wrap it in a new Exception.
            Throw ex
        End Try
        Return dtBookSimpleReport
    End Function

    ''' <summary>
    ''' The optional parameter shadows the ConnectionString property. An empty argument falls back
    ''' to Me.ConnectionString; any other value overrides it for this call only.
    ''' </summary>
    Public Function GetSimpleHelpTable(Optional ByVal ConnectionString As String = "") As DataTable
        ' One row per block. The LEFT JOIN keeps blocks that have no documents, and because
        ' DOCSTATUS = 1 sits in the ON clause, only active documents are counted. For example, a
        ' block with three active and two '-1' documents shows DOCUMENTOS 3, and a block with none
        ' shows 0, since COUNT ignores the NULLs from unmatched joins. A BLOQSTATUS other than '1'
        ' or '-1' falls through the CASE, which has no ELSE, and appears as NULL.
        Dim SimpleHelpSQL As String = "SELECT BLOQID, " &
                                            "CASE BLOQSTATUS " &
                                                "WHEN '1' THEN '" & SIMINETRA.WEB.Literal_Activa & "' " &
                                                "WHEN '-1' THEN '" & SIMINETRA.WEB.Literal_Cancelada & "' " &
                                            "END AS BLOQSTATUS, " &
                                            "BLOQEST, NUMPLANT, BLOQDS, BLOQINI, BLOQACT, BLOQFCRE, COUNT([DOCCTRLID]) AS DOCUMENTOS, Partial_Name_1, Partial_Name_2, Partial_Name_3, Partial_Name_4, Partial_Name_5 " &
                                    "FROM CONF_CTL_BLOQUE " &
                                        "LEFT JOIN CONF_CTL_DOCSTOFILL_BODY ON CONF_CTL_BLOQUE.BLOQID = CONF_CTL_DOCSTOFILL_BODY.bookId AND DOCSTATUS = 1 " &
                                    "GROUP BY BLOQID, BLOQSTATUS, BLOQEST, NUMPLANT, BLOQDS, BLOQINI, BLOQACT, BLOQFCRE, Partial_Name_1, Partial_Name_2, Partial_Name_3, Partial_Name_4, Partial_Name_5"

        ' The parameter is tested here; Me.ConnectionString on the next line is the instance
        ' property.
        If String.IsNullOrEmpty(ConnectionString) Then
            Return SqlHelper.ExecuteDatatable(SimpleHelpSQL, Me.ConnectionString)
        Else
            Return SqlHelper.ExecuteDatatable(SimpleHelpSQL, ConnectionString)
        End If

    End Function

    ''' <summary>
    ''' Lists the blocks that use one template. BLOQSTATUS is returned raw rather than translated,
    ''' no document count is computed, and there is no status filter, so logically deleted blocks
    ''' are included.
    ''' </summary>
    Public Function GetSimpleHelpTable(ByVal TemplateId As Integer) As DataTable
        Return SqlHelper.ExecuteDatatable(String.Format("SELECT BLOQID, BLOQSTATUS, BLOQEST, NUMPLANT, BLOQDS, BLOQINI, BLOQACT, Partial_Name_1, Partial_Name_2, Partial_Name_3, Partial_Name_4, Partial_Name_5 " & _
                                        "FROM CONF_CTL_BLOQUE " & _
                                        "WHERE NUMPLANT = {0}", TemplateId), Me.ConnectionString)
    End Function

    ''' <summary>
    ''' Resolves a block Id from its BLOQDS name, trimmed and escaped. It throws MESSAGE_BOOKIDISP
    ''' for a Nothing or empty name. If several blocks share the name, whichever row the server
    ''' returns first is used, since there is no ORDER BY.
    ''' </summary>
    Public Function GetBookId(ByVal BookName As String) As Integer
        If Not String.IsNullOrEmpty(BookName) Then
            Dim BookIdSQL As String = String.Format("SELECT BLOQID FROM CONF_CTL_BLOQUE WHERE BLOQDS = '{0}'", sqlEscape(BookName.Trim))
            ' Without a transaction, the query runs by connection string. An empty
            ' ConnectionString falls back to CONFIG.SystemConnectionString, which makes this the
            ' only method that repairs a missing connection string by itself.
            If Me.Transaction Is Nothing Then
                ' CStr is needed because IIf returns Object, and the helper expects a String
                ' connection string.
                Return CInt(SqlHelper.ExecuteScalar(BookIdSQL, CStr(IIf(String.IsNullOrEmpty(Me.ConnectionString), CONFIG.SystemConnectionString, Me.ConnectionString))))
            Else
                ' With a transaction assigned, the lookup goes through it, and the connection
                ' string is not used at all.
                Return CInt(Me.Transaction.ExecuteScalar(BookIdSQL))
            End If
        Else
            Throw New Exception(MESSAGE_BOOKIDISP)
        End If
    End Function

    ''' <summary>
    ''' Same lookup as GetBookId(String), but always against the given connection string. It ignores
    ''' both Transaction and CONFIG.
    ''' </summary>
    Public Function GetBookId(ByVal BookName As String, ByVal pConnectionString As String) As Integer
        If Not String.IsNullOrEmpty(BookName) Then
            Return CInt(SqlHelper.ExecuteScalar(String.Format("SELECT BLOQID FROM CONF_CTL_BLOQUE WHERE BLOQDS = '{0}'", sqlEscape(BookName.Trim)), pConnectionString))
        Else
            Throw New Exception(MESSAGE_BOOKIDISP)
        End If
    End Function

    ''' <summary>
    ''' Returns the highest existing BLOQID plus one. Gaps are not reused; for example, with Ids 3
    ''' and 8 the result is 9.
    ''' </summary>
    Public Function GetNextAvailableBookId() As Integer
        ' The UNION with a constant 0 guarantees at least one row, so an empty table yields 0 + 1
        ' = 1 instead of a missing scalar.
        Return CInt(SqlHelper.ExecuteScalar("SELECT TOP 1 BLOQID FROM ( SELECT 0 AS BLOQID UNION SELECT BLOQID FROM CONF_CTL_BLOQUE ) AS T ORDER BY BLOQID DESC", Me.ConnectionString)) + 1
    End Function

    ''' <summary>
    ''' Counts the rows with a non-NULL FOLIO in the block's header table. FilterString is appended
    ''' verbatim after the table name, so it must be a complete clause such as a WHERE condition, or
    ''' empty to count every row.
    ''' </summary>
    Public Function GetNumDocFromFilter(ByVal BookId As Integer, ByVal FilterString As String) As Integer
        ' The header table name is looked up per call. An empty result means the block has no
        ' header table, which is reported by the exception below before any count query runs.
        Dim Table As String = Functions.GetHeaderTableName(BookId, ConnectionString)

        If String.IsNullOrEmpty(Table) Then
            Throw New Exception(String.Format("El bloque {0} no existe por lo tanto no se puede obtener la tabla de cabecero", BookId))
        End If

        ' COUNT([FOLIO]) skips rows whose FOLIO is NULL, so the result can be lower than the
        ' table's row count.
        Return CInt(SqlHelper.ExecuteScalar(String.Format("SELECT count([FOLIO]) FROM {0} {1}", Table, FilterString), Me.ConnectionString))
    End Function

    ''' <summary>
    ''' Lists the distinct MODULE_NAME values, optionally limited to names starting with the given
    ''' text. Failures are wrapped with MESSAGE_GETTINGMODULESNAME but, unlike most methods here,
    ''' are not printed to the console.
    ''' </summary>
    Public Function GetModuleName(Optional ByVal ModuleName As String = "") As DataTable
        Dim ModulesNameTable As DataTable

        Try
            Dim ScriptClause As String = String.Empty
            ' A Nothing, empty or whitespace-only argument leaves the clause empty, so every
            ' module name is returned.
            If Not String.IsNullOrWhiteSpace(ModuleName) Then
                ScriptClause = String.Format(" WHERE MODULE_NAME LIKE '{0}%' ", sqlEscape(ModuleName))
            End If

            ' DISTINCT also returns a single NULL row when some blocks have no module name.
            ModulesNameTable = SqlHelper.ExecuteDatatable(String.Format("SELECT DISTINCT MODULE_NAME FROM CONF_CTL_BLOQUE {0}", ScriptClause), Me.ConnectionString)
        Catch ex As Exception
            Throw New Exception(MESSAGE_GETTINGMODULESNAME & ex.Message)
        End Try

        Return ModulesNameTable
    End Function

    ''' <summary>
    ''' Same as GetModuleName with no filter: every distinct MODULE_NAME, including NULL when
    ''' present. Errors are wrapped with a literal message instead of a shared constant.
    ''' </summary>
    Public Function GetModulesName() As DataTable
        Try
            Return SqlHelper.ExecuteDatatable("SELECT DISTINCT MODULE_NAME FROM CONF_CTL_BLOQUE", Me.ConnectionString)
        Catch ex As Exception
            Throw New Exception("Error al obtener los nombres de los modulos: " & ex.Message)
        End Try
    End Function

#End Region

End Class
End Namespace
