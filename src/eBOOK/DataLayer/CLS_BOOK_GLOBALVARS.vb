' Maps one record of a book variable (Id, BOOK_Id, Book_Field) to an object and reads and writes
' it through the SqlHelper data-access calls, using the connection string in [GLOBAL].CONFIG.
' Insert and Delete first run a lookup query and need two non-empty values from its first row
' before they build their statement. The Id constructor loads a row through loadByID, and loadByID
' resolves its table with getTableName on every call. findBy filters on the properties that differ
' from a fresh instance, then builds one object per match through the Id constructor. Failures
' return -1, Nothing or an empty string; no exception is passed on to the caller.
Option Strict On


Imports System.ComponentModel
Imports System.Windows.Forms
Imports LORVAVEX.PROCNASA


Namespace eBOOK.DataLayer

    Public Class CLS_BOOK_GLOBALVARS

        Public Const bookName_ As String = "Book_GlobalVars_Sist"

        Private _Id As Integer
        Private _BOOK_Id As Integer
        ''' <summary>
        ''' Starts as an empty string, not Nothing, so findBy can compare against a fresh instance
        ''' and treat an empty value as "no filter".
        ''' </summary>
        Private _Book_Field As String = String.Empty

        ''' <summary>
        ''' Leaves Id and BOOK_Id at 0 and Book_Field empty; findBy uses these defaults as its
        ''' "unset" markers, so a search can never filter on Id 0 or BOOK_Id 0.
        ''' </summary>
        Sub New()

        End Sub

        ''' <summary>
        ''' If no row is found or an error occurs, loadByID shows a message box and the object keeps
        ''' its defaults. The constructor returns normally in both cases, so callers must check Id
        ''' themselves.
        ''' </summary>
        Sub New(id As Integer)
            loadByID(id)
        End Sub

#Region "Atributos"

        ''' <summary>
        ''' These attributes affect only designers and data binding. ReadOnly(True) does not stop
        ''' code from calling the setter, and findBy and Delete rely on that.
        ''' </summary>
        <Browsable(False), [ReadOnly](True), Bindable(False)>
        <CategoryAttribute("Datos"), DesignOnly(False)>
        <DescriptionAttribute("Indicates the Id of the variable.")>
        Public Property Id() As Integer
            Get
                Return _Id
            End Get
            Set(ByVal value As Integer)
                _Id = value
            End Set
        End Property

        <Browsable(False), [ReadOnly](True), Bindable(False)>
        <CategoryAttribute("Datos"), DesignOnly(False)>
        <DescriptionAttribute("Indicates the book where the variable is located.")>
        Public Property BOOK_Id() As Integer
            Get
                Return _BOOK_Id
            End Get
            Set(ByVal value As Integer)
                _BOOK_Id = value
            End Set
        End Property


        <Browsable(False), [ReadOnly](True), Bindable(False)>
        <CategoryAttribute("Datos"), DesignOnly(False)>
        <DescriptionAttribute("Indicates the name of the variable.")>
        Public Property Book_Field() As String
            Get
                Return _Book_Field
            End Get
            Set(ByVal value As String)
                _Book_Field = value
            End Set
        End Property
#End Region

#Region "Insert"
        ''' <summary>
        ''' Needs a non-blank connection string and a lookup row whose two values are both
        ''' non-empty. The first value and the user's initials are spliced into the statement.
        ''' BOOK_Id goes in as a number, and Book_Field is cut to its first 50 characters and
        ''' escaped. A 60-character Book_Field, for example, is stored as characters 1 to 50. The
        ''' scalar result is returned as Integer, and every guard or error path returns -1.
        ''' </summary>
        Public Function insert() As Integer
            Dim temp_VARCHAR4K As String = String.Empty
            Dim temp_VARCHAR50 As String = String.Empty
            Dim temp_VARCHAR10 As String = String.Empty
            Try
                If [GLOBAL].CONFIG IsNot Nothing AndAlso [GLOBAL].CONFIG.SystemConnectionString.Trim <> String.Empty Then
                    ' validacion de campos clave 
                    Dim sql As String = ag.ec(1335865358)
                    Dim tblTemp As DataTable = LORVAVEX.PROCNASA.DataAccess.SqlHelper.ExecuteDatatable(sql, [GLOBAL].CONFIG.SystemConnectionString)
                    If tblTemp IsNot Nothing AndAlso tblTemp.Rows.Count > 0 Then
                        temp_VARCHAR4K = tblTemp.Rows(0).Item(ag.ec(1335865562)).ToString().Trim
                        temp_VARCHAR50 = tblTemp.Rows(0).Item(ag.ec(1335865548)).ToString().Trim
                        ' Initials are read only when a user with a non-blank Login exists;
                        ' otherwise the statement receives an empty string in that position.
                        If [GLOBAL].gUsuario IsNot Nothing AndAlso [GLOBAL].gUsuario.Login.Trim <> String.Empty Then
                            temp_VARCHAR10 = [GLOBAL].gUsuario.Iniciales
                        End If
                        ' temp_VARCHAR50 is never put into the statement; it only has to be
                        ' non-blank for the insert to go ahead.
                        If temp_VARCHAR4K.Trim <> String.Empty AndAlso temp_VARCHAR50.Trim <> String.Empty Then
                            sql = ag.ec(1335866174)
                            sql &= ag.ec(1335866363) & temp_VARCHAR4K & ag.ec(1335866344) & temp_VARCHAR10 & ag.ec(1335872544) & _BOOK_Id & ag.ec(1335872554) & sqlEscape(Mid(_Book_Field, 1, 50)) & ag.ec(1335865980)
                            sql &= ag.ec(1335865935)
                            sql &= ag.ec(1335866109)
                            ' The outer fragments wrap the whole statement, so ExecuteScalar
                            ' returns a value produced by the full composed statement.
                            sql = ag.ec(1335866082) & sql & ag.ec(1335866062)
                            Return CType(LORVAVEX.PROCNASA.DataAccess.SqlHelper.ExecuteScalar(sql, [GLOBAL].CONFIG.SystemConnectionString), Integer)
                        Else
                            Console.WriteLine(ag.ec(1335866683))
                            Return -1
                        End If
                    Else
                        Console.WriteLine(ag.ec(1335866683))
                        Return -1
                    End If
                Else
                    Console.WriteLine(ag.ec(1335866625))
                    Return -1
                End If
            Catch ex As Exception
                ' Catches errors from both queries and from the Integer conversion, and returns
                ' the same -1 as the guard failures, so callers cannot tell the causes apart.
                Console.WriteLine(ag.ec(1335866700) & ex.TargetSite.Name & ag.ec(1335826588) & ex.Message, ag.ec(1335846782), MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return -1
            End Try
        End Function

#End Region

#Region "Delete"

        ''' <summary>
        ''' Uses the same connection and lookup guards as insert, then runs one statement built from
        ''' the first lookup value and _Id. Id must be loaded or assigned first; with the default,
        ''' the statement is built with 0. Returns the scalar as Integer, or -1.
        ''' </summary>
        Public Function Delete() As Integer
            Dim sql As String = String.Empty
            Dim tblTemp As DataTable
            Dim temp_VARCHAR4K As String = String.Empty
            Dim temp_VARCHAR50 As String = String.Empty
            Dim temp_VARCHAR10 As String = String.Empty
            Try
                If [GLOBAL].CONFIG IsNot Nothing AndAlso [GLOBAL].CONFIG.SystemConnectionString.Trim <> String.Empty Then
                    ' validacion de campos clave 
                    sql = ag.ec(1335865358)
                    tblTemp = LORVAVEX.PROCNASA.DataAccess.SqlHelper.ExecuteDatatable(sql, [GLOBAL].CONFIG.SystemConnectionString)
                    If tblTemp IsNot Nothing AndAlso tblTemp.Rows.Count > 0 Then
                        temp_VARCHAR4K = tblTemp.Rows(0).Item(ag.ec(1335865562)).ToString().Trim
                        temp_VARCHAR50 = tblTemp.Rows(0).Item(ag.ec(1335865548)).ToString().Trim
                        If [GLOBAL].gUsuario IsNot Nothing AndAlso [GLOBAL].gUsuario.Login.Trim <> String.Empty Then
                            temp_VARCHAR10 = [GLOBAL].gUsuario.Iniciales
                        End If
                        If temp_VARCHAR4K.Trim <> String.Empty AndAlso temp_VARCHAR50.Trim <> String.Empty Then
                            Return CType(LORVAVEX.PROCNASA.DataAccess.SqlHelper.ExecuteScalar(ag.ec(1335866774) & temp_VARCHAR4K & ag.ec(1335866760) & _Id, [GLOBAL].CONFIG.SystemConnectionString), Integer)
                        Else
                            Console.WriteLine(ag.ec(1335866683))
                            Return -1
                        End If
                    Else
                        Console.WriteLine(ag.ec(1335866683))
                        Return -1
                    End If
                Else
                    Console.WriteLine(ag.ec(1335866625))
                    Return -1
                End If
            Catch ex As Exception
                Console.WriteLine(ag.ec(1335866700) & ex.TargetSite.Name & ag.ec(1335826588) & ex.Message, ag.ec(1335846782), MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return -1
            End Try
        End Function
#End Region

#Region "Load"

        ''' <summary>
        ''' Copies row 0 into the fields and ignores any further rows. Id and BOOK_Id keep their
        ''' previous values when the column is DBNull. Book_Field becomes an empty string for
        ''' DBNull, because DBNull.ToString returns an empty string.
        ''' </summary>
        Private Sub loadByID(ByVal id As Integer)
            Try
                Dim dtTemp As DataTable = loadByID_DataTable(id)
                If (dtTemp IsNot Nothing AndAlso dtTemp.Rows.Count > 0) Then
                    If Not (IsDBNull(dtTemp.Rows(0).Item(ag.ec(1335849447)))) Then _Id = CType(dtTemp.Rows(0).Item(ag.ec(1335849447)), Integer)
                    If Not (IsDBNull(dtTemp.Rows(0).Item(ag.ec(1335866833)))) Then _BOOK_Id = CType(dtTemp.Rows(0).Item(ag.ec(1335866833)), Integer)
                    _Book_Field = dtTemp.Rows(0).Item(ag.ec(1335866819)).ToString.Trim
                Else
                    ' Also reached when loadByID_DataTable returns Nothing after an error, so a
                    ' failed query and a missing row look the same here.
                    MessageBox.Show(ag.ec(1335866418))
                End If
            Catch ex As Exception
                MessageBox.Show(ag.ec(1335866473) & ex.TargetSite.Name & ag.ec(1335826588) & ex.Message, ag.ec(1335846782), MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
        End Sub

        ''' <summary>
        ''' Resolves the table through getTableName on each call, so each load makes two round
        ''' trips; errors are logged and Nothing is returned.
        ''' </summary>
        Private Function loadByID_DataTable(ByVal id As Integer) As DataTable
            Try
                Dim BOOK_field As String = getTableName()
                Dim Sql As String = ag.ec(1335863949) & BOOK_field & ag.ec(1335864056) & id & ag.ec(1335866540)
                Return LORVAVEX.PROCNASA.DataAccess.SqlHelper.ExecuteDatatable(Sql, [GLOBAL].CONFIG.SystemConnectionString)
            Catch ex As Exception
                Console.WriteLine(ag.ec(1335866530) & ex.TargetSite.Name & ag.ec(1335826588) & ex.Message)
                Return Nothing
            End Try
        End Function

#End Region

#Region "Table"
        ''' <summary>
        ''' Shared so that findBy can call it without an instance. It returns the first row's value
        ''' trimmed, or an empty string when config is missing, no row comes back, or an exception
        ''' occurs. Unlike insert and Delete, it does not trim the connection string before the
        ''' emptiness check.
        ''' </summary>
        Private Shared Function getTableName() As String
            Dim DataTBr As DataTable
            Dim sql As String = String.Empty
            Try
                If Not [GLOBAL].CONFIG Is Nothing AndAlso [GLOBAL].CONFIG.SystemConnectionString <> String.Empty Then
                    sql = ag.ec(1335866597)
                    DataTBr = LORVAVEX.PROCNASA.DataAccess.SqlHelper.ExecuteDatatable(sql, [GLOBAL].CONFIG.SystemConnectionString)
                    If DataTBr IsNot Nothing AndAlso DataTBr.Rows.Count > 0 Then
                        Return DataTBr.Rows(0).Item(ag.ec(1335865562)).ToString().Trim
                    Else
                        Return String.Empty
                    End If
                Else
                    Console.WriteLine(ag.ec(1335867324))
                    Return String.Empty
                End If
            Catch ex As Exception
                Console.WriteLine(ag.ec(1335867377) & ex.TargetSite.Name & ag.ec(1335826588) & ex.Message)
                Return String.Empty
            End Try
        End Function
#End Region

#Region "Find"
        ''' <summary>
        ''' Adds a clause only for each property that differs from a new instance. The first clause
        ''' uses one joining fragment and later clauses use another. For example, Book_Field "A"
        ''' with BOOK_Id 5 and Id 0 gives two clauses and skips Id. With no clauses, a separate
        ''' fragment is used. The result is Nothing rather than an empty array when nothing matches.
        ''' </summary>
        Public Shared Function findBy(ByVal GlobalVar As CLS_BOOK_GLOBALVARS) As CLS_BOOK_GLOBALVARS()
            Dim sql As String = String.Empty
            Dim GlobalVarsEmpty As CLS_BOOK_GLOBALVARS
            Dim GlobalVars As CLS_BOOK_GLOBALVARS() = Nothing
            Dim GlobalVar_temp As CLS_BOOK_GLOBALVARS
            Dim DataTBr As DataTable
            Dim BOOK_field As String
            Try
                If GlobalVar IsNot Nothing Then
                    GlobalVarsEmpty = New CLS_BOOK_GLOBALVARS
                    ' The comparison trims and uppercases, but only to decide whether to filter. A
                    ' whitespace-only Book_Field adds no clause, and a real value is escaped as
                    ' given, untrimmed.
                    If GlobalVar.Book_Field.Trim.ToUpper <> GlobalVarsEmpty.Book_Field.Trim.ToUpper Then
                        If sql.Trim = String.Empty Then
                            sql &= ag.ec(1335866930) & sqlEscape(GlobalVar.Book_Field) & ag.ec(1335829454)
                        Else
                            sql &= ag.ec(1335866909) & sqlEscape(GlobalVar.Book_Field) & ag.ec(1335829454)
                        End If
                    End If
                    If GlobalVar.BOOK_Id <> GlobalVarsEmpty.BOOK_Id Then
                        If sql.Trim = String.Empty Then
                            sql &= ag.ec(1335866883) & GlobalVar.BOOK_Id
                        Else
                            sql &= ag.ec(1335866994) & GlobalVar.BOOK_Id
                        End If
                    End If
                    If GlobalVar.Id <> GlobalVarsEmpty.Id Then
                        If sql.Trim = String.Empty Then
                            sql &= ag.ec(1335864929) & GlobalVar.Id
                        Else
                            sql &= ag.ec(1335864912) & GlobalVar.Id
                        End If
                    End If
                    If sql.Trim <> String.Empty Then
                        sql = ag.ec(1335829906) & sql & ag.ec(1335866972)
                    Else
                        sql = ag.ec(1335864982)
                    End If
                    BOOK_field = getTableName()
                    If BOOK_field IsNot Nothing AndAlso BOOK_field.Trim <> String.Empty Then
                        DataTBr = LORVAVEX.PROCNASA.DataAccess.SqlHelper.ExecuteDatatable(ag.ec(1335866949) & BOOK_field & ag.ec(1335867050) & sql & ag.ec(1335867042), [GLOBAL].CONFIG.SystemConnectionString)
                        If DataTBr IsNot Nothing AndAlso DataTBr.Rows.Count > 0 Then
                            ' Only the Id column of each result row is read here; every other
                            ' value comes from the reload in the loop.
                            GlobalVars = New CLS_BOOK_GLOBALVARS() {}
                            For Each R As DataRow In DataTBr.Rows
                                ' Grows the array by one slot per row, so after the loop its
                                ' length equals the number of rows returned.
                                ReDim Preserve GlobalVars(GlobalVars.Length)
                                ' Each match costs another getTableName query plus a load query. A
                                ' row whose reload fails still adds an object holding default
                                ' values.
                                GlobalVar_temp = New CLS_BOOK_GLOBALVARS(CType(R.Item(ag.ec(1335849447)), Integer))
                                GlobalVars(GlobalVars.Length - 1) = GlobalVar_temp
                            Next
                            Return GlobalVars
                        End If
                    Else
                        Console.WriteLine(ag.ec(1335867017))
                    End If
                Else
                    Console.WriteLine(ag.ec(1335867702))
                End If
            Catch ex As Exception
                Console.WriteLine(ag.ec(1335867747) & ex.TargetSite.Name & ag.ec(1335826588) & ex.Message)
                Return Nothing
            End Try
            ' Reached when GlobalVar is Nothing, the table name is empty, or no rows match;
            ' GlobalVars is still Nothing in all three cases.
            Return GlobalVars
        End Function
#End Region

    End Class


End Namespace
