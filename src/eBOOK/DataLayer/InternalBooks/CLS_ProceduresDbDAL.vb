Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer
Imports System.Text
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer
Imports LORVAVEX.PROCNASA
Namespace eBook.DataLayer.InternalBooks
''' <summary>
''' Maps rows of the "ProceduresDb" book table to CLS_ProceduresDbInfo entities and writes those
''' entities back, using a table name resolved once per instance and the instance's
''' ConnectionString. The readers look up a row by key, by code or by name, or fetch the whole
''' table, and each passes every row it keeps through the DataRow overload of GetEntityObjects.
''' Insert calls IsValidForInsert first and then hands column/value/type triples to
''' Functions.InsertinBook. Update sends the same triples plus the key to Functions.UpdateinBook.
''' UpdateBaseStoredProcedure builds a SQL script from the dictionary-detail rows linked to a
''' procedure and runs it, and the shared UpdateTableShema returns a script that creates the table.
''' Most methods write a failure to the console and rethrow it as a new Exception prefixed "CLASS IN
''' ERROR : ".
''' </summary>
Public Class CLS_ProceduresDbDAL
    Public Const BookName As String = "ProceduresDb"
    ''' <summary>
    ''' Resolved when the instance is created. An empty result makes almost every method below throw
    ''' or return Nothing. GetEntityObjectsByName can replace this value later, and every later call
    ''' on the same instance then uses the replacement.
    ''' </summary>
    Private headname As String = Functions.GetHeaderTableName("ProceduresDb")

    Public Const SPBaseName As String = "usp_"

    ''' <summary>
    ''' Holds Nothing until the constructor finds a configured system connection string or a caller
    ''' sets the property. Every SqlHelper call in this class passes this value.
    ''' </summary>
    Private m_ConnectionString As String
    Public Property ConnectionString() As String
        Get
            Return m_ConnectionString
        End Get
        Set(ByVal value As String)
            m_ConnectionString = value
        End Set
    End Property

    Public Sub New()
        ' Both checks are needed: the global config may be missing entirely, or present with an
        ' empty string, and in either case ConnectionString keeps its previous value.
        If [GLOBAL].CONFIG IsNot Nothing AndAlso Not String.IsNullOrEmpty([GLOBAL].CONFIG.SystemConnectionString) Then
            ConnectionString = [GLOBAL].CONFIG.SystemConnectionString
        End If
    End Sub


    ''' <summary>
    ''' Converts one row into an entity. A Nothing row yields Nothing. Each column is copied only
    ''' when it is not DBNull, so a null column leaves the property at its default value. A row that
    ''' lacks any of these seven column names makes Row.Item throw, and that error comes back
    ''' wrapped.
    ''' </summary>
    Public Function GetEntityObjects(ByVal Row As DataRow) As EntityObjects.InternalBooks.CLS_ProceduresDbInfo
        Dim ProceduresInfo As EntityObjects.InternalBooks.CLS_ProceduresDbInfo = Nothing

        Try
            If Row IsNot Nothing Then
                ProceduresInfo = New EntityObjects.InternalBooks.CLS_ProceduresDbInfo()
                With ProceduresInfo


                    If Not IsDBNull(Row.Item("CODE")) Then .Code = Row.Item("CODE")
                    If Not IsDBNull(Row.Item("DESCRIPTION")) Then .Description = Row.Item("DESCRIPTION")

                    If Not IsDBNull(Row.Item("PK_PROCEDURES_DB")) Then .Id = Row.Item("PK_PROCEDURES_DB")
                    If Not IsDBNull(Row.Item("NAME")) Then .Name = Row.Item("NAME")
                    If Not IsDBNull(Row.Item("PROCEDURESQL")) Then .StoredProcedure = Row.Item("PROCEDURESQL")
                    ' Insert and Update store this flag as 1 or 0. The Object value is converted
                    ' implicitly to the type of InteractiveMode here.
                    If Not IsDBNull(Row.Item("FG_INTERACTIVE_MODE")) Then .InteractiveMode = Row.Item("FG_INTERACTIVE_MODE")
                    If Not IsDBNull(Row.Item("CONFIRMATIONMENSSAGE")) Then .ConfirmationMenssage = Row.Item("CONFIRMATIONMENSSAGE")


                End With
            End If
        Catch ex As Exception
            Dim msg As String = String.Format("CLASS IN ERROR : {0}", ex.Message)
            Console.WriteLine(msg)
            ' Callers receive a plain Exception that carries only the message text. The original
            ' exception is not attached as InnerException.
            Throw New Exception(msg)
        End Try

        Return ProceduresInfo
    End Function

    ''' <summary>
    ''' Looks up one record by primary key. Any Id of 0 or less returns Nothing without querying the
    ''' database. If the query returns several rows, only the first is mapped; no match also returns
    ''' Nothing.
    ''' </summary>
    Public Function GetEntityObjects(ByVal Id As Integer) As EntityObjects.InternalBooks.CLS_ProceduresDbInfo
        Dim ProceduresInfo As EntityObjects.InternalBooks.CLS_ProceduresDbInfo = Nothing

        Try
            If Id > 0 Then
                If Not String.IsNullOrEmpty(headname) Then
                    Dim tb As DataTable = SqlHelper.ExecuteDatatable(String.Format("SELECT * FROM {0} WHERE PK_PROCEDURES_DB = {1}", headname, Id), ConnectionString)
                    If tb IsNot Nothing AndAlso tb.Rows.Count > 0 Then
                        ProceduresInfo = GetEntityObjects(tb.Rows(0))
                    End If

                Else
                    Throw New Exception(String.Format("No se encontro el nombre de la tabla asociada a {0}!", headname))
                End If
            End If
        Catch ex As Exception
            Dim msg As String = String.Format("CLASS IN ERROR : {0}", ex.Message)
            Console.WriteLine(msg)
            Throw New Exception(msg)
        End Try

        Return ProceduresInfo
    End Function
    ''' <summary>
    ''' Looks up by the CODE column, with the value passed through Funciones.sqlEscape and placed
    ''' inside quotes. Only the first matching row is returned. An empty Code is not rejected and
    ''' simply matches rows whose CODE is empty.
    ''' </summary>
    Public Function GetEntityObjects(ByVal Code As String) As EntityObjects.InternalBooks.CLS_ProceduresDbInfo
        Dim ProceduresInfo As EntityObjects.InternalBooks.CLS_ProceduresDbInfo = Nothing

        Try

            If Not String.IsNullOrEmpty(headname) Then
                Dim tb As DataTable = SqlHelper.ExecuteDatatable(String.Format("SELECT * FROM {0} WHERE {1} = '{2}'", headname, "CODE", Funciones.sqlEscape(Code)), ConnectionString)
                If tb IsNot Nothing AndAlso tb.Rows.Count > 0 Then
                    ProceduresInfo = GetEntityObjects(tb.Rows(0))
                End If
            Else
                Throw New Exception(String.Format("No se encontro el nombre de la tabla asociada a {0}!", headname))
            End If
        Catch ex As Exception
            Dim msg As String = String.Format("CLASS IN ERROR : {0}", ex.Message)
            Console.WriteLine(msg)
            Throw New Exception(msg)
        End Try

        Return ProceduresInfo
    End Function
    ''' <summary>
    ''' Returns every row sharing the given CODE, in the order the database returns them. The result
    ''' is an empty list rather than Nothing when no row matches.
    ''' </summary>
    Public Function GetEntityLists(ByVal Code As String) As List(Of EntityObjects.InternalBooks.CLS_ProceduresDbInfo)
        Dim lista As List(Of EntityObjects.InternalBooks.CLS_ProceduresDbInfo) = Nothing

        Try

            If Not String.IsNullOrEmpty(headname) Then
                Dim tb As DataTable = SqlHelper.ExecuteDatatable(String.Format("SELECT * FROM {0} WHERE {1} = '{2}'", headname, "CODE", Funciones.sqlEscape(Code)), ConnectionString)
                Dim il As New List(Of EntityObjects.InternalBooks.CLS_ProceduresDbInfo)
                For Each row As DataRow In tb.Rows
                    il.Add(GetEntityObjects(row))
                Next

                lista = il


            Else
                Throw New Exception(String.Format("No se encontro el nombre de la tabla asociada a {0}!", headname))
            End If
        Catch ex As Exception
            Dim msg As String = String.Format("CLASS IN ERROR : {0}", ex.Message)
            Console.WriteLine(msg)
            Throw New Exception(msg)
        End Try

        Return lista
    End Function

    ''' <summary>
    ''' Loads the whole table. The list is created before the table-name check, so a table with no
    ''' rows yields an empty list, not Nothing.
    ''' </summary>
    Public Function GetEntityObjects() As List(Of EntityObjects.InternalBooks.CLS_ProceduresDbInfo)

        Dim ProceduresInfoList As List(Of EntityObjects.InternalBooks.CLS_ProceduresDbInfo) = Nothing
        Try
            ProceduresInfoList = New List(Of EntityObjects.InternalBooks.CLS_ProceduresDbInfo)
            If Not String.IsNullOrEmpty(headname) Then
                Dim tb As DataTable = SqlHelper.ExecuteDatatable(String.Format("SELECT * FROM {0}", headname), ConnectionString)
                ' Rows.Count is used directly as a Boolean, so 0 rows counts as False and any
                ' positive count as True.
                If tb IsNot Nothing AndAlso tb.Rows.Count Then
                    For Each c As DataRow In tb.Rows
                        ProceduresInfoList.Add(GetEntityObjects(c))
                    Next
                End If
            Else
                Throw New Exception(String.Format("No se encontro el nombre de la tabla asociada a {0}!", "ProceduresDb"))
            End If
        Catch ex As Exception
            Dim msg As String = String.Format("CLASS IN ERROR : {0}", ex.Message)
            Console.WriteLine(msg)
            Throw New Exception(msg)
        End Try
        Return ProceduresInfoList
    End Function

    ''' <summary>
    ''' Guarda o inserta un nuevo registro en la tabla SQL
    ''' </summary>
    Public Function Insert(ByVal ProceduresDbInfo As EntityObjects.InternalBooks.CLS_ProceduresDbInfo) As Integer
        ' Stays 0 when the entity is Nothing. IsValidForInsert never returns False; it throws, so
        ' a failed validation reaches the caller as an exception.
        Dim _retval As Integer
        Try
            If ProceduresDbInfo IsNot Nothing AndAlso IsValidForInsert(ProceduresDbInfo) Then
                Dim ListFieldValues As New List(Of CLS_FieldValues)
                With ProceduresDbInfo
                    ' PK_PROCEDURES_DB is left out because UpdateTableShema creates it as an
                    ' IDENTITY column, so the database assigns it.
                    ListFieldValues.Add(New CLS_FieldValues("CODE", .Code, ModEnums.FieldType.Texto))
                    ListFieldValues.Add(New CLS_FieldValues("DESCRIPTION", .Description, ModEnums.FieldType.Texto))

                    ListFieldValues.Add(New CLS_FieldValues("NAME", .Name, ModEnums.FieldType.Texto))
                    ListFieldValues.Add(New CLS_FieldValues("PROCEDURESQL", .StoredProcedure, ModEnums.FieldType.Texto))
                    ' The Boolean is stored as the number 1 or 0. For example, InteractiveMode =
                    ' True is sent as 1 with FieldType.Numero.
                    ListFieldValues.Add(New CLS_FieldValues("FG_INTERACTIVE_MODE", IIf(.InteractiveMode, 1, 0), ModEnums.FieldType.Numero))
                    ListFieldValues.Add(New CLS_FieldValues("CONFIRMATIONMENSSAGE", .ConfirmationMenssage, ModEnums.FieldType.Texto))
                End With

                ' Passes the book name, not the resolved table name, and Nothing as the third
                ' argument. Whatever InsertinBook returns is passed through unchanged.
                _retval = Functions.InsertinBook("ProceduresDb", ListFieldValues, Nothing)
            End If
        Catch ex As Exception
            Dim msg As String = String.Format("CLASS IN ERROR : {0}", ex.Message)
            Console.WriteLine(msg)
            Throw New Exception(msg)
        End Try
        Return _retval
    End Function


    ''' <summary>
    ''' Guarda o Actualiza un registro en la tabla SQL
    ''' </summary>
    Public Function Update(ByVal ProceduresDbInfo As EntityObjects.InternalBooks.CLS_ProceduresDbInfo) As Integer
        ' Does no validation, unlike Insert, so a blank or duplicate Name is sent as is. A Nothing
        ' entity returns 0.
        Dim _retval As Integer
        Try
            If ProceduresDbInfo IsNot Nothing Then
                Dim ListFieldValues As New List(Of CLS_FieldValues)
                With ProceduresDbInfo
                    ' The key is sent both as a field and, below, as the record identifier for
                    ' UpdateinBook.
                    ListFieldValues.Add(New CLS_FieldValues("PK_PROCEDURES_DB", .Id, ModEnums.FieldType.Numero))
                    ListFieldValues.Add(New CLS_FieldValues("CODE", .Code, ModEnums.FieldType.Texto))
                    ListFieldValues.Add(New CLS_FieldValues("DESCRIPTION", .Description, ModEnums.FieldType.Texto))
                    ListFieldValues.Add(New CLS_FieldValues("NAME", .Name, ModEnums.FieldType.Texto))
                    ListFieldValues.Add(New CLS_FieldValues("PROCEDURESQL", .StoredProcedure, ModEnums.FieldType.Texto))
                    ListFieldValues.Add(New CLS_FieldValues("FG_INTERACTIVE_MODE", IIf(.InteractiveMode, 1, 0), ModEnums.FieldType.Numero))
                    ListFieldValues.Add(New CLS_FieldValues("CONFIRMATIONMENSSAGE", .ConfirmationMenssage, ModEnums.FieldType.Texto))

                End With


                _retval = Functions.UpdateinBook("ProceduresDb", ListFieldValues, Nothing, ProceduresDbInfo.Id)

            End If
        Catch ex As Exception
            Dim msg As String = String.Format("CLASS IN ERROR : {0}", ex.Message)
            Console.WriteLine(msg)
            Throw New Exception(msg)
        End Try
        Return _retval
    End Function


    ''' <summary>
    ''' Borra o elimina físicamente un registro de la tabla SQL
    ''' </summary>
    Public Function Delete(ByVal Id As Integer) As Integer
        ' The batch deletes the row and then selects @@ROWCOUNT, so the result is 1 when the row
        ' existed and 0 when no row has that Id. ExecuteScalar's Object result is converted to
        ' Integer on return.
        Try

            If Not String.IsNullOrEmpty(headname) Then
                Return SqlHelper.ExecuteScalar(String.Format("DELETE FROM {0} WHERE PK_PROCEDURES_DB = {1}; SELECT @@ROWCOUNT", headname, Id), ConnectionString)
            Else
                Throw New Exception(String.Format("No se encontro el nombre de la tabla asociada a {0}!", "ProceduresDb"))
            End If


        Catch ex As Exception
            Dim msg As String = String.Format("CLASS IN ERROR : {0}", ex.Message)
            Console.WriteLine(msg)
            Throw New Exception(msg)
        End Try

    End Function

    ''' <summary>
    ''' Returns the raw table for lookup grids, or Nothing when the table name is empty. Unlike the
    ''' other methods, it rethrows only the message and writes nothing to the console.
    ''' </summary>
    Public Function GetSimpleTableHelp() As DataTable
        Dim DATA As DataTable = Nothing
        Try

            If Not String.IsNullOrEmpty(headname) Then
                DATA = SqlHelper.ExecuteDatatable(String.Format("SELECT * FROM {0}", headname), ConnectionString)
            End If

        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
        Return DATA
    End Function




    ''' <summary>
    ''' Requires a non-blank Name. A Nothing Name makes Trim throw NullReferenceException. The
    ''' duplicate check compares names with UPPER on both sides, so "Proc1" and "PROC1" count as the
    ''' same name. It throws when the stored count equals 1.
    ''' </summary>
    Public Function IsValidForInsert(ProceduresInfo As EntityObjects.InternalBooks.CLS_ProceduresDbInfo) As Boolean


        If ProceduresInfo.Name.Trim() = String.Empty Then
            Throw New Exception("El campo Nombre es Requerido!")
        End If

        If SqlHelper.ExecuteScalar(String.Format("SELECT COUNT(*) FROM {1} WHERE  UPPER(NAME) =  UPPER('{0}')", Funciones.sqlEscape(ProceduresInfo.Name), headname), ConnectionString) = 1 Then
            Throw New Exception("El Nombre intentando es registrar ya ha sido ingresado!")
        End If


        Return True
    End Function



    ''' <summary>
    ''' Collects dictionary-detail rows whose master key is 7001 and whose CODIGO_00_2 equals the
    ''' procedure Id, and turns them into ALTER statements. Each statement's {0} prefix is a
    ''' newline-semicolon-newline separator, added only when the builder already holds text. Its {2}
    ''' suffix is the same separator, added unless CODIGO_02_5 equals "I" (case-insensitive).
    ''' Example: two rows, the first marked "I" and the second "X", produce the first statement
    ''' bare, then a separator, the second statement, and a trailing separator.
    ''' </summary>
    Public Function UpdateBaseStoredProcedure(ProcedureInfo As EntityObjects.InternalBooks.CLS_ProceduresDbInfo) As Boolean
        'Update Base Procedure
        Dim tablename As String = Functions.GetHeaderTableName("DICCIONARIODETALLE")
        Dim dt As DataTable = SqlHelper.ExecuteDatatable(String.Format("SELECT * FROM " & tablename & " WHERE PK_DICCIONARIO_MAESTRA = 7001 AND CODIGO_00_2 = {0}", ProcedureInfo.Id), ConnectionString)
        Dim sbcmd As New StringBuilder()
        If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
            For Each row As DataRow In dt.Rows
                ' Rows with a blank DICCIONARIO_TIPO are skipped. Types not listed in the Select
                ' add nothing.
                If Not row.Item("DICCIONARIO_TIPO").ToString.Trim() = String.Empty Then
                    Select Case row.Item("DICCIONARIO_TIPO").ToString().Trim().ToUpper()
                        Case "DICCIONARIO"
                            ' The DICCIONARIO, DICCIONARIODETALLE and TESTS cases build identical
                            ' text. Each is an ALTER on [DICCIONARIODETALLE], run only if
                            ' DDDICNASA has no ACTIVE field for the escaped NAME of the row.
                            sbcmd.AppendFormat("{0}IF NOT EXISTS(SELECT FIELDNAME FROM  DDDICNASA WHERE CODE = '{1}' AND  FIELDNAME = 'ACTIVE') ALTER TABLE   [DICCIONARIODETALLE] ADD [ACTIVE] BIT NULL DEFAULT(1){2}", IIf(sbcmd.ToString().Trim() <> String.Empty, Environment.NewLine() & ";" & Environment.NewLine(), String.Empty), Funciones.sqlEscape(row.Item("NAME").ToString.Trim()), IIf(String.Compare(row.Item("CODIGO_02_5").ToString(), "I", True) = 0, String.Empty, Environment.NewLine & ";" & Environment.NewLine))
                        Case "DICCIONARIODETALLE"
                            sbcmd.AppendFormat("{0}IF NOT EXISTS(SELECT FIELDNAME FROM  DDDICNASA WHERE CODE = '{1}' AND  FIELDNAME = 'ACTIVE') ALTER TABLE   [DICCIONARIODETALLE] ADD [ACTIVE] BIT NULL DEFAULT(1){2}", IIf(sbcmd.ToString().Trim() <> String.Empty, Environment.NewLine() & ";" & Environment.NewLine(), String.Empty), Funciones.sqlEscape(row.Item("NAME").ToString.Trim()), IIf(String.Compare(row.Item("CODIGO_02_5").ToString(), "I", True) = 0, String.Empty, Environment.NewLine & ";" & Environment.NewLine))
                        Case "TESTS"
                            sbcmd.AppendFormat("{0}IF NOT EXISTS(SELECT FIELDNAME FROM  DDDICNASA WHERE CODE = '{1}' AND  FIELDNAME = 'ACTIVE') ALTER TABLE   [DICCIONARIODETALLE] ADD [ACTIVE] BIT NULL DEFAULT(1){2}", IIf(sbcmd.ToString().Trim() <> String.Empty, Environment.NewLine() & ";" & Environment.NewLine(), String.Empty), Funciones.sqlEscape(row.Item("NAME").ToString.Trim()), IIf(String.Compare(row.Item("CODIGO_02_5").ToString(), "I", True) = 0, String.Empty, Environment.NewLine & ";" & Environment.NewLine))
                        Case "COLUMNAS"
                            ' Wraps NAME in brackets and doubles any "]" inside it, so "a]b"
                            ' becomes "[a]]b]". This ALTER has no existence guard.
                            sbcmd.AppendFormat("{0}ALTER TABLE {1} ADD [ACTIVE] BIT NULL DEFAULT(1){2}", IIf(sbcmd.ToString().Trim() <> String.Empty, Environment.NewLine() & ";" & Environment.NewLine(), String.Empty), "[" & row.Item("NAME").ToString.Trim().Replace("]", "]]") & "]", IIf(String.Compare(row.Item("CODIGO_02_5").ToString(), "I", True) = 0, String.Empty, Environment.NewLine & ";" & Environment.NewLine))
                    End Select

                End If
            Next

        End If

        ' Counts DDSPNASA entries whose name matches the trimmed, upper-cased procedure name. The
        ' variable res is reused below as the commit/rollback flag.
        Dim res As Integer = SqlHelper.ExecuteScalar("SELECT COUNT(*) FROM DDSPNASA WHERE SPNAME = '" & Funciones.sqlEscape(ProcedureInfo.Name.Trim().ToUpper()) & "'", ConnectionString)
        Dim operationtext As String = String.Empty
        ' Only format placeholders present in the text are filled. res = 1 gives "MODIFICA EL:",
        ' and any other count gives "CREACIÓN DEL PROCEDIMIENTO". The procedure name argument is
        ' never placed into either text.
        If res = 1 Then
            operationtext = String.Format("MODIFICA EL:", "PROCEDIMIENTO", ProcedureInfo.Name.Trim().ToUpper())
        Else
            operationtext = String.Format("CREACIÓN DEL {0}", "PROCEDIMIENTO", ProcedureInfo.Name.Trim().ToUpper())
        End If

        Dim strbuider As New StringBuilder("/*")
        strbuider.AppendLine()
        strbuider.AppendLine(String.Format("CREATED IN: {0}", Now))
        strbuider.AppendLine("IN EBOOK HERBARIUM ")
        strbuider.AppendLine("*/")
        strbuider.AppendLine("--" & operationtext)

        If sbcmd.ToString().Trim() <> String.Empty Then
            strbuider.AppendLine(sbcmd.ToString())
        End If
        strbuider.AppendLine(";")
        strbuider.AppendLine("/*")
        strbuider.Append(ProcedureInfo.StoredProcedure)
        strbuider.AppendLine()
        strbuider.AppendLine("*/")
        ' When SqlHelper.CHKConnections is set, the script runs through SqlHelper. Otherwise a
        ' dedicated connection runs it inside a ReadCommitted transaction.
        If SqlHelper.CHKConnections IsNot Nothing Then
            SqlHelper.ExecuteNonQuery(strbuider.ToString(), ConnectionString)
        Else
            Using connection As New SqlClient.SqlConnection(ConnectionString)
                connection.Open()
                Dim tran As SqlClient.SqlTransaction = connection.BeginTransaction(IsolationLevel.ReadCommitted)
                Try
                    Using cmd As New SqlClient.SqlCommand(strbuider.ToString(), connection, tran)
                        cmd.ExecuteNonQuery()
                    End Using


                Catch
                    ' Setting res to -1 makes the Finally block roll back. On success, res still
                    ' holds the earlier count (0 or more), so the transaction commits. A bare
                    ' Throw keeps the original exception and its stack trace.
                    res = -1
                    Throw
                Finally
                    If res >= 0 Then
                        tran.Commit()
                    Else
                        tran.Rollback()
                    End If

                    If connection IsNot Nothing Then connection.Close()
                End Try
            End Using
        End If
        ' Returns True whenever it returns at all. Failures arrive as exceptions, which this
        ' method does not wrap.
        Return True

    End Function

    ''' <summary>
    ''' Shared, so it resolves its own table name instead of using the instance field. It returns a
    ''' two-line script, or Nothing when the name is empty or any error occurs, because the empty
    ''' Catch swallows the error.
    ''' </summary>
    Public Shared Function UpdateTableShema() As String
        Try


            Dim sb As New StringBuilder()
            Dim headname As String = Functions.GetHeaderTableName("ProceduresDb")
            If Not String.IsNullOrEmpty(headname) Then
                With sb
                    ' XTYPE 'u' limits the SYSOBJECTS check to user tables. A new table gets only
                    ' the identity key column, and the second line adds that key when DDDICNASA
                    ' does not list it.
                    .AppendLine(String.Format("IF NOT EXISTS(SELECT NAME FROM  SYSOBJECTS WHERE NAME = '{0}' AND XTYPE = 'u') CREATE TABLE [{0}]([PK_PROCEDURES_DB] [int] IDENTITY(1,1) NOT NULL)", headname))
                    .AppendLine(String.Format("IF NOT EXISTS(SELECT NAME FROM  DDDICNASA WHERE CODE = '{0}' AND FIELDNAME = 'PK_PROCEDURES_DB') ALTER TABLE [{0}] ADD [PK_PROCEDURES_DB] [int] IDENTITY(1,1) NOT NULL", headname))
                    Return sb.ToString()
                End With
            End If
        Catch
        End Try

        Return Nothing
    End Function


    ''' <summary>
    ''' Searches the NAME column, even though the parameter is called Code. The existing table name
    ''' is checked first. The name is then resolved again through CLS_MAESTRA with this instance's
    ''' connection string and stored in the field, which changes the table used by later calls on
    ''' this instance. Only the first match is returned.
    ''' </summary>
    Public Function GetEntityObjectsByName(ByVal Code As String) As EntityObjects.InternalBooks.CLS_ProceduresDbInfo
        Dim ProceduresInfo As EntityObjects.InternalBooks.CLS_ProceduresDbInfo = Nothing

        Try
            If Not String.IsNullOrEmpty(headname) Then
                Dim cls As CLS_MAESTRA = New CLS_MAESTRA()
                With cls
                    .ConnectionString = ConnectionString
                    headname = .GetHeaderTableName("ProceduresDb")
                End With

                Dim tb As DataTable = SqlHelper.ExecuteDatatable(String.Format("SELECT * FROM {0} WHERE {1} = '{2}'", headname, "NAME", Funciones.sqlEscape(Code)), ConnectionString)
                If tb IsNot Nothing AndAlso tb.Rows.Count > 0 Then
                    ProceduresInfo = GetEntityObjects(tb.Rows(0))
                End If
            Else
                Throw New Exception(String.Format("No se encontro el nombre de la tabla asociada a {0}!", headname))
            End If
        Catch ex As Exception
            Dim msg As String = String.Format("CLASS IN ERROR : {0}", ex.Message)
            Console.WriteLine(msg)
            Throw New Exception(msg)
        End Try

        Return ProceduresInfo
    End Function


End Class
End Namespace
