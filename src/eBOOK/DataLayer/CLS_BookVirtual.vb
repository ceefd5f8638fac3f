Imports LORVAVEX.PROCNASA
Imports LORVAVEX.PROCNASA.GLOBAL
Imports System.Data.SqlClient
Imports System.Windows.Forms
Imports LORVAVEX.PROCNASA.DataAccess.SqlHelper
Imports Oracle.ManagedDataAccess.Client
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.DataAccess


Namespace eBOOK.DataLayer

    Public Class CLS_BookVirtual

        ''' <summary>
        ''' Set by LoadBook from CLS_Conf_Bloq.GetBook. GenerateStoredProcedure reads its Id and
        ''' HeaderTableName. CreateVirtualBook writes TemplateId and IsVirtualBook into it before
        ''' building the book insert script from it.
        ''' </summary>
        Public Property Book As eBook.EntityObjects.CLS_BookInfo

        ''' <summary>
        ''' The transfer settings whose UCve_bloq matches the book id, as found by LoadBook, which
        ''' throws when there are none. GenerateStoredProcedure takes its server, user, password,
        ''' database and table settings from the first element only. CreateVirtualBook overwrites
        ''' every element's UCve_bloq with the newly created book id.
        ''' </summary>
        Public Property KeyCols() As CLS_Conf_TransfVirtual()

        ''' <summary>
        ''' Column configuration built by LoadBook from the book id, its template id and its trimmed
        ''' name. It is kept only after the key columns have been confirmed.
        ''' </summary>
        Public Property ColConf As CLS_FILE_VIRTUAL_CNF_DATA

        ''' <summary>
        ''' Nothing in this class assigns this list. A caller must fill it before calling
        ''' CreateVirtualBook, which reads Count from it and writes Cve_Bloq and Id_Doc into each
        ''' element.
        ''' </summary>
        Public Property FieldConfigurations As List(Of CLS_FileVirtualConf)

#Region "Constructores y destructores"

        ''' <summary>
        ''' Leaves every property Nothing. With this constructor, GenerateStoredProcedure returns -1
        ''' at its first check unless Book is set afterwards. CreateVirtualBook needs Book, KeyCols
        ''' and FieldConfigurations assigned by the caller.
        ''' </summary>
        Public Sub New()

        End Sub

        ''' <summary>
        ''' Crea una nueva instancia de CLS_BookVirtual.
        ''' Toma objeto de informacion del book 
        ''' las propiedades.
        ''' </summary>
        Public Sub New(BookId As Integer)

            ' All loading happens in the constructor. A non-positive id, a book whose loaded Id is
            ' not positive, or a book without key columns makes the construction throw, so no
            ' half-filled instance reaches the caller.
            LoadBook(BookId)

        End Sub

        ''' <summary>
        ''' Checks and loads in a fixed order: id range, book record, key columns, column
        ''' configuration. Each failure throws a plain Exception with a Spanish message. Later steps
        ''' depend on the earlier ones: the key lookup uses the id, and ColConf uses Book.Id,
        ''' Book.TemplateId and Book.Name.
        ''' </summary>
        Private Sub LoadBook(ByVal BookId As Integer)

            Dim ErrMsg As String

            ' Zero and negative ids skip all database access and go straight to the out-of-range
            ' exception at the bottom.
            If (BookId > 0) Then

                Dim key As CLS_Conf_TransfVirtual
                Dim dao As New CLS_Conf_Bloq()

                Book = dao.GetBook(BookId)

                ' A loaded book whose Id is zero or less is treated as not created.
                If (Book.Id > 0) Then
                    ' The key object works as a query-by-example filter. Only UCve_bloq is set, so
                    ' findBy receives the book id as its sole criterion.
                    key = New CLS_Conf_TransfVirtual()
                    key.UCve_bloq = BookId

                    KeyCols = CLS_Conf_TransfVirtual.findBy(key)  'byID
                    ' Both a missing array and an empty array are rejected here. This is what lets
                    ' GenerateStoredProcedure and UpdateFileVirtualBook index element 0 of the key
                    ' columns.
                    If KeyCols Is Nothing OrElse KeyCols.Length <= 0 Then
                        ErrMsg = "No se encontro definicion de columnas llave."
                        Throw New Exception(ErrMsg)
                    End If

                    ' Trim is called on the book name directly, so the book record must carry a
                    ' name when this line runs.
                    ColConf = New CLS_FILE_VIRTUAL_CNF_DATA(Book.Id, Book.TemplateId, Book.Name.Trim)

                    Exit Sub
                Else
                    ErrMsg = "Informacion del libro no creada."
                    Throw New Exception(ErrMsg)
                End If
            Else
                ErrMsg = "Bloq_Id proporcionado fuera de rango valido."
                Throw New Exception(ErrMsg)
            End If
        End Sub

#End Region '"Constructores y destructores"

