' Stores and applies header/detail import configurations, each kept as one header row plus one
' detail row per field mapping in the tables registered under BookName in
' eBOOK_DataDictionaryBooks. GetConfig fills an instance from the database. Insert writes a new
' header row with its detail rows, Update replaces them, DeleteLogic flags them with a negative
' DbeImportDelete, and GetSimpleReportTable leaves flagged rows out. FindBy turns the instance's
' non-default properties into a filter and loads a full instance for each matching record.
' UpdateBook turns the loaded FieldConfig into one SQL batch that copies flagged rows from the
' header book's table into the import template tables.
Imports LORVAVEX.PROCNASA
Imports LORVAVEX.PROCNASA.DataAccess

Namespace eBOOK.DataLayer

    ''' <summary>
    ''' Configuration for Header Detail Import
    ''' </summary>
    Public Class CLS_HEADERDETAIL_IMPORT
        Implements IMINETRA_DATA

#Region "Static Properties"

        ''' <summary>
        ''' Every method looks up the configuration tables by this dictionary name, either through
        ''' eBOOK_DataDictionaryBooks.DdbName or through the Functions table-name helpers, so all of
        ''' them read and write the same pair of tables.
        ''' </summary>
        Public Const BookName As String = "HdrDetImport_Sist"

#End Region