#Region "Metodos Publicos"

        ''' <summary>
        ''' Builds one long SQL script for the book's header table and runs it on the system
        ''' connection. Column metadata comes from CONF_TRANSF_DATO, the source connection comes
        ''' from the first key column, and fragments are assembled per key column and per
        ''' numeric-like column. If the script's scalar result is zero or more, a row is logged in
        ''' CtcRecepcion. The method returns -1 on each explicit validation failure and the
        ''' CtcRecepcion row count on success. On the paths that end without a Return, including the
        ''' Catch, it yields the Integer default of 0.
        ''' </summary>
        Public Function GenerateStoredProcedure() As Integer

            Dim sqlSP As String
            Dim cConfig_Item As CLS_Conf_TransfVirtual
            Dim tipo_col As String
            Dim UpdateKeysColsStatement As String = String.Empty
            Dim UpdateKeyValuesStatement As String = String.Empty
            Dim DeclareNumericSTATEMENT As String = String.Empty
            Dim TableInsertColStatement As String = String.Empty
            Dim UpdateTableStatement As String = String.Empty
            Dim TableUpdateStatement As String = String.Empty
            Dim TableInsertValues As String = String.Empty
            Dim SelectColumnsStatement As String = String.Empty
            Dim WhereUpdateStatement As String = String.Empty
            Dim TableInsertStatement As String
            Dim ConnectionString As String
            Dim ddtOra As DataTable
            Dim Current_Object As String = String.Empty
            ' The variable starts as an empty OracleConnection, so it is never Nothing. It is
            ' replaced by a configured connection only in the protocol branch below.
            Dim xCommand As New OracleConnection
            Dim TipoConexion As String = String.Empty

            Try
                If Book IsNot Nothing AndAlso Book.Id > 0 Then

                    If KeyCols IsNot Nothing AndAlso KeyCols.Length > 0 Then

                        ' Reads every CONF_TRANSF_DATO row whose Cve_Bloq equals the header table
                        ' name, from the system database. Its COLUMN_NAME, DATA_TYPE and
                        ' Data_Precision fields drive both the key loop and the column loop. The
                        ' table name is placed into the SQL text by concatenation.
                        Dim tabla As DataTable = ExecuteDatatable("SELECT * FROM CONF_TRANSF_DATO D WHERE D.Cve_Bloq='" & Book.HeaderTableName & "'", CONFIG.SystemConnectionString)

                        If tabla IsNot Nothing Then

                            ' Only the first key column supplies the server, credentials,
                            ' database, table and optional protocol, service name and port. Any
                            ' further key columns contribute only their UKeyCol names.
                            If KeyCols(0) IsNot Nothing Then
                                cConfig_Item = KeyCols(0)
                                ' All four of server, user, password and database must be
                                ' non-blank after trimming. Otherwise the method prints a message
                                ' and returns -1 without building anything.
                                If cConfig_Item.UServidor.Trim <> String.Empty _
                                    AndAlso cConfig_Item.UUsuario.Trim <> String.Empty AndAlso cConfig_Item.UPassword.Trim <> String.Empty _
                                    AndAlso cConfig_Item.UDatabase.Trim <> String.Empty Then

                                    If String.IsNullOrEmpty(cConfig_Item.Protocolo) AndAlso String.IsNullOrEmpty(cConfig_Item.Service_Name) AndAlso cConfig_Item.Puerto = 0 Then

                                        ConnectionString = "Data Source =" & cConfig_Item.UServidor & ";User ID=" & cConfig_Item.UUsuario & ";Password=" & cConfig_Item.UPassword & ";Unicode=True" & cConfig_Item.UDatabase
                                        ' In this branch ddtOra holds the source side's metadata
                                        ' rows for UTable. existInOraTable later looks up its
                                        ' COLUMN_NAME field to decide which columns take part.
                                        ddtOra = ExecuteDatatable("SELECT * FROM CONF_TRANSF_DATO D WHERE D.Cve_Bloq='" & cConfig_Item.UTable & "'", ConnectionString)
                                        TipoConexion = "database"

                                    Else

                                        ConnectionString = String.Format("DATA SOURCE={0}://{1}:{2}/{3};PERSIST SECURITY INFO=True;USER ID={4};Password={5}", cConfig_Item.Protocolo, cConfig_Item.UServidor, cConfig_Item.Puerto, cConfig_Item.Service_Name, cConfig_Item.UUsuario, cConfig_Item.UPassword)

                                        ' The connection is opened before the Try so that the
                                        ' Finally below can close it whether or not the fill
                                        ' succeeds. If Open itself fails, the error goes straight
                                        ' to the outer Catch.
                                        xCommand = New OracleConnection(ConnectionString)
                                        xCommand.Open()
                                        Try

                                            ' Uses the user name as the schema, so the query
                                            ' becomes SELECT * FROM user.table. All rows and
                                            ' columns of the source table are loaded into memory.
                                            Dim xAdapter As New OracleDataAdapter(String.Format(
                                                "SELECT * FROM {0}.{1}", cConfig_Item.UUsuario, cConfig_Item.UTable), xCommand)
                                            Dim xDataSet As New DataSet
                                            ' The filled table is named tPagoPost, and the
                                            ' script's FROM clause in the DATA SOURCE branch
                                            ' refers to a table with that same name. The DataSet
                                            ' starts empty, so Tables(0) on the next line is this
                                            ' table.
                                            xAdapter.Fill(xDataSet, "tPagoPost")
                                            ddtOra = xDataSet.Tables(0)
                                            ' In this branch ddtOra holds data rows, not metadata.
                                            ' existInOraTable filters it on COLUMN_NAME, so the
                                            ' source table needs a field with that name for
                                            ' columns to be matched.
                                            TipoConexion = "DATA SOURCE"

                                        Finally
                                            xCommand.Close()
                                        End Try

                                    End If

                                    ' ddtOra is Nothing here only if the plain-connection
                                    ' ExecuteDatatable returned Nothing. In that case the
                                    ' configuration message is printed and -1 is returned.
                                    If ddtOra IsNot Nothing Then

                                        'Inicia creacion de Insert Statement para 
                                        'creacion de elemento de libro.

                                        TableInsertStatement = "INSERT INTO " & Book.HeaderTableName
                                        Dim Nom_Col_llaves As String
                                        Dim filtro As DataRow()
                                        Dim tipoDesc As String
                                        ' For each key column with a non-blank name, its type is
                                        ' looked up in the header metadata and the column is added
                                        ' to the key fragments. Blank key names are skipped
                                        ' silently. A non-blank key name missing from the metadata
                                        ' aborts the whole method with -1 before any script is
                                        ' built.
                                        For Each llave As CLS_Conf_TransfVirtual In KeyCols
                                            Nom_Col_llaves = llave.UKeyCol
                                            If Nom_Col_llaves.Trim <> String.Empty Then
                                                ' The filter expression quotes the trimmed key name
                                                ' in single quotes. A name containing a quote makes
                                                ' Select throw, and that ends in the method's Catch.
                                                filtro = tabla.Select("COLUMN_NAME = '" & Nom_Col_llaves.Trim & "'", String.Empty, DataViewRowState.CurrentRows)
                                                If filtro.Length > 0 Then

                                                    ' The type is trimmed and upper-cased, so the
                                                    ' numeric test below does not depend on the case
                                                    ' stored in the metadata.
                                                    tipoDesc = UCase(filtro(0)("DATA_TYPE").ToString.Trim)

                                                    TableInsertStatement = TableInsertStatement & "," & Nom_Col_llaves.Trim
                                                    UpdateKeysColsStatement = UpdateKeysColsStatement & "[" & Nom_Col_llaves.Trim & "],"

                                                    ' NUMBER, INT and NUMERIC keys get the @[name] form
                                                    ' in the key value fragment. Every other key type
                                                    ' gets the quoted [name]' form.
                                                    If (tipoDesc = "NUMBER" Or tipoDesc = "INT" Or tipoDesc = "NUMERIC") Then
                                                        UpdateKeyValuesStatement = UpdateKeyValuesStatement & "@[" & Nom_Col_llaves & "]," & Nom_Col_llaves & ""
                                                    Else
                                                        UpdateKeyValuesStatement = UpdateKeyValuesStatement & "[" & Nom_Col_llaves & "]'," & Nom_Col_llaves & ""
                                                    End If
                                                Else
                                                    Console.WriteLine("No se encontraron Lleveas.")
                                                    Return -1
                                                End If
                                            End If
                                        Next
                                        ' Cuts the last four characters from the key value
                                        ' fragment and the last two from the key column list. If
                                        ' every key name was blank, both strings are empty, Mid
                                        ' receives a negative length and throws, and the Catch
                                        ' handles it.
                                        UpdateKeyValuesStatement = Mid(UpdateKeyValuesStatement, 1, UpdateKeyValuesStatement.Length - 4)
                                        UpdateKeysColsStatement = Mid(UpdateKeysColsStatement, 1, UpdateKeysColsStatement.Length - 2)

                                        'Inicia carga de informacion en el libro relacionada con las columnas
                                        'que conforman la(s) llave(s) de transferencia.
                                        If tabla.Rows.Count > 0 Then

                                            Dim SET_NUMERIC_VALUE_SQL As String = String.Empty
                                            ' The first metadata row's column name is captured
                                            ' once. It is placed into several later parts of the
                                            ' script: the join line and the tails of the update
                                            ' sections.
                                            Dim Desc_Columna As String = tabla.Rows(0)("COLUMN_NAME").ToString.Trim
                                            Dim Nom_Columna As String
                                            Dim escala_real As String

                                            ' Each metadata row is tested in turn. A column
                                            ' contributes fragments only when its upper-cased type
                                            ' is in the list below, its name is not reserved
                                            ' according to CLS_Book.isReservedName, and it also
                                            ' appears in ddtOra.
                                            For Each rowDeclare As DataRow In tabla.Rows
                                                tipo_col = rowDeclare("DATA_TYPE").ToString.Trim
                                                Nom_Columna = rowDeclare("COLUMN_NAME").ToString.Trim

                                                ' Only types matching an entry of this list go
                                                ' further. Columns of any other type appear in none
                                                ' of the declare, insert, update or select
                                                ' fragments.
                                                If UCase(tipo_col) = "NUMBER" OrElse tipo_col.Trim.ToUpper = "BOOLEAN" OrElse UCase(tipo_col) = "INT" _
                                                    Or UCase(tipo_col) = "NUMERIC" Or UCase(tipo_col) = "" Or UCase(tipo_col) = "" _
                                                    Or UCase(tipo_col) = "" Or UCase(tipo_col) = "" Or UCase(tipo_col) = "" _
                                                    Or UCase(tipo_col) = "" Or UCase(tipo_col) = "" Or UCase(tipo_col) = "" _
                                                    Or UCase(tipo_col) = "" Or UCase(tipo_col) = "" OrElse UCase(tipo_col) = "" _
                                                    OrElse UCase(tipo_col) = "" OrElse UCase(tipo_col) = "" OrElse UCase(tipo_col) = "" Then

                                                    ' Reserved names are rejected first. A column absent
                                                    ' from the source data is skipped, even though it
                                                    ' exists in the header metadata.
                                                    If Not CLS_Book.isReservedName(Nom_Columna) AndAlso
                                                        existInOraTable(Nom_Columna, ddtOra) Then

                                                        ' A NUMBER, NUMERIC, INT or BOOLEAN column with a
                                                        ' non-null Data_Precision takes the first branch.
                                                        ' Every other column that passed the checks above
                                                        ' takes the second branch, which builds different
                                                        ' fragment shapes.
                                                        If Not IsDBNull(rowDeclare("Data_Precision")) AndAlso
                                                            (UCase(tipo_col) = "NUMBER" Or UCase(tipo_col) = "NUMERIC" _
                                                            Or UCase(tipo_col) = "INT" Or UCase(tipo_col) = "BOOLEAN") Then

                                                            ' Within the first branch, only a numeric precision
                                                            ' of -1 or more adds anything. Any other precision
                                                            ' value leaves the column out of every fragment, and
                                                            ' the second branch is not used for it either.
                                                            If IsNumeric(rowDeclare("Data_Precision")) AndAlso CInt(rowDeclare("Data_Precision")) >= -1 Then
                                                                DeclareNumericSTATEMENT = DeclareNumericSTATEMENT & "DECLARE @" & rowDeclare("COLUMN_NAME").ToString.Trim & ","
                                                                TableInsertColStatement = TableInsertColStatement & "[" & rowDeclare("COLUMN_NAME").ToString.Trim & "],"

                                                                escala_real = CStr(rowDeclare("Data_Precision"))
                                                                ' The type check embeds the type and precision into
                                                                ' a LIKE pattern. For Importe of type NUMBER with
                                                                ' precision 10, this adds IF ((@Importe  NOT like
                                                                ' 'NUMBER(10)')) SET @. A precision of -1 puts
                                                                ' [1-9999999999] inside the parentheses instead of a
                                                                ' number.
                                                                SET_NUMERIC_VALUE_SQL = SET_NUMERIC_VALUE_SQL & "IF ((@" & rowDeclare("COLUMN_NAME").ToString.Trim & "  NOT like '" & tipo_col & "(" & If(CDbl(escala_real) = -1, "[1-9999999999]", escala_real) & ")')) SET @"

                                                                ' Every fragment is appended with a trailing comma
                                                                ' and/or line break. The trimming lines after the
                                                                ' loop remove those endings.
                                                                UpdateTableStatement = UpdateTableStatement & "@[" & rowDeclare("COLUMN_NAME").ToString.Trim & "]," & vbNewLine
                                                                TableUpdateStatement = TableUpdateStatement & "[" & rowDeclare("COLUMN_NAME").ToString.Trim & "]='@[" & rowDeclare("COLUMN_NAME").ToString.Trim & "]',"
                                                                TableInsertValues = TableInsertValues & "@" & rowDeclare("COLUMN_NAME").ToString.Trim & "]',"
                                                                SelectColumnsStatement = SelectColumnsStatement & "SET [" & rowDeclare("COLUMN_NAME").ToString.Trim & "]," & vbNewLine
                                                                WhereUpdateStatement = WhereUpdateStatement & "SET [" & rowDeclare("COLUMN_NAME").ToString.Trim & "]=@" & rowDeclare("COLUMN_NAME").ToString.Trim & "," & vbNewLine
                                                            End If
                                                        Else
                                                            ' The second branch adds the same declare and
                                                            ' insert-column entries as the first. Its update,
                                                            ' insert-value, select and where fragments differ:
                                                            ' it uses AND P.name forms and has no precision in
                                                            ' the type check.
                                                            DeclareNumericSTATEMENT = DeclareNumericSTATEMENT & "DECLARE @" & rowDeclare("COLUMN_NAME").ToString.Trim & ","
                                                            TableInsertColStatement = TableInsertColStatement & "[" & rowDeclare("COLUMN_NAME").ToString.Trim & "],"

                                                            escala_real = CStr(0)
                                                            SET_NUMERIC_VALUE_SQL = SET_NUMERIC_VALUE_SQL & "IF ((@" & rowDeclare("COLUMN_NAME").ToString.Trim & "  NOT like '" & tipo_col & vbNewLine

                                                            UpdateTableStatement = UpdateTableStatement & "[" & rowDeclare("COLUMN_NAME").ToString.Trim & "],"
                                                            TableUpdateStatement = TableUpdateStatement & "[" & rowDeclare("COLUMN_NAME").ToString.Trim & "]'," & rowDeclare("COLUMN_NAME").ToString.Trim & ","
                                                            TableInsertValues = TableInsertValues & "DECLARE @" & rowDeclare("COLUMN_NAME").ToString.Trim & ","
                                                            SelectColumnsStatement = SelectColumnsStatement & "AND P." & rowDeclare("COLUMN_NAME").ToString.Trim & "],"
                                                            WhereUpdateStatement = WhereUpdateStatement & "AND P." & rowDeclare("COLUMN_NAME").ToString.Trim & "=@" & rowDeclare("COLUMN_NAME").ToString.Trim & vbNewLine
                                                        End If

                                                    End If

                                                End If
                                            Next

                                            'Termina la seccion de declaracion de variables
                                            DeclareNumericSTATEMENT = Mid(DeclareNumericSTATEMENT, 1, DeclareNumericSTATEMENT.Length - 1)
                                            ' Each built fragment is shortened by a fixed count to
                                            ' drop its trailing separator. When no column passed
                                            ' the filters, the update list is empty, Mid gets a
                                            ' negative length, and the Catch shows the error and
                                            ' returns 0.
                                            UpdateTableStatement = Mid(UpdateTableStatement, 1, UpdateTableStatement.Length - 1)
                                            ' The insert values end with the book id, the current
                                            ' user's initials and GETDATE(). These three trailing
                                            ' values follow the per-column entries in the same
                                            ' list.
                                            TableInsertValues = TableInsertValues & Book.Id & ",'" & gUsuario.Iniciales & "',GETDATE()"
                                            TableUpdateStatement = TableUpdateStatement & vbNewLine
                                            SelectColumnsStatement = Mid(SelectColumnsStatement, 1, SelectColumnsStatement.Length - 1)
                                            ' Four characters are cut here because each where
                                            ' entry ends with a separator plus vbNewLine, which is
                                            ' two characters long.
                                            WhereUpdateStatement = Mid(WhereUpdateStatement, 1, WhereUpdateStatement.Length - 4)

                                            '       Building main integration sp.
                                            '----------------------------------------------------------------------

                                            Dim bExisteIndice As Integer = CType(ExecuteScalar("select count(name) as Ct from sys.indexes i where exists(select typ1.object_id " &
                                                             "from sys.columns typ1 where  typ1.object_id = i.object_id and col_name(i.object_id, typ1.column_id) = 'Folio' and typ1.object_id = i.object_id ) " &
                                                             "and exists(select typ2.object_id from sys.columns typ2 where typ2.object_id = i.object_id and col_name(i.object_id, typ2.column_id) = 'Cau' and typ2.object_id = i.object_id ) " &
                                                             "and exists(select typ3.object_id from sys.columns typ3 where typ3.object_id = i.object_id and col_name(i.object_id, typ3.column_id) = 'Aud' " &
                                                             "and typ3.object_id = i.object_id) and name like 'ctc___" & Book.HeaderTableName & "'" & "", CONFIG.SystemConnectionString), Integer)

                                            ' The scalar above counts system-database indexes that
                                            ' include columns Folio, Cau and Aud and whose name
                                            ' matches 'ctc___' plus the header table name. The
                                            ' three underscores match any three characters, so for
                                            ' header Ventas an index named ctcIX_Ventas matches. A
                                            ' count of exactly 1 picks the IF OBJECT_ID prefix. A
                                            ' count of 0, or of more than 1, picks the DROP
                                            ' PROCEDURE text.
                                            If bExisteIndice = 1 Then
                                                Current_Object = "IF OBJECT_ID('spUpdateTable_" & Book.HeaderTableName & "','P') IS NOT NULL "
                                            Else
                                                Current_Object = "DROP PROCEDURE spUpdateTable_" & Book.HeaderTableName & "','P') IS NOT NULL "
                                            End If

                                            sqlSP = "USE []" & vbNewLine
                                            sqlSP = sqlSP & "GO " & vbNewLine & vbNewLine
                                            sqlSP = sqlSP & "SET ANSI_NULLS OFF " & vbNewLine
                                            sqlSP = sqlSP & "GO " & vbNewLine & vbNewLine
                                            sqlSP = "SET QUOTED_IDENTIFIER OFF" & vbNewLine
                                            ' Stamps the generation time into a SQL comment line.
                                            ' The value is converted with Now's default string
                                            ' format.
                                            sqlSP = sqlSP & "-- " & Now & vbNewLine
                                            sqlSP = sqlSP & ""
                                            sqlSP = sqlSP & ""
                                            sqlSP = sqlSP & ""
                                            ' The prefix chosen by the index check is placed near
                                            ' the top of the script, ahead of the numeric type
                                            ' checks.
                                            sqlSP = sqlSP & Current_Object
                                            sqlSP = sqlSP & ""
                                            sqlSP = sqlSP & ""
                                            sqlSP = sqlSP & ""
                                            sqlSP = sqlSP & ""
                                            sqlSP = sqlSP & ""
                                            sqlSP = sqlSP & ""
                                            sqlSP = sqlSP & vbNewLine
                                            sqlSP = sqlSP & ""
                                            sqlSP = sqlSP & ""
                                            sqlSP = sqlSP & ""
                                            ' The per-column type checks are inserted as one
                                            ' block. They use the order in which the metadata rows
                                            ' passed the filters.
                                            sqlSP = sqlSP & SET_NUMERIC_VALUE_SQL
                                            sqlSP = sqlSP & vbNewLine
                                            sqlSP = sqlSP & ""
                                            sqlSP = sqlSP & ""
                                            sqlSP = sqlSP & ""
                                            sqlSP = sqlSP & ""
                                            sqlSP = sqlSP & ""
                                            sqlSP = sqlSP & ""
                                            sqlSP = sqlSP & ""
                                            sqlSP = sqlSP & vbNewLine
                                            sqlSP = sqlSP & ""
                                            sqlSP = sqlSP & ""
                                            sqlSP = sqlSP & ""
                                            sqlSP = sqlSP & ""
                                            sqlSP = sqlSP & vbNewLine
                                            ' Joins the header table, aliased P, on P.Folio =
                                            ' IA.Idf_AR. The first metadata column name is placed
                                            ' directly in front of it.
                                            sqlSP = sqlSP & "" & Desc_Columna & "" & Book.HeaderTableName & " P WITH (NOLOCK) ON P.Folio =IA.Idf_AR" & vbNewLine
                                            sqlSP = sqlSP & "/****************************************************************************************************/" & vbNewLine
                                            ' Only the Oracle path adds a FROM over tPagoPost and
                                            ' an INNER JOIN to server.database.dbo. The join is
                                            ' built from the insert column list with its brackets
                                            ' and separators removed. The format string uses only
                                            ' the first argument.
                                            If TipoConexion = "DATA SOURCE" Then
                                                Dim sqlFromString As String = Mid(TableInsertColStatement, 1, TableInsertColStatement.Length - 1)
                                                sqlSP = sqlSP & String.Format("FROM [{0}].dbo.tPagoPost F WITH (NOLOCK)", sqlFromString, Book.HeaderTableName) & vbNewLine
                                                sqlSP = sqlSP & "/****************************************************************************************************/" & vbNewLine
                                                sqlSP = sqlSP & "INNER JOIN " & cConfig_Item.UServidor & "." & cConfig_Item.UDatabase & ".dbo." _
                                                            & sqlFromString.Replace("[", String.Empty).Replace("],", String.Empty) _
                                                            & " P WITH (NOLOCK) ON F.Folio =P." & cConfig_Item.UUsuario & "" & cConfig_Item.UTable & " AND F.Folio="
                                            End If

                                            sqlSP = sqlSP & vbNewLine
                                            sqlSP = sqlSP & "/****************************************************************************************************/" & vbNewLine
                                            ' Emits a SELECT that reports @@ROWCOUNT of the
                                            ' preceding statement as text, for example [REGISTROS
                                            ' ACTUALIZADOS=12].
                                            sqlSP = sqlSP & "SELECT '[REGISTROS ACTUALIZADOS=' + cast(@@ROWCOUNT as varchar(25)) + ']' " & vbNewLine

                                            ' Both branches write an INSERT INTO the header table
                                            ' with the insert column list. The plain-connection
                                            ' branch adds a LEFT JOIN to the four-part name
                                            ' server.database.schema.table, using UTableSchema.
                                            If TipoConexion = "database" Then
                                                sqlSP = sqlSP & "INSERT INTO " & Book.HeaderTableName & " " & vbNewLine & "(" & vbNewLine & TableInsertColStatement & vbNewLine & ") " & vbNewLine
                                                sqlSP = sqlSP & "SELECT " & vbNewLine & TableInsertColStatement & "  NOT like '" & String.Format("", Book.Id) & ",'" & gUsuario.Login & "LEFT JOIN " & cConfig_Item.UServidor & "." & cConfig_Item.UDatabase & "." & cConfig_Item.UTableSchema & "." & cConfig_Item.UTable & " P WITH (NOLOCK) ON P.Folio =IA.Idf_AR" & vbNewLine
                                            Else
                                                sqlSP = sqlSP & "INSERT INTO " & Book.HeaderTableName & " " & vbNewLine & "(" & vbNewLine & TableInsertColStatement & vbNewLine & ") " & vbNewLine
                                                sqlSP = sqlSP & "SELECT " & vbNewLine & TableInsertColStatement & "  NOT like '" & String.Format("", Book.Id) & ",'" & gUsuario.Login & ""
                                            End If

                                            sqlSP = sqlSP & ""
                                            sqlSP = sqlSP & vbNewLine
                                            sqlSP = sqlSP & "" & Book.HeaderTableName & ""
                                            sqlSP = sqlSP & ""
                                            sqlSP = sqlSP & vbNewLine
                                            sqlSP = sqlSP & ""
                                            sqlSP = sqlSP & ""
                                            sqlSP = sqlSP & "SELECT '[REGISTROS ACTUALIZADOS=' + cast(@@ROWCOUNT as varchar(25)) + ']' " & vbNewLine
                                            sqlSP = sqlSP & vbNewLine
                                            sqlSP = sqlSP & ""
                                            sqlSP = sqlSP & ""
                                            sqlSP = sqlSP & vbNewLine
                                            sqlSP = sqlSP & ""
                                            sqlSP = sqlSP & ""

                                            ' The update section for the plain-connection path
                                            ' names the four-part source table between the select
                                            ' list and the where list. The other path uses only
                                            ' the header table name.
                                            If TipoConexion = "database" Then
                                                sqlSP = sqlSP & "" & SelectColumnsStatement & "" & cConfig_Item.UServidor & "." & cConfig_Item.UDatabase & "." & cConfig_Item.UTableSchema & "." & cConfig_Item.UTable & "" & Book.HeaderTableName & "" & WhereUpdateStatement & "" & Desc_Columna & ""
                                            Else
                                                sqlSP = sqlSP & "" & SelectColumnsStatement & "" & Book.HeaderTableName & "" & WhereUpdateStatement & "" & Desc_Columna & ""
                                            End If

                                            sqlSP = sqlSP & vbNewLine
                                            sqlSP = sqlSP & ""
                                            sqlSP = sqlSP & ""
                                            ' The DECLARE list built in the column loop is emitted
                                            ' here and again further down. The two update blocks
                                            ' each get their own copy.
                                            sqlSP = sqlSP & "" & DeclareNumericSTATEMENT & vbNewLine
                                            sqlSP = sqlSP & vbNewLine
                                            sqlSP = sqlSP & ""
                                            sqlSP = sqlSP & ""
                                            sqlSP = sqlSP & vbNewLine
                                            ' This line combines the header table with the column
                                            ' update list and the key value fragment built in the
                                            ' key loop.
                                            sqlSP = sqlSP & "" & Book.HeaderTableName & "" & TableUpdateStatement & "" & UpdateKeyValuesStatement & vbNewLine
                                            sqlSP = sqlSP & ""
                                            sqlSP = sqlSP & ""
                                            sqlSP = sqlSP & ""
                                            sqlSP = sqlSP & ""
                                            sqlSP = sqlSP & ""
                                            sqlSP = sqlSP & ""
                                            sqlSP = sqlSP & ""
                                            ' The insert section repeats the insert column list
                                            ' and follows it with the collected values. Those
                                            ' values include the trailing book id, user initials
                                            ' and GETDATE().
                                            sqlSP = sqlSP & "" & Book.HeaderTableName & " " & vbNewLine & "(" & vbNewLine & TableInsertColStatement & "" & TableInsertValues & ")')) SET @"
                                            sqlSP = sqlSP & ""
                                            sqlSP = sqlSP & ""
                                            sqlSP = sqlSP & ""
                                            sqlSP = sqlSP & ""
                                            sqlSP = sqlSP & ""
                                            sqlSP = sqlSP & ""
                                            sqlSP = sqlSP & ""
                                            sqlSP = sqlSP & "" & DeclareNumericSTATEMENT & vbNewLine
                                            sqlSP = sqlSP & vbNewLine
                                            sqlSP = sqlSP & ""
                                            sqlSP = sqlSP & vbNewLine
                                            sqlSP = sqlSP & ""
                                            sqlSP = sqlSP & ""
                                            sqlSP = sqlSP & vbNewLine

                                            If TipoConexion = "database" Then
                                                sqlSP = sqlSP & "" & Book.HeaderTableName & "" & Book.HeaderTableName & "" & cConfig_Item.UServidor & "." & cConfig_Item.UDatabase & "." & cConfig_Item.UTableSchema & "." & cConfig_Item.UTable & "" & WhereUpdateStatement & "" & Desc_Columna & ""
                                            Else
                                                sqlSP = sqlSP & "" & Book.HeaderTableName & "" & Book.HeaderTableName & "" & WhereUpdateStatement & "" & Desc_Columna & ""
                                            End If

                                            sqlSP = sqlSP & ""
                                            sqlSP = sqlSP & vbNewLine
                                            sqlSP = sqlSP & ""
                                            sqlSP = sqlSP & vbNewLine
                                            sqlSP = sqlSP & ""

                                            ' In the DATA SOURCE case, a ROLLBACK TRANSACTION line
                                            ' is written before the closing COMMIT TRANSACTION and
                                            ' END. The plain-connection case gets only COMMIT and
                                            ' END.
                                            If TipoConexion = "DATA SOURCE" Then
                                                sqlSP = sqlSP & "ROLLBACK TRANSACTION" & vbNewLine
                                            End If

                                            sqlSP = sqlSP & "COMMIT TRANSACTION" & vbNewLine & "END " & vbNewLine

                                            'Ejecuta el script de sp. y trae identificador de 
                                            'indice.
                                            Dim RefreshINDEX As Integer = CType(ExecuteScalar(sqlSP, CONFIG.SystemConnectionString), Integer)
                                            ' The full script is sent as one batch through
                                            ' ExecuteScalar on the system connection. A missing
                                            ' result converts to 0 and still counts as success, so
                                            ' only a negative first cell stops the logging. On
                                            ' success, one row is inserted into CtcRecepcion with
                                            ' today's date, the time to the second, the name
                                            ' spUpdateTable_ plus the header table, and the book
                                            ' id. For header Ventas and id 7, that name is
                                            ' spUpdateTable_Ventas. The affected-row count of that
                                            ' insert is returned.
                                            If RefreshINDEX >= 0 Then
                                                Return ExecuteNonQuery("INSERT INTO CtcRecepcion SELECT convert(date, getdate()),convert(time(0), getdate()),'spUpdateTable_" & Book.HeaderTableName & "'," & Book.Id, CONFIG.SystemConnectionString)

                                            Else
                                                Console.WriteLine("No fue posible crear la configuracion del libro.")
                                                Return -1
                                            End If

                                        End If
                                    Else
                                        Console.WriteLine("No fue posible crear la configuracion del libro.")
                                        Return -1
                                    End If

                                Else
                                    Console.WriteLine("Informacion del servidor incompleta en configuracion generada.")
                                    Return -1
                                End If
                                cConfig_Item = Nothing

                            Else
                                Console.WriteLine("No se encontro indice en configuracion generada.")
                                Return -1
                            End If

                        Else
                            ' A Nothing metadata table only prints a message. Control then reaches
                            ' the end of the function, which yields 0 rather than -1.
                            Console.WriteLine("No fue posible crear la configuracion del libro.")
                        End If

                    Else
                        Console.WriteLine("No se encontro informacion de columnas para generar llaves.")
                        Return -1
                    End If

                Else
                    Console.WriteLine("No se encontro informacion del libro.")
                    Return -1
                End If
            Catch ex As Exception
                ' Any exception in the method is reported in a message box with the failing
                ' method's name and the message. The function then returns the default 0.
                MessageBox.Show("Error en metodo publico " & ex.TargetSite.Name.Trim & "." & vbNewLine & "Detalle: " & ex.Message, "", MessageBoxButtons.OK, MessageBoxIcon.Error)

            End Try
        End Function

        ''' <summary>
        ''' Reports whether ddtOra has at least one current row whose COLUMN_NAME equals the trimmed
        ''' name. A name containing a single quote breaks the filter expression. A missing
        ''' COLUMN_NAME field makes Select throw. Either error is shown in a message box, and the
        ''' function returns the default False, so the column is skipped.
        ''' </summary>
        Private Function existInOraTable(ByVal colName As String,
                                         ByVal ddtOra As DataTable) As Boolean

            Try
                Dim _filtro As DataRow() = ddtOra.Select("COLUMN_NAME = '" & colName.Trim & "'", String.Empty, DataViewRowState.CurrentRows)
                If _filtro.Length > 0 Then
                    Return True
                Else
                    Return False
                End If
            Catch ex As Exception
                MessageBox.Show("Error en metodo publico " & ex.TargetSite.Name.Trim & "." & vbNewLine &
                                "Detalle: " & ex.Message, "", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try

        End Function

        ''' <summary>
        ''' Creates a virtual book in one ReadCommitted transaction on a single system connection.
        ''' It inserts the template first to get its identity, then the book row with that template
        ''' id, then one batch with the key columns, field configurations and layout cells, and
        ''' finally two access scripts. The transaction commits only when the last access script has
        ''' run and reported zero or more rows. Any earlier stop, or an exception, rolls back and
        ''' makes the result -1. The method returns the new template id, not the book id.
        ''' </summary>
        Public Function CreateVirtualBook() As Integer

            Dim keysColSTATEMENT As Text.StringBuilder
            Dim col_conf As CLS_FileVirtualConf
            Dim _DOC_GRL01 As CLS_DOC_GRL01
            Dim Id_Plan As Integer
            Dim _DAT_NUM_01 As CLS_Doc_Num03
            Dim INDEX_ROW As Integer
            Dim INDEX_COL As Integer
            Dim Id_Bloq As Integer
            Dim cellType As String
            Dim sqlStatement As String
            ' iResult stays -1 until the final access script runs. That is what the Finally block
            ' checks to decide between commit and rollback.
            Dim iResult As Integer = -1
            Dim fieldInfo As CLS_TemplateFieldInfo

            Try

                Using cn As New SqlConnection(CONFIG.SystemConnectionString)

                    ' Start a local transaction. 
                    cn.Open()
                    ' Every command below is created with this transaction. Nothing is visible to
                    ' other connections until the Commit in the Finally block.
                    Dim trn As SqlClient.SqlTransaction = cn.BeginTransaction(IsolationLevel.ReadCommitted)

                    'Crea plantilla para archivo virtual.
                    sqlStatement = (New CLS_CONF_DOC() With {.Desc_Doc = Book.Name, .Estatus = "A"c}).GetInsertScript() & ";SELECT SCOPE_IDENTITY()"
                    Try
                        ' The template insert script is followed by SELECT SCOPE_IDENTITY() in the
                        ' same batch. ExecuteScalar therefore returns the identity generated by
                        ' that insert, converted with CInt.
                        Using cmdPlantilla As New SqlCommand(sqlStatement, cn, trn)
                            Id_Plan = CInt(cmdPlantilla.ExecuteScalar())
                            ' A template id of zero or less skips all further inserts. iResult is
                            ' still -1, so the Finally rolls back and the method returns -1.
                            If Id_Plan > 0 Then

                                ' The new template id and the virtual flag are written into Book
                                ' before its insert script is generated. These changes stay on the
                                ' object even if the transaction is later rolled back.
                                Book.TemplateId = Id_Plan
                                Book.IsVirtualBook = True

                                sqlStatement = (New CLS_Conf_Bloq()).GetInsertScript(Book) & ""
                                Using cmdLibro As New SqlCommand(sqlStatement, cn, trn)
                                    ' The first cell returned by the book insert becomes Id_Bloq.
                                    ' That value is stamped on every key column, field
                                    ' configuration and access script below.
                                    Id_Bloq = CInt(cmdLibro.ExecuteScalar())

                                    '_____________________________________________________________________
                                    'Crear configuracion de columnas llave con base en catalogos
                                    'de configuracion.
                                    keysColSTATEMENT = New Text.StringBuilder
                                    ' Each key column in the KeyCols array is changed in place to
                                    ' point at the new book. Setting the loop variable to Nothing
                                    ' afterward clears only that local reference, not the array
                                    ' entry.
                                    For Each _col As CLS_Conf_TransfVirtual In KeyCols
                                        _col.UCve_bloq = Id_Bloq
                                        keysColSTATEMENT.AppendLine(_col.GetInsertScript)
                                        _col = Nothing
                                    Next

                                    '_____________________________________________________________________
                                    'Crear columnas de datos generales de libro.
                                    INDEX_COL = 5
                                    ' Layout cells start at coordinate 5,5. Each included field
                                    ' moves the row down by 20. When the row reaches 300, the
                                    ' column advances by 300 and the row resets to 5. A column of
                                    ' cells therefore holds 15 fields: rows 5 through 285. The
                                    ' 16th included field lands at column 305, row 5.
                                    INDEX_ROW = 5
                                    For ix_col As Integer = 0 To FieldConfigurations.Count - 1

                                        col_conf = FieldConfigurations(ix_col)

                                        col_conf.Cve_Bloq = Id_Bloq
                                        col_conf.Id_Doc = Id_Plan
                                        ' Every field configuration gets its own insert script,
                                        ' whether included or not. Only fields with Inc_Col equal
                                        ' to Y also get a layout cell and advance the grid.
                                        keysColSTATEMENT.AppendLine(col_conf.GetInsertScript)

                                        'If it cell into book is readonly, no update.
                                        If col_conf.Inc_Col = "Y" Then

                                            ' The type is trimmed and upper-cased before matching.
                                            ' A Y field whose type is none of FOLIO, FECHA, NUMERO
                                            ' or NUMERICO gets no cell, but it still moves the
                                            ' grid position down.
                                            cellType = col_conf.Tip_Col.Trim.ToUpper
                                            Select Case cellType
                                                Case "FOLIO", "FECHA"
                                                    _DOC_GRL01 = New CLS_DOC_GRL01()
                                                    _DOC_GRL01.Coord_X = INDEX_COL
                                                    _DOC_GRL01.Coord_Y = INDEX_ROW
                                                    _DOC_GRL01.Cve_Doc = Id_Plan
                                                    _DOC_GRL01.Dato_Gen = col_conf.Nom_Col
                                                    If col_conf.Tip_Col.Trim.ToUpper = "FOLIO" Then
                                                        ' F_Obs is 0 for a FOLIO cell and 1 for a FECHA
                                                        ' cell. The two types otherwise produce identical
                                                        ' CLS_DOC_GRL01 rows.
                                                        _DOC_GRL01.F_Obs = "0"c
                                                    Else
                                                        _DOC_GRL01.F_Obs = "1"c
                                                    End If

                                                    ' The tab index uses the field's position in the
                                                    ' full list, so excluded fields leave gaps. For
                                                    ' example, the fourth entry, ix_col 3, gets tab
                                                    ' index 12 either way.
                                                    _DOC_GRL01.Idx_Tab = ix_col * 4
                                                    _DOC_GRL01.Longitud = 1000
                                                    _DOC_GRL01.Nom_Col = col_conf.Org_Col
                                                    _DOC_GRL01.Nombre = col_conf.Org_Col
                                                    _DOC_GRL01.Plantilla = Id_Plan
                                                    _DOC_GRL01.Tipo_Sec = "E"c
                                                    keysColSTATEMENT.AppendLine(_DOC_GRL01.GetInsertScript)

                                                Case "NUMERO"

                                                    ' NUMERO cells are described through a
                                                    ' CLS_TemplateFieldInfo rather than by filling
                                                    ' CLS_DOC_CVE02 directly. They carry the same name,
                                                    ' coordinates, template, tab index and section type
                                                    ' E as the other cell kinds.
                                                    Dim _DOC_CVE02 As New CLS_DOC_CVE02()
                                                    fieldInfo = New CLS_TemplateFieldInfo()
                                                    fieldInfo.Description = FieldConfigurations(ix_col).Nom_Col
                                                    fieldInfo.Coord_X = INDEX_COL
                                                    fieldInfo.Coord_Y = INDEX_ROW
                                                    fieldInfo.TemplateId = Id_Plan
                                                    fieldInfo.TabIndex = ix_col * 4
                                                    fieldInfo.FieldName = FieldConfigurations(ix_col).Org_Col
                                                    fieldInfo.SectionType = "E"c
                                                    keysColSTATEMENT.AppendLine(_DOC_CVE02.GetInsertScript(fieldInfo))

                                                Case "NUMERICO" 'New style.

                                                    _DAT_NUM_01 = New CLS_Doc_Num03
                                                    _DAT_NUM_01.Coord_X = INDEX_COL
                                                    _DAT_NUM_01.Coord_Y = INDEX_ROW
                                                    _DAT_NUM_01.Cve_Doc = Id_Plan
                                                    _DAT_NUM_01.Dato_Num = col_conf.Nom_Col
                                                    _DAT_NUM_01.Idx_Tab = ix_col * 4
                                                    ' The letter comes from CLS_Doc_Num03.GetLetter for
                                                    ' the field's position in the full list, not its
                                                    ' position among included fields.
                                                    _DAT_NUM_01.Letra = CLS_Doc_Num03.GetLetter(ix_col)
                                                    _DAT_NUM_01.Nom_Col = col_conf.Org_Col
                                                    _DAT_NUM_01.Nombre = col_conf.Org_Col
                                                    _DAT_NUM_01.Plantilla = Id_Plan
                                                    _DAT_NUM_01.Tipo_Sec = "E"c
                                                    keysColSTATEMENT.AppendLine(_DAT_NUM_01.GetInsertScript)
                                            End Select

                                            INDEX_ROW = INDEX_ROW + 20
                                            If INDEX_ROW >= 300 Then
                                                INDEX_COL = INDEX_COL + 300
                                                INDEX_ROW = 5
                                            End If
                                        End If

                                        col_conf = Nothing

                                    Next

                                    ' All the collected insert scripts run as one batch. A result
                                    ' of zero affected rows stops the sequence, leaving iResult at
                                    ' -1, so the book and template inserts are rolled back too.
                                    Using cmdKeys As New SqlCommand(keysColSTATEMENT.ToString, cn, trn)

                                        If cmdKeys.ExecuteNonQuery > 0 Then
                                            keysColSTATEMENT = New System.Text.StringBuilder

                                            ' permission for create schema tables.
                                            keysColSTATEMENT.Append(GET_SPECIFICATION_TEMPLATE_ACCESS_TABLE_INSERTION())
                                            ' The permission template's placeholders are replaced
                                            ' by text substitution. The new book id and template
                                            ' id are converted to strings, and @Cve_Gru receives a
                                            ' fixed descriptive text.
                                            keysColSTATEMENT.Replace("@Cve_Bloq", Id_Bloq)
                                            keysColSTATEMENT.Replace("@Cve_Doc", Id_Plan)
                                            keysColSTATEMENT.Replace("@Cve_Gru", "Searching Documents Methodology.")

                                            Using cmdAccesoLibro As New SqlCommand(keysColSTATEMENT.ToString, cn, trn)
                                                ' The second access script runs only if the first
                                                ' one reported at least one affected row.
                                                If cmdAccesoLibro.ExecuteNonQuery > 0 Then

                                                    keysColSTATEMENT = New System.Text.StringBuilder

                                                    ' permission for create schema tables.
                                                    keysColSTATEMENT.Append(GET_SPECIFICATION_BOOK_ACCESS_TABLE_INSERTION())
                                                    keysColSTATEMENT.Replace("@Cve_Bloq", Id_Bloq)
                                                    keysColSTATEMENT.Replace("@Cve_Doc", Id_Plan)
                                                    keysColSTATEMENT.Replace("@Cve_Gru", "Searching Book Methodology.")

                                                    Using cmdAccesoLibro02 As New SqlCommand(keysColSTATEMENT.ToString, cn, trn)
                                                        ' The affected-row count of this last script decides
                                                        ' the outcome: zero or more commits the whole
                                                        ' transaction.
                                                        iResult = cmdAccesoLibro02.ExecuteNonQuery
                                                    End Using

                                                End If
                                            End Using

                                        End If
                                    End Using
                                End Using
                            End If
                        End Using
                    Finally
                        ' This Finally block also runs when an exception escapes the inner block.
                        ' iResult is then still -1, so the work is rolled back before the outer
                        ' Catch rethrows.
                        If iResult >= 0 Then
                            trn.Commit()

                        Else
                            trn.Rollback()
                            Id_Plan = -1

                        End If

                        If Not cn Is Nothing Then
                            cn.Close()
                        End If
                    End Try
                End Using
                ' After a rollback, this is -1. After a commit, it is the template identity
                ' obtained at the start.
                Return Id_Plan

            Catch ex As Exception

                ' The original exception is reduced to its message inside a new plain Exception.
                ' Its type and stack trace are not carried to the caller.
                Dim ErrMsg As String = "Error en creacionde libro virtual.  Detalle: " & ex.Message
                Console.WriteLine(ErrMsg)

                Throw New Exception(ErrMsg)
            End Try
        End Function

        ''' <summary>
        ''' Obtiene tabla de ayuda con el listado de libros.
        ''' </summary>
        Public Function GetSimpleHelpTable() As DataTable

            ' Lists every row of CONF_CTL_BLOQUE. BLOQID is renamed to Id_Bloq and BLOQDS to
            ' NOMBRE, the column names a help list binds to.
            Dim strSQL As String = "SELECT BLOQID AS Id_Bloq, BLOQDS AS NOMBRE FROM CONF_CTL_BLOQUE"
            Try
                Return ExecuteDatatable(strSQL, CONFIG.SystemConnectionString)

            Catch ex As Exception
                Dim ErrMsg As String
                ' The failure text is placed directly after the fixed sentence with no separator.
                ' It is then printed and rethrown.
                ErrMsg = String.Format("No fue posible crear tabla de ayuda listado de libros.{0}", ex.Message)
                Console.WriteLine(ErrMsg)
                Throw New Exception(ErrMsg)
            End Try
        End Function


        Public Shared Function UpdateBookVirtual(ByVal BookId As Integer, ByVal Folio As Integer, ByVal storedProcedureName As String) As Integer

            '
            '   Inicializacion de conexion para actualizacion de libros virtuales.
            '

            Dim cn As SqlConnection = Nothing
            Dim updatedFileCnt As Integer
            Dim sqlCmd As SqlCommand = Nothing

            Try

                ' enlist=false keeps this connection out of any ambient System.Transactions
                ' transaction. Max Pool Size limits the pool for this exact connection string to
                ' 100 connections.
                cn = New SqlConnection(CONFIG.SystemConnectionString & ";enlist=false;Max Pool Size=100")

                cn.Open()
                sqlCmd = New SqlCommand
                sqlCmd.Connection = cn

                Dim currentTimeOut As Integer = sqlCmd.Connection.ConnectionTimeout
                ' CommandTimeout is in seconds, so 9999 allows a single call to run for about two
                ' and three-quarter hours before the client gives up.
                sqlCmd.CommandTimeout = 9999

                sqlCmd.CommandText = storedProcedureName
                sqlCmd.CommandType = CommandType.StoredProcedure
                sqlCmd.Parameters.AddWithValue("@BookId", BookId)
                sqlCmd.Parameters.AddWithValue("@Folio", Folio)
                sqlCmd.ExecuteNonQuery()

                ' The count is set to 0 rather than taken from ExecuteNonQuery. A successful call
                ' therefore always reports 0, whatever the procedure changed.
                updatedFileCnt = 0

            Catch ex As Exception
                MessageBox.Show("Error en actualizacion de libros de archivos externos." & ex.Message)

                updatedFileCnt = -1

            Finally
                cn.Close()
                sqlCmd.Dispose()
                cn.Dispose()

            End Try

            Return updatedFileCnt

        End Function

        ''' <summary>
        ''' Synchronises the book's header table with an external Excel, Access or DBF file. The
        ''' file and sheet or table come from the first key column. After validating the file and
        ''' loading the book, the method reads the source rows and all current header rows. It
        ''' matches each source row to a header row by its key values. A match produces an UPDATE;
        ''' no match produces an INSERT. Further text is then added for header rows that were never
        ''' matched. All statements go into one string, executed at the end. The method returns 0
        ''' after execution and -1 on validation failure or any exception.
        ''' </summary>
        Public Shared Function UpdateFileVirtualBook(ByVal BookId As Integer, ByVal Folio As Integer,
                                        ByVal keyCols() As CLS_Conf_TransfVirtual,
                                        ByVal ColConf As CLS_FILE_VIRTUAL_CNF_DATA) As Integer

            Dim ErrMsg As String = String.Empty
            Dim detailRelations As DataTable

            Dim DbfFields As String = String.Empty
            Dim WhereUpdate As String

            Dim VirtualBook As CLS_BookVirtual

            Dim Viejos As Integer = 0
            Dim Id_existente As Integer
            Dim FileSize As Long

            Dim Colname As String()
            Dim HeaderColName As String()

            Dim Defined_Book As String
            Dim Book_File As String
            Dim Hojas As SpreadsheetGear.ISheets
            Dim hojaExiste As Boolean = False
            Dim elemento As Integer

            Dim TableRelation As String
            Dim TableRelationKey As String

            ' The matched-id list starts with a single placeholder element of 0. PosReturned_Blank
            ' appends after it, and Returned_Blank starts its search at index 1.
            Dim Id_Col(0) As Integer

            Try

                ' Only the first key column's file name and sheet name are used, whatever other
                ' key columns specify.
                Book_File = keyCols(0).FileName
                Defined_Book = keyCols(0).WorkSheet
                If Not CLS_EXCEL_SUPPORT_DATA.ValidaArchivoExista(Book_File, FileSize) Then
                    Return -1
                End If

                ' The file must pass either the Excel-or-DBF check or the Access check. Otherwise
                ' the method returns -1 before anything is read.
                If Not CLS_EXCEL_SUPPORT_DATA.isValidExcelOrDbfFile(Book_File) AndAlso
                    Not LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.DataAccess.MSAccess.IsValidMSAccessFile(Book_File) Then
                    Return -1
                End If

                ' Constructing the book here throws for an unknown id or for missing key columns.
                ' The Catch at the end turns that into -1.
                VirtualBook = New CLS_BookVirtual(BookId)

                Dim TblVirLibro As DataTable
                ' The extension is compared in upper case. .XLS goes to the workbook reader and
                ' .MDB to Access. Every other extension that passed validation is read as a DBF
                ' from the same directory.
                Dim extImp As String = UCase(IO.Path.GetExtension(Book_File))

                '
                '   Determina si se trabaja con EXCEL, ACCESS o DBF's para carga de libro virtual.
                '
                If extImp = ".XLS" Then
                    Dim WorkBook As SpreadsheetGear.IWorkbook = SpreadsheetGear.Factory.GetWorkbook(Book_File)
                    Hojas = WorkBook.Sheets
                    Dim hojaElemento As String
                    Dim MisDatos As DataSet = WorkBook.GetDataSet(CType(7, SpreadsheetGear.Data.GetDataFlags))
                    ' Sheets are scanned in order for a name equal, case-sensitively, to the
                    ' trimmed sheet name. The matching table is then taken from the DataSet at the
                    ' same position. This relies on GetDataSet producing its tables in sheet
                    ' order.
                    For elemento = 1 To Hojas.Count
                        hojaElemento = Hojas.Item(elemento - 1).Name.Trim
                        If Defined_Book = hojaElemento Then
                            hojaExiste = True
                            Exit For
                        End If
                    Next

                    ' If no sheet name matched, the method returns -1 without touching the
                    ' database.
                    If hojaExiste Then
                        TblVirLibro = MisDatos.Tables(elemento - 1)
                    Else
                        Return -1
                    End If

                ElseIf extImp = ".MDB" Then

                    ' The Access query reads the whole table named by the sheet setting. The
                    ' password passed to the connection string is trimmed and upper-cased first.
                    ErrMsg = "SELECT * FROM " & Defined_Book
                    Dim accessConnectionString As String = MSAccess.AccessConnectionString(Book_File, keyCols(0).UPassword.Trim.ToUpper)
                    Dim strSQL As String = ErrMsg
                    Dim ReturedRows As Integer = 0
                    Dim ErrorNumber As Integer = 0
                    TblVirLibro = MSAccess.ExecuteDataTable(accessConnectionString, strSQL, ReturedRows, ErrorNumber)

                Else
                    ' The DBF reader gets the file name without its extension and the directory
                    ' separately.
                    Dim fName As String = IO.Path.GetFileNameWithoutExtension(Book_File)
                    Dim dirName As String = IO.Path.GetDirectoryName(Book_File)

                    TblVirLibro = CLS_EXCEL_SUPPORT_DATA.QueryDBF(fName, dirName)

                End If

                ErrMsg = "SELECT * FROM " & VirtualBook.Book.HeaderTableName & " T "
                ' All header rows are loaded once, before the row loop. The same snapshot serves
                ' both for matching source rows and for the pass over unmatched header rows.
                detailRelations = ExecuteDatatable(ErrMsg, CONFIG.SystemConnectionString)
                Dim llaveName As Integer = 0

                ' For each key column, its name is stored, and so is the ColumnCode of the
                ' configured column with the same name. If several names match, the last one wins.
                ' For example, key Folio with configured names Folio and Fecha and codes 3 and 4
                ' stores 3. Key values are then read from position 3 of each source row.
                ReDim Colname(keyCols.Length - 1)
                ReDim HeaderColName(keyCols.Length - 1)
                For llaveName = 1 To keyCols.Length
                    Dim init As Integer = 0
                    Dim Nom_Col_llaves As String = keyCols(llaveName - 1).UKeyCol
                    Colname(llaveName - 1) = Nom_Col_llaves
                    For init = 1 To ColConf.ColumnName.Length
                        If Nom_Col_llaves = ColConf.ColumnName(init - 1) Then
                            HeaderColName(llaveName - 1) = ColConf.ColumnCode(init - 1)
                        End If
                    Next
                Next

                ' Builds a bracketed list of every column whose IncludeColumn flag is Y, in
                ' configuration order. The trailing comma is kept, because the insert prefix
                ' continues straight after it.
                For ix_col As Integer = 1 To ColConf.ColumnName.Length

                    If ColConf.IncludeColumn(ix_col - 1) = "Y" Then
                        Dim cellType As String = ColConf.ColumnType(ix_col - 1)

                        Select Case cellType
                            Case "NUMERO", "FOLIO", "FECHA", "NUMERICO"
                        End Select
                        DbfFields = DbfFields & "[" & ColConf.ColumnName(ix_col - 1) & "],"
                    End If

                Next

                ' The insert prefix is built once from the included column list, the book id and
                ' the user initials. Each new row's value list is appended to it inside the loop.
                TableRelation = "INSERT INTO " & VirtualBook.Book.HeaderTableName & "(" & DbfFields & "[Cau]='" & VirtualBook.Book.Id & "',[Aud]='" & gUsuario.Iniciales & "',getdate()"

                TableRelationKey = "UPDATE " & VirtualBook.Book.HeaderTableName & " SET " & gUsuario.Iniciales & ""

                ErrMsg = ""

                ' Each source row's key values are read by configured position and trimmed.
                ' ExisteReg then decides between the update text and the insert text. The existing
                ' row's Idf_AR value is used in the WHERE clause of the update.
                For fila = 1 To TblVirLibro.Rows.Count

                    Dim ix As Integer = 0
                    Dim ValorCol(HeaderColName.Length - 1) As String
                    For ix = 1 To HeaderColName.Length
                        ValorCol(ix - 1) = TblVirLibro.Rows(fila - 1)(CInt(HeaderColName(ix - 1))).ToString.Trim
                    Next

                    'Determina si se trabaja UPDATE o INSERT statement.
                    If ExisteReg(Colname, ValorCol, detailRelations, Id_existente) Then
                        WhereUpdate = ExecuteUpdateQuery(TblVirLibro.Rows(fila - 1), ColConf)
                        ErrMsg = ErrMsg & TableRelationKey & WhereUpdate & " WHERE T.Folio = " & Id_existente & ";" & vbNewLine
                        ' Records the matched header id so that the later pass over header rows
                        ' can tell matched rows from unmatched ones.
                        PosReturned_Blank(Id_existente, Id_Col)
                    Else
                        WhereUpdate = ExecuteInsertQuery(TblVirLibro.Rows(fila - 1), ColConf)
                        ErrMsg = ErrMsg & TableRelation & WhereUpdate & ";" & vbNewLine
                        ' Counts inserted rows. That count is written into the closing statement
                        ' below.
                        Viejos = Viejos + 1
                    End If

                Next

                ' Walks every header row from the snapshot. For each Idf_AR not recorded as
                ' matched, it appends text that ends with WHERE T.Folio equal to that id.
                For linea = 1 To detailRelations.Rows.Count

                    If Not Returned_Blank(detailRelations.Rows(linea - 1).Item("Idf_AR"), Id_Col) Then

                        ErrMsg &= "" & VirtualBook.Book.HeaderTableName & " WHERE T.Folio = " & detailRelations.Rows(linea - 1).Item("Idf_AR") & "','" & vbNewLine

                    End If

                Next

                ' Closing statements are appended after the per-row text, including the count of
                ' inserted rows and the book id.
                ErrMsg = ErrMsg & "UPDATE " & VirtualBook.Book.HeaderTableName & " SET Cau=1 WHERE Cau NOT LIKE "

                ErrMsg = ErrMsg & "" & Viejos & " SET [Cau] ='" & VirtualBook.Book.Id & ";" & vbNewLine

                ErrMsg = ErrMsg & "GO" & vbNewLine

                ' Everything built above is sent as one ExecuteNonQuery call on the system
                ' connection. Its affected-row count is ignored, and reaching the next line
                ' returns 0.
                ExecuteNonQuery(ErrMsg, CONFIG.SystemConnectionString)

                Return 0
            Catch ex As Exception
                Return -1
            End Try

        End Function

        ''' <summary>
        ''' Grows the array by one element, keeping its contents, and stores the id in the new last
        ''' slot. For example, {0} becomes {0,12}, and then {0,12,40} after id 40. Any error is only
        ''' printed.
        ''' </summary>
        Private Shared Sub PosReturned_Blank(ByVal IDF_AR As Integer, ByRef ReturedArray() As Integer)
            Try
                ReDim Preserve ReturedArray(ReturedArray.Length)
                ReturedArray(ReturedArray.Length - 1) = IDF_AR
            Catch ex As Exception
                Console.WriteLine("Error al instanciar PosReturned_Blank: ", "")
            End Try

        End Sub

        ''' <summary>
        ''' Linear search from index 1, skipping the placeholder at index 0. The cost grows with the
        ''' number of matched rows, once per header row. An exception prints the index and array
        ''' length, and the function returns the default False.
        ''' </summary>
        Private Shared Function Returned_Blank(ByVal IDF_AR As Integer, ByVal ReturedArray() As Integer) As Boolean
            Dim Fila As Integer
            Try

                For Fila = 1 To ReturedArray.Length - 1
                    If IDF_AR = ReturedArray(Fila) Then
                        Return True
                    End If
                Next
                Return False
            Catch ex As Exception
                Console.WriteLine("Error al instanciar PosReturned_Blank: " & Fila & "" & ReturedArray.Length)

            End Try

        End Function

#End Region '"Metodos publico"

#Region "Metodos privados"

        ''' <summary>
        ''' Builds a DataTable filter that always starts with ([Aux01]='DO') and adds one equality
        ''' per key column. Quotes in the values are doubled, so key Folio with value A'1 gives
        ''' ([Aux01]='DO') and (Folio='A''1'). Id_Cols is reset to 0 first, then set to the first
        ''' matching row's Idf_AR. Any error, such as a missing column, returns False, which sends
        ''' the row to the insert path.
        ''' </summary>
        Private Shared Function ExisteReg(ByVal campo As String(), ByVal valores As String(), ByVal Table As Data.DataTable, ByRef Id_Cols As Integer) As Boolean
            Dim whereexiste As String = String.Empty
            Dim Filas() As Data.DataRow
            Dim i As Integer
            Try
                Id_Cols = 0
                whereexiste = "([Aux01]='DO')"

                For i = 1 To campo.Length
                    whereexiste = whereexiste & " and (" & campo(i - 1).Trim & "='" & valores(i - 1).Trim.Replace("'", "''") & "')"
                Next

                Filas = Table.Select(whereexiste)

                If Filas.Length = 0 Then
                    Return False
                End If

                Id_Cols = Filas(0)("Idf_AR")

                Return True

            Catch ex As Exception
                Return False
            End Try

        End Function

#Region "Actualizacion/Insert de libro virtual"
        ''' <summary>
        ''' Produces the value list for one INSERT, walking the configured columns in order. Each
        ''' value is read from the source row at the same position, so the source column order must
        ''' match the configuration. Only included columns of types NUMERO, FOLIO, FECHA and
        ''' NUMERICO add text. Any exception is printed, and the function returns an empty string.
        ''' </summary>
        Private Shared Function ExecuteInsertQuery(ByVal s_Row As DataRow,
                                                   ByVal Cols_Cnf As CLS_FILE_VIRTUAL_CNF_DATA) As String

            Dim whereexiste As String = String.Empty
            Dim fila As Integer
            Dim SqlFecha As String
            Dim c_Fecha As Boolean
            Dim pos1 As Integer
            Dim tipo As String
            Dim pos2 As Integer
            Dim Dat_Num As String
            Dim esta_fecha As Date
            Dim SqlMM As String
            Dim SqlYYYY As String
            Dim SqlDD As String

            Try
                For fila = 1 To Cols_Cnf.ColumnName.Length

                    If Cols_Cnf.IncludeColumn(fila - 1) = "Y" Then
                        tipo = Cols_Cnf.ColumnType(fila - 1)

                        If tipo = "NUMERO" Then
                            ' NUMERO and FOLIO values are escaped with sqlEscape and wrapped in
                            ' single quotes. A DBNull cell becomes NULL followed by a comma.
                            If Not IsDBNull(s_Row(fila - 1)) Then
                                whereexiste = whereexiste & " '" & CLS_EXCEL_SUPPORT_DATA.sqlEscape(s_Row(fila - 1)) & "'"
                            Else
                                whereexiste = whereexiste & " NULL, "
                            End If
                        End If

                        If tipo = "FOLIO" Then
                            If Not IsDBNull(s_Row(fila - 1)) Then
                                whereexiste = whereexiste & " '" & CLS_EXCEL_SUPPORT_DATA.sqlEscape(s_Row(fila - 1)) & "'"
                            Else
                                whereexiste = whereexiste & " NULL, "
                            End If
                        End If

                        ' A date cell is first turned into yyyy-MM-dd text when IsDate accepts it;
                        ' otherwise the escaped raw text is used. That text is then split at its
                        ' first two hyphens, checked part by part, and rebuilt as a DateTime. For
                        ' a 10-character yyyy-MM-dd value, pos1 is 5 and pos2 is 8, giving the
                        ' year from characters 1 to 4, the month from 6 to 7 and the day from 9 to
                        ' 10.
                        If tipo = "FECHA" Then
                            c_Fecha = False
                            If Not IsDBNull(s_Row(fila - 1)) Then
                                If IsDate(s_Row(fila - 1)) Then
                                    SqlFecha = Format(s_Row(fila - 1), "yyyy-MM-dd")
                                Else
                                    SqlFecha = CLS_EXCEL_SUPPORT_DATA.sqlEscape(s_Row(fila - 1))
                                End If
                            Else
                                SqlFecha = String.Empty
                            End If

                            If SqlFecha.Length > 0 Then

                                pos1 = InStr(SqlFecha, "-", CompareMethod.Binary)
                                ' Text with no hyphen, or with only one, is marked invalid and
                                ' written as NULL.
                                If pos1 <= 0 Then
                                    c_Fecha = True
                                Else
                                    SqlYYYY = SqlFecha.Substring(0, pos1 - 1)
                                    pos2 = InStr(pos1 + 1, SqlFecha, "-", CompareMethod.Binary)
                                    If pos2 <= 0 Then
                                        c_Fecha = True
                                    Else
                                        SqlMM = SqlFecha.Substring(pos1, pos2 - pos1 - 1)
                                        SqlDD = SqlFecha.Substring(pos2)
                                        If Not IsNumeric(SqlDD) Then
                                            c_Fecha = True
                                        End If

                                        If Not IsNumeric(SqlYYYY) Then
                                            c_Fecha = True
                                        End If
                                        If Not IsNumeric(SqlMM) Then
                                            c_Fecha = True
                                        End If

                                        ' Out-of-range parts, such as month 13 or day 31 in a
                                        ' 30-day month, make the DateTime constructor throw. The
                                        ' Catch turns that into NULL instead of an error.
                                        Try
                                            esta_fecha = New System.DateTime(CInt(SqlYYYY), CInt(SqlMM), CInt(SqlDD))
                                        Catch
                                            c_Fecha = True
                                        End Try
                                        If IsNothing(esta_fecha) Then
                                            c_Fecha = True
                                        End If

                                    End If

                                End If

                                If Not c_Fecha Then
                                    whereexiste = whereexiste & " '" & Format(esta_fecha, "yyyy-MM-dd") & "'"
                                Else
                                    whereexiste = whereexiste & " NULL, "
                                End If

                            Else
                                whereexiste = whereexiste & " NULL, "

                            End If
                        End If

                        If tipo = "NUMERICO" Then
                            If Not IsDBNull(s_Row(fila - 1)) Then
                                Dat_Num = CLS_EXCEL_SUPPORT_DATA.sqlEscape(s_Row(fila - 1))
                            Else
                                Dat_Num = String.Empty
                            End If

                            ' NUMERICO values must pass IsNumeric after escaping. They are then
                            ' written as a Double preceded by a comma. The string conversion of
                            ' the Double follows the current culture's number format.
                            If IsNumeric(Dat_Num) Then
                                Dim valor As Double = CDbl(Dat_Num)
                                whereexiste &= "," & valor
                            Else
                                whereexiste = whereexiste & " NULL, "
                            End If
                        End If

                    End If

                Next

                Return whereexiste

            Catch ex As Exception
                Console.WriteLine("Error al definir ExisteRed :" & ex.Message & ex.StackTrace)
                Return String.Empty
            End Try
        End Function

        ''' <summary>
        ''' Produces the SET list for one UPDATE as name=value pairs. Only the first pair has no
        ''' leading comma. For example, included Folio of type FOLIO with A1 and Monto of type
        ''' NUMERICO with 3.5 give Folio='A1',Monto=3.5. Values are read by the same positional rule
        ''' and typed the same way as in ExecuteInsertQuery. This function has no Try, so its
        ''' exceptions reach UpdateFileVirtualBook's Catch and the result becomes -1.
        ''' </summary>
        Private Shared Function ExecuteUpdateQuery(ByVal s_Row As DataRow,
                                                   ByVal Cols_Cnf As CLS_FILE_VIRTUAL_CNF_DATA) As String

            Dim whereexiste As String = String.Empty
            Dim fila As Integer
            Dim SqlFecha As String
            Dim c_Fecha As Boolean
            Dim pos1 As Integer
            Dim tipo As String
            Dim pos2 As Integer
            Dim Dat_Num As String
            Dim I_Tipo_Dato As Boolean = True
            Dim esta_fecha As Date

            Dim SqlMM As String
            Dim SqlYYYY As String
            Dim SqlDD As String

            For fila = 1 To Cols_Cnf.ColumnName.Length

                If Cols_Cnf.IncludeColumn(fila - 1) = "Y" Then

                    ' The flag is cleared at the first included column, so commas are written only
                    ' between pairs. An included column of any other type still writes its name
                    ' and equals sign, with no value after it.
                    If I_Tipo_Dato Then
                        I_Tipo_Dato = False
                    Else
                        whereexiste = whereexiste & ","
                    End If

                    whereexiste = whereexiste & Cols_Cnf.ColumnName(fila - 1) & "="

                    tipo = Cols_Cnf.ColumnType(fila - 1)

                    If tipo = "NUMERO" Then
                        If Not IsDBNull(s_Row(fila - 1)) Then
                            whereexiste = whereexiste & "'" & CLS_EXCEL_SUPPORT_DATA.sqlEscape(s_Row(fila - 1)) & "'"
                        Else
                            whereexiste = whereexiste & " NULL "
                        End If
                    End If

                    If tipo = "FOLIO" Then
                        If Not IsDBNull(s_Row(fila - 1)) Then
                            whereexiste = whereexiste & "'" & CLS_EXCEL_SUPPORT_DATA.sqlEscape(s_Row(fila - 1)) & "'"
                        Else
                            whereexiste = whereexiste & " NULL "
                        End If
                    End If

                    ' Date handling repeats the insert version's split-and-rebuild check. Invalid
                    ' or empty dates write NULL instead of a quoted yyyy-MM-dd value.
                    If tipo = "FECHA" Then
                        c_Fecha = False
                        If Not IsDBNull(s_Row(fila - 1)) Then
                            If IsDate(s_Row(fila - 1)) Then
                                SqlFecha = Format(s_Row(fila - 1), "yyyy-MM-dd")
                            Else
                                SqlFecha = CLS_EXCEL_SUPPORT_DATA.sqlEscape(s_Row(fila - 1))
                            End If
                        Else
                            SqlFecha = String.Empty
                        End If

                        If SqlFecha.Length > 0 Then

                            pos1 = InStr(SqlFecha, "-", CompareMethod.Binary)
                            If pos1 <= 0 Then
                                c_Fecha = True
                            Else
                                SqlYYYY = SqlFecha.Substring(0, pos1 - 1)
                                pos2 = InStr(pos1 + 1, SqlFecha, "-", CompareMethod.Binary)
                                If pos2 <= 0 Then
                                    c_Fecha = True
                                Else
                                    SqlMM = SqlFecha.Substring(pos1, pos2 - pos1 - 1)
                                    SqlDD = SqlFecha.Substring(pos2)
                                    If Not IsNumeric(SqlDD) Then
                                        c_Fecha = True
                                    End If

                                    If Not IsNumeric(SqlYYYY) Then
                                        c_Fecha = True
                                    End If
                                    If Not IsNumeric(SqlMM) Then
                                        c_Fecha = True
                                    End If

                                    Try
                                        esta_fecha = New System.DateTime(CInt(SqlYYYY), CInt(SqlMM), CInt(SqlDD))
                                    Catch
                                        c_Fecha = True
                                    End Try
                                    If IsNothing(esta_fecha) Then
                                        c_Fecha = True
                                    End If

                                End If

                            End If

                            If Not c_Fecha Then
                                whereexiste = whereexiste & "'" & Format(esta_fecha, "yyyy-MM-dd") & "'"
                            Else
                                whereexiste = whereexiste & " NULL "
                            End If

                        Else
                            whereexiste = whereexiste & " NULL "

                        End If
                    End If

                    If tipo = "NUMERICO" Then
                        If Not IsDBNull(s_Row(fila - 1)) Then
                            Dat_Num = CLS_EXCEL_SUPPORT_DATA.sqlEscape(s_Row(fila - 1))
                        Else
                            Dat_Num = String.Empty
                        End If

                        ' A numeric value is appended as a Double with no quotes. Text that is not
                        ' numeric, or a DBNull cell, becomes NULL.
                        If IsNumeric(Dat_Num) Then
                            Dim valor As Double = CDbl(Dat_Num)
                            whereexiste = whereexiste & valor
                        Else
                            whereexiste = whereexiste & " NULL "
                        End If
                    End If

                End If

            Next

            Return whereexiste

        End Function

#End Region '"Actualizacion/Insert de libro virtual"

#End Region '"Metodos privados"

    End Class
End Namespace