#Region "Properties"

        ''' <summary>
        ''' Key of the configuration (DbeSetfBook). It stays 0 on a new instance until GetConfig
        ''' loads a record.
        ''' </summary>
        Public Property Id As Integer
        ''' <summary>
        ''' Saved as DbeHdrBook. In UpdateBook it names the book whose header table supplies the
        ''' rows that are copied.
        ''' </summary>
        Public Property HeaderBook As Integer
        ''' <summary>
        ''' Saved as DbeHdrDetail. In UpdateBook its header table is the target used in the
        ''' condition statement.
        ''' </summary>
        Public Property DetailBook As Integer
        ''' <summary>
        ''' Saved as DbeImportTemplateBook. In UpdateBook its header and detail tables receive the
        ''' rows, and its number is written into DbeSetfBook.
        ''' </summary>
        Public Property ImportBook As Integer
        ''' <summary>
        ''' Holds one entry per detail row. ConfigType (INSERT, CONDITION or UPDATE) decides how
        ''' UpdateBook uses SourceField and TargetField. Until GetConfig finds rows or a caller
        ''' assigns it, the list is Nothing.
        ''' </summary>
        Public Property FieldConfig As List(Of CLS_HeaderDetailImportFieldConfiguration)


#End Region

#Region "Constructors"

        ''' <summary>
        ''' Leaves every Integer property at 0 and FieldConfig as Nothing. FindBy compares against
        ''' these defaults to decide which properties act as filters.
        ''' </summary>
        Public Sub New()

        End Sub

        ''' <summary>
        ''' Instantiates this object with the configuration for the import 
        ''' defined by record id
        ''' </summary>
        ''' <param name="Id"></param>
        ''' <remarks></remarks>
        Public Sub New(ByVal Id As Integer)
            ' The load runs right away, so any failure in GetConfig (missing dictionary entry,
            ' empty table names, SQL error) is raised from the constructor.
            Me.GetConfig(Id)
        End Sub

#End Region

#Region "Public Methods"

        ''' <summary>
        ''' Inserts a line with the properties of the current instance
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function Insert() As Integer

            Dim sql As String
            Dim hdrdt As DataTable
            Dim HdrTbl As String = String.Empty
            Dim DetTbl As String = String.Empty
            Dim User As String = String.Empty

            Try

                ' Both branches require CONFIG to hold a non-blank SystemConnectionString.
                ' Otherwise the method throws before touching the database.
                If CONFIG IsNot Nothing AndAlso CONFIG.SystemConnectionString.Trim <> String.Empty Then

                    'Gets the data dictionary entry used to track this import config
                    sql = "select top 1 * from eBOOK_DataDictionaryBooks where DdbName = '" & CLS_HEADERDETAIL_IMPORT.BookName & "'"
                    ' Only the first dictionary row that matches BookName is used. Its
                    ' DdbTableName and DdbDetailTableName give the header and detail tables.
                    hdrdt = SqlHelper.ExecuteDatatable(sql, CONFIG.SystemConnectionString)

                    'Rescata el nombre de los libros

                    If hdrdt IsNot Nothing AndAlso hdrdt.Rows.Count > 0 Then
                        HdrTbl = hdrdt.Rows(0)("DdbTableName").ToString.Trim
                        DetTbl = hdrdt.Rows(0)("DdbDetailTableName").ToString.Trim

                        'Get user initials
                        If (gUsuario IsNot Nothing AndAlso gUsuario.Login.Trim() <> String.Empty) Then
                            ' The initials are stored as DbeInsertador only when a user with a
                            ' non-blank login is present. Otherwise the empty string is written.
                            User = gUsuario.Iniciales
                        End If

                        'Checks if HdrTbl and DetTbl have not been set, then throw exception
                        If HdrTbl.Trim() = String.Empty OrElse DetTbl.Trim() = String.Empty Then
                            ' A dictionary row whose table names are blank after Trim is treated
                            ' the same as a missing row.
                            Console.WriteLine("No existe configuración de tablas")
                            Throw New Exception("No existe configuración de tablas")
                        End If

                        ' Inserts the entry into the Header table

                        sql = ""
                        ' The first statement inserts the header row and then selects
                        ' SCOPE_IDENTITY(). That makes the new header key the first value the
                        ' batch returns.
                        sql &= "insert into " & HdrTbl & " (" _
                                & "DbeInsertador, DbeFecha, DbeHdrBook, DbeHdrDetail, DbeImportTemplateBook" _
                                & ") values ( '" _
                                & LORVAVEX.PROCNASA.sqlEscape(User) & "', GETDATE(), " & Me.HeaderBook & "," & Me.DetailBook & "," & Me.ImportBook _
                                & ") ; select SCOPE_IDENTITY() ;"


                        'Inserts the entries into the Detail table

                        If FieldConfig IsNot Nothing AndAlso FieldConfig.Count > 0 Then
                            ' Entries that are Nothing are skipped. An empty or Nothing
                            ' FieldConfig produces a header row with no detail rows.
                            For Each FieldConfig1 As CLS_HeaderDetailImportFieldConfiguration In FieldConfig
                                If FieldConfig1 IsNot Nothing Then
                                    With FieldConfig1

                                        ' Each detail row takes SCOPE_IDENTITY() as its
                                        ' DbeSetfBook instead of a key known in code. Text values
                                        ' go through sqlEscape before they are placed inside
                                        ' quotes.
                                        sql &= "insert into " & DetTbl & " (" _
                                        & "DbeSetfBook, DbeFecha, DbeInsertador" & ", DbeFieldValueType, DbeFieldName, DbeImportFieldName" _
                                        & ") values ( " _
                                        & "SCOPE_IDENTITY(), GETDATE(), '" & LORVAVEX.PROCNASA.sqlEscape(User) _
                                        & "', '" & LORVAVEX.PROCNASA.sqlEscape(.ConfigType) & "', '" & LORVAVEX.PROCNASA.sqlEscape(.SourceField) & "', '" & LORVAVEX.PROCNASA.sqlEscape(.TargetField) & "' " _
                                        & ") ; "

                                    End With
                                End If
                            Next
                        End If

                        sql &= ""
                        sql &= ""

                        ' Every statement is sent as one text wrapped in begin tran/commit tran,
                        ' so all of them go to the server in a single call.
                        sql = "begin tran; " & vbCrLf & sql & " commit tran"

                        ' The value returned is the SCOPE_IDENTITY() selected right after the
                        ' header insert, converted to Integer.
                        Insert = SqlHelper.ExecuteScalar(sql, CONFIG.SystemConnectionString)

                    Else

                        Console.WriteLine("No existe configuración de tablas")
                        Throw New Exception("No existe configuración de tablas")

                    End If

                Else

                    Console.WriteLine("No hay configuración de servidor de archivos")
                    Throw New Exception("No hay configuración de servidor de archivos")

                End If

            Catch ex As Exception
                ' Errors are written to the console and rethrown, so callers still receive the
                ' exception.
                Console.WriteLine("Error:" & ex.Message)
                Throw ex
            End Try

        End Function


        ''' <summary>
        ''' Updates a line with the properties of the current instance
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function Update() As Integer

            Dim sql As String
            Dim dt As DataTable
            Dim HdrTbl As String
            Dim DetTbl As String
            Dim User As String = String.Empty

            Try

                ' Update uses the same dictionary lookup and connection checks as Insert before it
                ' builds its batch.
                If CONFIG IsNot Nothing AndAlso CONFIG.SystemConnectionString.Trim <> String.Empty Then

                    'Gets the data dictionary entry used to track this import config
                    sql = "select top 1 * from eBOOK_DataDictionaryBooks where DdbName = '" & CLS_HEADERDETAIL_IMPORT.BookName & "'"
                    dt = SqlHelper.ExecuteDatatable(sql, CONFIG.SystemConnectionString)

                    'Rescata el nombre de los libros
                    If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
                        HdrTbl = dt.Rows(0)("DdbTableName").ToString.Trim
                        DetTbl = dt.Rows(0)("DdbDetailTableName").ToString.Trim

                        'Get user initials
                        If (gUsuario IsNot Nothing AndAlso gUsuario.Login.Trim() <> String.Empty) Then
                            User = gUsuario.Iniciales
                        End If

                        ' Once this check passes, the batch updates the header row matched by
                        ' DbeSetfBook and selects @@ROWCOUNT. That count is the first value
                        ' returned, so Update yields 1 when the row exists and 0 when no row has
                        ' that key.
                        If HdrTbl.Trim() = String.Empty OrElse DetTbl.Trim() = String.Empty Then
                            Console.WriteLine("No existe configuración de tablas")
                            Throw New Exception("No existe configuración de tablas")
                        End If


                        'Updates the entry of the Header table
                        sql = "update " & HdrTbl & " set " _
                                & "DbeInsertador = '" & LORVAVEX.PROCNASA.sqlEscape(User) & "', DbeFecha = GETDATE()" _
                                & ", DbeHdrBook = " & Me.HeaderBook & ", DbeHdrDetail = " & Me.DetailBook & ", DbeImportTemplateBook = " & Me.ImportBook _
                                & " where DbeSetfBook = " & Math.Abs(Me.Id) _
                                & "; SELECT @@ROWCOUNT; "

                        ' Detail rows are replaced, not merged. All rows for the key are deleted,
                        ' then one row is inserted per FieldConfig entry. An empty FieldConfig
                        ' leaves the configuration with no details. Math.Abs means an Id of -12
                        ' still targets key 12.
                        sql &= " delete from " & DetTbl & " where DbeSetfBook = " & Math.Abs(Me.Id) & "; "

                        If FieldConfig IsNot Nothing AndAlso FieldConfig.Count > 0 Then
                            For Each FieldConfig1 As CLS_HeaderDetailImportFieldConfiguration In FieldConfig
                                If FieldConfig1 IsNot Nothing Then
                                    With FieldConfig1

                                        sql &= "insert into " & DetTbl & " (" _
                                        & "DbeSetfBook, DbeFecha, DbeInsertador" & ", DbeFieldValueType, DbeFieldName, DbeImportFieldName" _
                                        & ") values ( " _
                                        & Math.Abs(Me.Id) & ", GETDATE(), '" & LORVAVEX.PROCNASA.sqlEscape(User) _
                                        & "', '" & LORVAVEX.PROCNASA.sqlEscape(.ConfigType) & "', '" & LORVAVEX.PROCNASA.sqlEscape(.SourceField) & "', '" & LORVAVEX.PROCNASA.sqlEscape(.TargetField) & "' " _
                                        & ") ; "

                                    End With
                                End If
                            Next
                        End If
                        sql &= ""

                        sql = "begin tran; " & vbCrLf & sql & " commit tran"

                        ' The header update, the delete and the detail inserts run in the same
                        ' begin tran/commit tran text.
                        Update = SqlHelper.ExecuteScalar(sql, CONFIG.SystemConnectionString)

                    Else
                        Console.WriteLine("No existe configuración de tablas")
                        Throw New Exception("No existe configuración de tablas")

                    End If

                Else
                    Console.WriteLine("No hay configuración de servidor de archivos")
                    Throw New Exception("No hay configuración de servidor de archivos")

                End If

            Catch ex As Exception
                ' The log line includes the name of the method where the exception was raised
                ' (TargetSite).
                Console.WriteLine("Update - " & ex.TargetSite.Name & " - " & ex.Message)
                Throw ex
            End Try

        End Function

        Public Function DeleteLogic() As Integer
            Dim HdrT As String
            Dim DetT As String

            Try

                ' Unlike Insert and Update, table names here come from the Functions helpers keyed
                ' by BookName, not from a direct dictionary query.
                HdrT = Functions.GetHeaderTableName(CLS_HEADERDETAIL_IMPORT.BookName)
                DetT = Functions.GetDetailTableName(CLS_HEADERDETAIL_IMPORT.BookName)


                If HdrT IsNot Nothing AndAlso HdrT.Trim <> String.Empty AndAlso DetT IsNot Nothing AndAlso DetT.Trim <> String.Empty Then
                    ' The SELECT @@ROWCOUNT sits between the two updates, so only the header
                    ' update's count is returned.
                    DeleteLogic = SqlHelper.ExecuteScalar("update " & HdrT & " set DbeImportDelete = DbeSetfBook * -1 where DbeSetfBook = " & Math.Abs(Me.Id) & "; SELECT @@ROWCOUNT; " _
                                + "update " & DetT & " set DbeImportDelete = DbeSetfBook * -1 where DbeSetfBook = " & Math.Abs(Me.Id) & "; ", CONFIG.SystemConnectionString)
                Else
                    Throw New Exception("No hay tabla para el libro seleccionado")
                End If


            Catch ex As Exception
                Console.WriteLine("Delete Logic - " & ex.Message)
                Throw ex
            End Try

        End Function

        ''' <summary>
        ''' Loads into this instance the
        ''' configuration data of the record selected by the controller Id
        ''' </summary>
        ''' <param name="Id"></param>
        ''' <remarks></remarks>
        Public Sub GetConfig(ByVal Id As Integer)

            Dim sql As String
            Dim dt As DataTable
            Dim HdrTbl As String
            Dim DetTbl As String

            Try

                'Gets the data dictionary entry used to track this import config
                sql = "select top 1 * from eBOOK_DataDictionaryBooks where DdbName = '" & CLS_HEADERDETAIL_IMPORT.BookName & "'"
                ' GetConfig does not check CONFIG, unlike Insert and Update.
                dt = SqlHelper.ExecuteDatatable(sql, CONFIG.SystemConnectionString)

                'Rescata el nombre de los libros
                If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
                    HdrTbl = dt.Rows(0)("DdbTableName").ToString.Trim
                    DetTbl = dt.Rows(0)("DdbDetailTableName").ToString.Trim
                    If HdrTbl.Trim() = String.Empty OrElse DetTbl.Trim() = String.Empty Then
                        Throw New Exception("No existe configuración de tablas")
                    End If

                    'Gets the configuration of the current selected header detail import
                    dt = SqlHelper.ExecuteDatatable("select * from " & HdrTbl & " h inner join " & DetTbl & " d on h.DbeSetfBook = d.DbeSetfBook where h.DbeSetfBook = " & Id & " ", CONFIG.SystemConnectionString)
                    If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then

                        ' Header columns repeat on every joined row, so they are read from the
                        ' first row only. A NULL column leaves the matching property unchanged.
                        If Not IsDBNull(dt.Rows(0)("DbeHdrBook")) Then
                            Me.HeaderBook = dt.Rows(0)("DbeHdrBook")
                        End If

                        If Not IsDBNull(dt.Rows(0)("DbeHdrDetail")) Then
                            Me.DetailBook = dt.Rows(0)("DbeHdrDetail")
                        End If

                        If Not IsDBNull(dt.Rows(0)("DbeImportTemplateBook")) Then
                            Me.ImportBook = dt.Rows(0)("DbeImportTemplateBook")
                        End If

                        If Not IsDBNull(dt.Rows(0)("DbeSetfBook")) Then
                            Me.Id = dt.Rows(0)("DbeSetfBook")
                        End If

                        ' FieldConfig is replaced with a new list, not appended to, so calling
                        ' GetConfig again does not duplicate entries.
                        Me.FieldConfig = New List(Of CLS_HeaderDetailImportFieldConfiguration)
                        Dim FieldConfig1 As CLS_HeaderDetailImportFieldConfiguration
                        ' Builds one field entry per joined row, in the order the rows come back,
                        ' with every value trimmed.
                        For Each dr As DataRow In dt.Rows
                            FieldConfig1 = New CLS_HeaderDetailImportFieldConfiguration
                            FieldConfig1.ConfigType = dr("DbeFieldValueType").ToString.Trim
                            FieldConfig1.SourceField = dr("DbeFieldName").ToString.Trim
                            FieldConfig1.TargetField = dr("DbeImportFieldName").ToString.Trim
                            Me.FieldConfig.Add(FieldConfig1)
                        Next

                    End If

                Else
                    Throw New Exception("No existe configuración de tablas")
                End If


            Catch ex As Exception
                Console.WriteLine("Error get config:" & ex.Message)
                Throw ex
            End Try

        End Sub

        ''' <summary>
        ''' Manuales: Update field values for Header and Detail books book.
        ''' </summary>
        ''' <param name="TruncateTables">Truncates the import template tables before the import</param>
        ''' <returns>Integer</returns>
        ''' <remarks></remarks>
        Public Function UpdateBook(ByVal TruncateTables As Boolean) As Integer

            Dim Fields1 As CLS_HeaderDetailImportFieldConfiguration
            Dim TargetHdrTbl As String
            Dim hIN As String = String.Empty
            Dim dIN As String = String.Empty
            Dim pIN As String = String.Empty
            Dim dET As String = String.Empty
            Dim sql As String
            Dim HdrTbl As String
            Dim DetTbl As String
            Dim Field As String = String.Empty
            Dim ParamFields As String = String.Empty
            Dim NoFields As Integer = 0

            Try

                ' UpdateBook needs FieldConfig to be loaded first, for example through New(Id) or
                ' GetConfig. Without entries it throws.
                If Me.FieldConfig IsNot Nothing AndAlso Me.FieldConfig.Count > 0 Then

                    ' The four table names come from three books. HeaderBook gives the source
                    ' table, DetailBook gives the target header table, and ImportBook gives both
                    ' the header and detail tables that receive rows.
                    Dim ImportHdrTbl As String = Functions.GetHeaderTableName(Me.HeaderBook)
                    TargetHdrTbl = Functions.GetHeaderTableName(Me.DetailBook)
                    HdrTbl = Functions.GetHeaderTableName(Me.ImportBook)
                    DetTbl = Functions.GetDetailTableName(Me.ImportBook)

                    ' The matching of ConfigType ignores case and surrounding spaces, so " insert
                    ' " counts as INSERT. A type outside the three names adds nothing.
                    For Each Fields1 In Me.FieldConfig

                        If Fields1 IsNot Nothing Then

                            'Insert Fields
                            If Fields1.ConfigType.Trim.ToUpper = "INSERT" Then
                                ' hIN and dET grow in the same step, so the Nth source column
                                ' pairs with the Nth target column. For example, INSERT
                                ' Code→ImpCode and then INSERT Name→ImpName give "[Code], [Name]"
                                ' and "[ImpCode], [ImpName]".
                                hIN &= IIf(hIN.Trim = String.Empty, QuoteName(Fields1.SourceField), ", " & QuoteName(Fields1.SourceField))
                                dET &= IIf(dET.Trim = String.Empty, QuoteName(Fields1.TargetField), ", " & QuoteName(Fields1.TargetField))
                            End If

                            'Update Condition Fields
                            If Fields1.ConfigType.Trim.ToUpper = "CONDITION" Then
                                ' pIN collects the source columns and Field collects the target
                                ' columns of CONDITION entries, in matching order, for the
                                ' condition statement.
                                pIN &= IIf(pIN.Trim = String.Empty, QuoteName(Fields1.SourceField), ", " & QuoteName(Fields1.SourceField))
                                Field &= IIf(Field.Trim = String.Empty, QuoteName(Fields1.TargetField), ", " & QuoteName(Fields1.TargetField))
                            End If

                            'Update Expression Fields
                            If Fields1.ConfigType.Trim.ToUpper = "UPDATE" Then
                                ' Each UPDATE entry adds "Target.[TargetField] =
                                ' Import.[SourceField]". The TargetHdrTbl and HdrTbl prefixes are
                                ' not bracketed.
                                dIN &= IIf(dIN.Trim = String.Empty, TargetHdrTbl & "." & QuoteName(Fields1.TargetField) & " = " & HdrTbl & "." & QuoteName(Fields1.SourceField), ", " & TargetHdrTbl & "." & QuoteName(Fields1.TargetField) & " = " & HdrTbl & "." & QuoteName(Fields1.SourceField))
                                ' The placeholders are numbered from zero in the order of the
                                ' UPDATE entries, so the first two give "@_0" and "@_1".
                                ParamFields &= IIf(ParamFields.Trim = String.Empty, QuoteName(Fields1.SourceField) & " = @_" & NoFields & " ", ", " & QuoteName(Fields1.SourceField) & " = @_" & NoFields & " ")
                                NoFields += 1
                            End If

                        End If

                    Next

                    ' The assignment list is wrapped with a leading comma and a trailing
                    ' DownloadDate column. It is spliced as text after the "on 1 = 1" join in the
                    ' condition statement.
                    dIN = ", " & dIN & " , " & TargetHdrTbl & ".DownloadDate"

                    'Get Max ImportId of the import template
                    If Not ImportHdrTbl Is Nothing AndAlso ImportHdrTbl.Trim <> String.Empty Then

                        sql = "select isnull(max(ImportId),0) as ImportId from eBOOK_ImportHeader where DbeImportTemplateBook = " & Me.ImportBook & " ; "
                        Dim LastImpId As Integer = SqlHelper.ExecuteScalar(sql, CONFIG.SystemConnectionString)

                        'Insert with defined fields
                        sql = IIf(TruncateTables, " truncate table " & HdrTbl & " truncate table " & DetTbl & " ; ", String.Empty) & vbCrLf _
                                & " select " & hIN & " into #Import from " & ImportHdrTbl & " where importIsCh = 1 ; " & vbCrLf _
                                & " ; " & vbCrLf _
                                & "insert into " & HdrTbl & " (DbeSetfBook, DbeInsertador, DbeFecha, " & dET & ") " & vbCrLf _
                                & " select " & Me.ImportBook & ", '" & LORVAVEX.PROCNASA.sqlEscape(gUsuario.Login) & "', GETDATE(), " & hIN & " from #Import " & vbCrLf _
                                & " ; " & vbCrLf

                        'Update condition fields
                        sql &= IIf(pIN.Trim <> String.Empty, "insert into " & DetTbl & " (DbeSetfBook, DbeHdrBook, DbeHdrDetail, " & Field _
                                & ") select " & HdrTbl & ".DbeSetfBook, " & HdrTbl & ".DbeHdrBook, " & HdrTbl & ".DbeHdrDetail, " & HdrTbl _
                                & ".DbeImportDelete, '" & LORVAVEX.PROCNASA.sqlEscape(gUsuario.Login) & "', GETDATE(), " & pIN _
                                & " from " & TargetHdrTbl & " inner join " & HdrTbl & " on 1 = 1 " & dIN & " where " & HdrTbl _
                                & ".DbeSetfBook = " & HdrTbl & ".DbeSetfBook ", String.Empty) & vbCrLf & " ; "

                        ' The condition statement is appended only when at least one CONDITION
                        ' entry exists. The truncate, the copy and that statement are then wrapped
                        ' in one begin tran/commit tran text.
                        sql = "begin tran " & vbCrLf & sql & vbCrLf & " commit tran"
                        ' The full batch text is passed to Push_Bitacora_ before it is executed.
                        Push_Bitacora_(gUsuario, sql, 99, String.Empty, 0)

                        ' Returns whatever count ExecuteNonQuery reports for the whole batch.
                        UpdateBook = SqlHelper.ExecuteNonQuery(sql, CONFIG.SystemConnectionString)
                    End If
                Else
                    Throw New Exception("No existen Campos Seleccionados")
                End If


            Catch ex As Exception
                Console.WriteLine("Update Book - " & ex.Message)
                Throw ex
            End Try

        End Function

        ''' <summary>
        ''' Brackets a column name and doubles any closing bracket inside it, so "a]b" becomes
        ''' "[a]]b]" and Nothing becomes "[]".
        ''' </summary>
        Private Shared Function QuoteName(ByVal Name As String) As String
            If Name Is Nothing Then Name = String.Empty
            Return "[" & Name.Replace("]", "]]") & "]"
        End Function

#End Region

#Region "Shared Methods"

        ''' <summary>
        ''' Each property that differs from a new instance's default becomes an equality filter
        ''' joined with "and". A value of 0 therefore cannot be searched for. Nothing throws, while
        ''' a default instance matches every row, including soft-deleted ones.
        ''' </summary>
        Public Shared Function FindBy(ByVal ImportCfg As CLS_HEADERDETAIL_IMPORT) As List(Of CLS_HEADERDETAIL_IMPORT)

            Dim Fields As String = String.Empty
            Dim Ftrim As CLS_HEADERDETAIL_IMPORT
            Dim FDefault As CLS_HEADERDETAIL_IMPORT
            Dim dt As DataTable
            Dim HdrTbl As String

            Try

                'No values to find by
                If Not ImportCfg Is Nothing Then
                    ' A fresh instance supplies the defaults, so the comparison follows the
                    ' constructor without hard-coded zeros.
                    FDefault = New CLS_HEADERDETAIL_IMPORT
                    Ftrim = ImportCfg
                    'Params are set before generating fields filter
                    If Ftrim.DetailBook <> FDefault.DetailBook Then
                        If Fields.Trim = String.Empty Then
                            Fields &= " DbeHdrDetail = " & Ftrim.DetailBook
                        Else
                            Fields &= " and DbeHdrDetail = " & Ftrim.DetailBook
                        End If
                    End If
                    If Ftrim.HeaderBook <> FDefault.HeaderBook Then
                        If Fields.Trim = String.Empty Then
                            Fields &= " DbeHdrBook = " & Ftrim.HeaderBook
                        Else
                            Fields &= " and DbeHdrBook = " & Ftrim.HeaderBook
                        End If
                    End If
                    If Ftrim.Id <> FDefault.Id Then
                        If Fields.Trim = String.Empty Then
                            Fields &= " DbeSetfBook = " & Ftrim.Id
                        Else
                            Fields &= " and DbeSetfBook = " & Ftrim.Id
                        End If
                    End If
                    If Ftrim.ImportBook <> FDefault.ImportBook Then
                        If Fields.Trim = String.Empty Then
                            Fields &= " DbeImportTemplateBook = " & Ftrim.ImportBook
                        Else
                            Fields &= " and DbeImportTemplateBook = " & Ftrim.ImportBook
                        End If
                    End If

                    ' DetailBook 3 and ImportBook 9 give " where ( DbeHdrDetail = 3 and
                    ' DbeImportTemplateBook = 9)". With no filters the clause is empty.
                    Fields = IIf(Fields.Trim = String.Empty, "", " where (" & Fields & ")")
                    HdrTbl = Functions.GetHeaderTableName(CLS_HEADERDETAIL_IMPORT.BookName)

                    If Not HdrTbl Is Nothing AndAlso HdrTbl.Trim <> String.Empty Then
                        dt = SqlHelper.ExecuteDatatable("select * from " & HdrTbl & Fields, CONFIG.SystemConnectionString)

                        ' When no row matches, the function returns Nothing, not an empty list.
                        If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
                            Dim ImpCfgList As New List(Of CLS_HEADERDETAIL_IMPORT)
                            For Each dr As DataRow In dt.Rows
                                If Not IsDBNull(dr("DbeSetfBook")) Then
                                    ' Each match is loaded through New(Id), so GetConfig runs its
                                    ' own queries once per row. A record with no detail rows comes
                                    ' back with only default values.
                                    ImpCfgList.Add(New CLS_HEADERDETAIL_IMPORT(dr("DbeSetfBook")))
                                End If
                            Next
                            FindBy = ImpCfgList
                        End If
                    Else
                        Throw New Exception("No se encontró la tabla del libro")
                    End If
                Else
                    Throw New Exception("No se proporcionó el parámetro de búsqueda")
                End If

            Catch ex As Exception
                Console.WriteLine("Find By - " & ex.Message)
                Throw ex
            End Try

        End Function


        ''' <summary>
        ''' Devuelve las configuraciones de importación encabezado-detalle que no han sido eliminadas
        ''' </summary>
        ''' <returns>Datatable</returns>
        ''' <remarks></remarks>
        Public Shared Function GetSimpleReportTable() As DataTable

            Dim HdrT As String

            Try
                ' Soft-deleted rows carry a negative DbeImportDelete and are excluded. A NULL
                ' value counts as 0 and is kept.
                HdrT = Functions.GetHeaderTableName(CLS_HEADERDETAIL_IMPORT.BookName)

                If HdrT IsNot Nothing AndAlso HdrT.Trim <> String.Empty Then
                    GetSimpleReportTable = SqlHelper.ExecuteDatatable(" select * from " & HdrT & " where isnull(DbeImportDelete,0) >= 0 ", CONFIG.SystemConnectionString)
                Else
                    ' Without a table the user sees a message box, and the function returns
                    ' Nothing instead of throwing.
                    Windows.Forms.MessageBox.Show("No existe tabla para el libro seleccionado")
                End If
            Catch ex As Exception
                Console.WriteLine("Get Simple Report Table - " & ex.Message)
                Throw ex
            End Try

        End Function

#End Region

    End Class

End Namespace
