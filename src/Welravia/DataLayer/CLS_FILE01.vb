Imports System.Text
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.DataAccess
Imports LORVAVEX.MINETRA.CoreFoundation.Welravia.EntityObjects
Imports LORVAVEX.PROCNASA
Imports LORVAVEX.PROCNASA.DataAccess

Namespace Welravia.DataLayer
''' <summary>
''' Reads and writes the menu-option rows of table T_FILE01 and maps them to and from
''' CLS_MenuOptionInfo objects, using SQL text built by concatenation, with sqlEscape on text fields
''' and dates written as yyyyMMdd. Writes happen in two steps: the scalar columns go in first
''' through an INSERT or UPDATE, then the row is loaded into a DataTable through a CLS_DATA adapter
''' so the Icon and FileData byte arrays can be stored by Id. Reads all go through the DataRow
''' overload of GetEntityObject, which the Id overload and FindBy reuse. GetOptionTableForUSer joins
''' T_FILE02 and filters by group codes that GetGroupUser reads over a separate connection string.
''' Most methods print an error to the console and rethrow a new Exception carrying only the
''' prefixed message; Update instead returns -1.
''' </summary>
Public Class CLS_FILE01
    ''' <summary>
    ''' When the global configuration is Nothing, ConnectionString stays Nothing, so the caller must
    ''' set the property before running any query that uses it.
    ''' </summary>
    Public Sub New()
        If [GLOBAL].CONFIG IsNot Nothing Then ConnectionString = [GLOBAL].CONFIG.WelraviaConnectionString
    End Sub
    ''' <summary>
    ''' Uses the given string as is and never consults the global configuration.
    ''' </summary>
    Public Sub New(ConnectionString As String)
        Me.ConnectionString = ConnectionString
    End Sub
    ''' <summary>
    ''' Used by the INSERT, UPDATE, DELETE and SELECT statements and by SaveFileAndIconData. The
    ''' binary step of Update and CreateMenuOption, and GetGroupUser, read connection strings from
    ''' the global configuration instead.
    ''' </summary>
    Public Property ConnectionString As String
    ''' <summary>
    ''' The Id column is left out so the database assigns it, and Status is always written as 0.
    ''' IncludeIcon and IncludeData become 1 whenever the array is not Nothing, even when it is
    ''' empty. For example, an empty Icon array gives IncludeIcon 1, while SaveFileAndIconData
    ''' writes nothing for that empty array.
    ''' </summary>
    Public Function GetInsertString(MenuOption As CLS_MenuOptionInfo) As String
        If MenuOption Is Nothing Then Throw New Exception("Objeto no inicializado")
        With MenuOption
            Return "INSERT INTO T_FILE01(MenuId, Clave,ItemType,FileFullPath,ShortDescription, LongDescription,Parameters,CreationDate,ModificationDate,CreationUser,ModificationUser,FileDate,FileSize,UrlDocumentation,ProgramCode,IncludeIcon,IncludeData,Status) VALUES (" & .MenuId & ",'" & sqlEscape(.Clave) & "'," & .ItemType & ",'" & sqlEscape(.FileFullPath) & "','" & sqlEscape(.ShortDescription) & "','" & sqlEscape(.LongDescription) & "','" & sqlEscape(.Parameters) & "','" & Format(.CreationDate, "yyyyMMdd") & "','" & Format(.ModificationDate, "yyyyMMdd") & "','" & sqlEscape(.CreationUser) & "','" & sqlEscape(.ModificationUser) & "','" & Format(.FileDate, "yyyyMMdd") & "'," & .FileSize & ",'" & sqlEscape(.UrlDocumentation) & "','" & sqlEscape(.ProgramCode) & "'," & IIf(.Icon IsNot Nothing, "1", "0") & "," & IIf(.FileData IsNot Nothing, "1", "0") & ",0)"
        End With
    End Function
    Public Function Insert(MenuOption As CLS_MenuOptionInfo) As Integer
        If MenuOption Is Nothing Then Throw New Exception("Objeto no inicializado")
        With MenuOption
            ' Appending SELECT SCOPE_IDENTITY() to the same batch returns the identity created by
            ' this INSERT, and that value is converted to Integer. The same batch pattern is used
            ' in CreateMenuOption.
            Dim MenuOptionId As Integer = SQL.SQLDisconectedSchema.ExecuteScalar(GetInsertString(MenuOption) & " SELECT SCOPE_IDENTITY()", Me.ConnectionString)
            ' The binary columns are written only after the row exists, because
            ' SaveFileAndIconData looks the row up by the new Id.
            Me.SaveFileAndIconData(MenuOptionId, .Icon, .FileData)
            Return MenuOptionId
        End With
    End Function
    ''' <summary>
    ''' Returns True only when OptionId is positive, at least one array has bytes, and a row with
    ''' that Id is found. Otherwise it returns False and touches nothing.
    ''' </summary>
    Public Function SaveFileAndIconData(OptionId As Integer, Icon As Byte(), FileData As Byte()) As Boolean
        Dim Saved As Boolean = False
        If (OptionId > 0) Then
            If (Icon IsNot Nothing AndAlso Icon.Length > 0) OrElse (FileData IsNot Nothing AndAlso FileData.Length > 0) Then
                Dim Data As New DataAccess.CLS_DATA(Me.ConnectionString)
                ' The lookup is by primary key, so the loop below normally sees a single row.
                Data.SetDataAdapter_("Select * from T_FILE01 where Id=" & OptionId)
                Dim dt As New DataTable
                Data.DataAdapter.Fill(dt)
                If dt.Rows.Count > 0 Then
                    For Each d As DataRow In dt.Rows
                        ' Nothing or empty arrays are skipped, so existing data is kept. For
                        ' example, Icon Nothing with FileData of 10 bytes replaces only FileData
                        ' and leaves the stored Icon unchanged.
                        If Icon IsNot Nothing AndAlso Icon.Length > 0 Then d("Icon") = Icon
                        If FileData IsNot Nothing AndAlso FileData.Length > 0 Then d("FileData") = FileData
                    Next
                    ' Sends the changed row back through the same adapter that filled the table.
                    Data.DataAdapter.Update(dt)
                    Saved = True
                End If
            End If
        End If
        Return Saved
    End Function
    ''' <summary>
    ''' Updates the scalar columns by Id and never changes IncludeIcon, IncludeData or Status. It
    ''' returns the number of rows affected, or -1 after any exception, including a Nothing
    ''' argument. Unlike the other methods, the error is printed and swallowed rather than rethrown.
    ''' </summary>
    Public Function Update(MenuOption As CLS_MenuOptionInfo) As Integer
        Try
            If MenuOption Is Nothing Then Throw New Exception("Objeto no inicializado")
            With MenuOption
                ' Numbers are placed unquoted and text and dates quoted. The Id in placeholder
                ' {15} selects the row, and Clave is placeholder {14} even though it is the first
                ' column in GetInsertString.
                Dim RetVal As Integer = SqlHelper.ExecuteNonQuery(String.Format("UPDATE T_FILE01 SET MenuId = {0},ItemType={1}, FileFullPath='{2}',ShortDescription ='{3}', LongDescription = '{4}',Parameters='{5}',CreationDate='{6}',ModificationDate='{7}',CreationUser='{8}',ModificationUser='{9}',FileDate='{10}',FileSize={11}, UrlDocumentation='{12}',ProgramCode='{13}', Clave='{14}' WHERE Id={15}", .MenuId, .ItemType, sqlEscape(.FileFullPath), sqlEscape(.ShortDescription), sqlEscape(.LongDescription), sqlEscape(.Parameters), Format(.CreationDate, "yyyyMMdd"), Format(.ModificationDate, "yyyyMMdd"), sqlEscape(.CreationUser), sqlEscape(.ModificationUser), Format(.FileDate, "yyyyMMdd"), .FileSize, sqlEscape(.UrlDocumentation), sqlEscape(.ProgramCode), sqlEscape(.Clave), .Id), ConnectionString)
                ' The binary step runs only when the UPDATE reported a changed row, so a missing
                ' Id returns 0 without attempting it.
                If RetVal > 0 Then
                    If (.Icon IsNot Nothing AndAlso .Icon.Length > 0) OrElse (.FileData IsNot Nothing AndAlso .FileData.Length > 0) Then
                        Dim Data As New DataAccess.CLS_DATA([GLOBAL].CONFIG.WelraviaConnectionString)
                        Data.SetDataAdapter_("Select * from T_FILE01 where Id=" & .Id)
                        Dim dt As New DataTable
                        Data.DataAdapter.Fill(dt)
                        If dt.Rows.Count > 0 Then
                            For Each d As DataRow In dt.Rows
                                If .Icon IsNot Nothing AndAlso .Icon.Length > 0 Then d("Icon") = .Icon
                                If .FileData IsNot Nothing AndAlso .FileData.Length > 0 Then d("FileData") = .FileData
                            Next
                            Data.DataAdapter.Update(dt)
                        End If
                    End If
                End If
                Return RetVal
            End With
        Catch ex As Exception
            ' TargetSite.Name names the method that threw, which may be a helper rather than
            ' Update itself.
            Console.WriteLine(String.Format("Error en {0}.Update: {1}", ex.TargetSite.Name, ex.Message))
            Return -1
        End Try
    End Function
    ''' <summary>
    ''' Detaches Icon and FileData from the object before building the INSERT, so IncludeIcon and
    ''' IncludeData are written as 0 even when the bytes are saved afterwards. The caller's object
    ''' is changed: after the call, its Icon and FileData are Nothing. Returns the new Id.
    ''' </summary>
    Public Function CreateMenuOption(MenuOption As CLS_MenuOptionInfo) As Integer
        If MenuOption Is Nothing Then Throw New Exception("Objeto no inicializado")
        Dim Icon As Byte() = Nothing, FileData As Byte() = Nothing
        If MenuOption.Icon IsNot Nothing Then
            Icon = MenuOption.Icon
            MenuOption.Icon = Nothing
        End If
        If MenuOption.FileData IsNot Nothing Then
            FileData = MenuOption.FileData
            MenuOption.FileData = Nothing
        End If
        Dim r As Integer = SQL.SQLDisconectedSchema.ExecuteScalar(Me.GetInsertString(MenuOption) & " SELECT SCOPE_IDENTITY()", Me.ConnectionString)
        ' Binary data is stored only when a positive Id came back. With no bytes to store, only
        ' the scalar INSERT happens.
        If (r > 0) Then
            If (Icon IsNot Nothing AndAlso Icon.Length > 0) OrElse (FileData IsNot Nothing AndAlso FileData.Length > 0) Then
                Dim Data As New DataAccess.CLS_DATA([GLOBAL].CONFIG.WelraviaConnectionString)
                Data.SetDataAdapter_("Select * from T_FILE01 where Id=" & r)
                Dim dt As New DataTable
                Data.DataAdapter.Fill(dt)
                If dt.Rows.Count > 0 Then
                    For Each d As DataRow In dt.Rows
                        If Icon IsNot Nothing AndAlso Icon.Length > 0 Then d("Icon") = Icon
                        If FileData IsNot Nothing AndAlso FileData.Length > 0 Then d("FileData") = FileData
                    Next
                    Data.DataAdapter.Update(dt)
                End If
            End If
        End If
        Return r
    End Function
    Public Function Delete(MenuOption As CLS_MenuOptionInfo) As Integer
        Try
            If MenuOption Is Nothing Then Throw New Exception("Objeto no inicializado")
            Return SQL.SQLDisconectedSchema.ExecuteScalar(String.Format("DELETE FROM T_FILE01 WHERE Id={0}; SELECT @@ROWCOUNT", MenuOption.Id), Me.ConnectionString)

        Catch ex As Exception
            Dim sMsg As String = String.Format("Ocurrio el siguiente error:{0}", ex.Message)
            Console.WriteLine(sMsg)
            Throw New Exception(sMsg)
        End Try
    End Function
    ''' <summary>
    ''' Consulta un registro de la tabla de DB y lo devuelve como CLS_MenuOptionInfo
    ''' </summary>
    Public Function GetEntityObject(Id As Integer, IncludeFile As Boolean) As CLS_MenuOptionInfo
        ' When no row matches, a new empty CLS_MenuOptionInfo is returned rather than Nothing, so
        ' callers must inspect its fields to detect a missing Id.
        Dim BaseObject As CLS_MenuOptionInfo = Nothing
        Try
            ' Only placeholder {1}, the Id, appears in the text, so SELECT * returns every column
            ' whatever IncludeFile is. IncludeFile then acts only in the DataRow overload, where
            ' it decides whether Icon and FileData are copied.
            Dim dtBase As DataTable = SQL.SQLDisconectedSchema.ExecuteDatatable(String.Format("SELECT * FROM T_FILE01 WHERE Id={1}", IIf(IncludeFile, ",FileData", String.Empty), Id), Me.ConnectionString)
            If dtBase IsNot Nothing AndAlso dtBase.Rows.Count > 0 Then
                BaseObject = GetEntityObject(dtBase.Rows(0), IncludeFile)
            Else
                BaseObject = New CLS_MenuOptionInfo
            End If
        Catch ex As Exception
            Dim listaDeMensajes As String = String.Format("Ocurrio el siguiente error:{0}", ex.Message)
            Console.WriteLine(listaDeMensajes)
            Throw New Exception(listaDeMensajes)
        End Try
        Return BaseObject
    End Function
    ''' <summary>
    ''' Llena instancia de CLS_MenuOptionInfo con los datos de un row
    ''' </summary>
    Public Function GetEntityObject(Row As DataRow, IncludeFile As Boolean) As CLS_MenuOptionInfo
        ' A Nothing row throws inside this Try, so its own Catch rewraps it. When called from
        ' FindBy, the message therefore reaches the caller with the "Ocurrio el siguiente error:"
        ' prefix twice.
        Try
            If Row IsNot Nothing Then
                Dim BaseObject As New CLS_MenuOptionInfo
                With BaseObject
                    ' Nullable columns leave the new object's default values in place when the
                    ' value is DBNull.
                    If Not IsDBNull(Row("Id")) Then .Id = Row("Id")
                    If Not IsDBNull(Row("Clave")) Then .Clave = Row("Clave")
                    If Not IsDBNull(Row("MenuId")) Then .MenuId = Row("MenuId")
                    If Not IsDBNull(Row("ItemType")) Then .ItemType = Row("ItemType")
                    ' A DBNull text column becomes an empty string through ToString, and
                    ' surrounding spaces from fixed-width columns are trimmed.
                    .FileFullPath = Row("FileFullPath").ToString().Trim()
                    .ShortDescription = Row("ShortDescription").ToString().Trim()
                    .LongDescription = Row("LongDescription").ToString().Trim()
                    .Parameters = Row("Parameters").ToString().Trim()
                    ' The Icon column must exist in the row whenever IncludeFile is True.
                    If IncludeFile AndAlso Not IsDBNull(Row("Icon")) Then .Icon = Row("Icon")
                    If Not IsDBNull(Row("CreationDate")) Then .CreationDate = Row("CreationDate")
                    If Not IsDBNull(Row("ModificationDate")) Then .ModificationDate = Row("ModificationDate")
                    .CreationUser = Row("CreationUser").ToString().Trim()
                    .ModificationUser = Row("ModificationUser").ToString().Trim()
                    If Not IsDBNull(Row("FileDate")) Then .FileDate = Row("FileDate")
                    If Not IsDBNull(Row("FileSize")) Then .FileSize = Row("FileSize")
                    ' FileData is guarded by Columns.Contains, so rows from a SELECT without
                    ' FileData still map.
                    If IncludeFile AndAlso Row.Table.Columns.Contains("FileData") AndAlso Not IsDBNull(Row("FileData")) Then .FileData = Row("FileData")
                    .UrlDocumentation = Row("UrlDocumentation").ToString().Trim()
                    .ProgramCode = Row("ProgramCode").ToString().Trim()
                End With
                Return BaseObject
            Else
                Throw New Exception("Objeto no inicializado")
            End If
        Catch ex As Exception
            Dim listaDeMensajes As String = String.Format("Ocurrio el siguiente error:{0}", ex.Message)
            Console.WriteLine(listaDeMensajes)
            Throw New Exception(listaDeMensajes)
        End Try
    End Function
    ''' <summary>
    ''' Buscar elementos en tabla de Base de Datos por campos especificos
    ''' </summary>
    ''' <param name="OptionMenu">Objeto que sirve de filtro; se consideran los campos distintos a los de un objeto nuevo</param>
    ''' <returns>lista de objetos que aplican el criterio de busqueda</returns>
    Public Function FindBy(OptionMenu As CLS_MenuOptionInfo, IncludeFile As Boolean) As List(Of CLS_MenuOptionInfo)
        ' Returns Nothing rather than an empty list when no rows match.
        Dim ListaDeObjetos As List(Of CLS_MenuOptionInfo) = Nothing
        Try
            If OptionMenu IsNot Nothing Then
                ' A new object serves as the baseline: a field becomes a filter only when it
                ' differs from that object's value. As a result, a field cannot be searched for
                ' its default value, and when every field equals its default there is no WHERE
                ' clause and all rows are returned.
                Dim defaultObjeto As New CLS_MenuOptionInfo()

                Dim sentence As New StringBuilder()
                With OptionMenu
                    ' Text fields are compared ignoring case and surrounding spaces; ProgramCode
                    ' ignores case only. Predicates appear in this fixed order. For example, Clave
                    ' "x" with MenuId 3 gives WHERE (Clave='x' AND MenuId='3').
                    If .FileFullPath.Trim().ToUpper() <> defaultObjeto.FileFullPath.Trim().ToUpper() Then sentence.Append(CrearSentencia(sentence.ToString(), "FileFullPath", sqlEscape(.FileFullPath)))
                    If .Id <> defaultObjeto.Id Then sentence.Append(CrearSentencia(sentence.ToString(), "Id", .Id))
                    If .ItemType <> defaultObjeto.ItemType Then sentence.Append(CrearSentencia(sentence.ToString(), "ItemType", .ItemType))
                    If .Clave.Trim().ToUpper() <> defaultObjeto.Clave.Trim.ToUpper() Then sentence.Append(CrearSentencia(sentence.ToString(), "Clave", sqlEscape(.Clave)))
                    If .LongDescription.Trim().ToUpper() <> defaultObjeto.LongDescription.Trim().ToUpper() Then sentence.Append(CrearSentencia(sentence.ToString(), "LongDescription", sqlEscape(.LongDescription)))
                    If .MenuId <> defaultObjeto.MenuId Then sentence.Append(CrearSentencia(sentence.ToString(), "MenuId", .MenuId))
                    If .ModificationUser.Trim().ToUpper() <> defaultObjeto.ModificationUser.Trim().ToUpper() Then sentence.Append(CrearSentencia(sentence.ToString(), "ModificationUser", sqlEscape(.ModificationUser)))
                    If .CreationUser.Trim().ToUpper() <> defaultObjeto.CreationUser.Trim().ToUpper() Then sentence.Append(CrearSentencia(sentence.ToString(), "CreationUser", sqlEscape(.CreationUser)))
                    If .Parameters.Trim().ToUpper() <> defaultObjeto.Parameters.Trim().ToUpper() Then sentence.Append(CrearSentencia(sentence.ToString(), "Parameters", sqlEscape(.Parameters)))
                    If .ShortDescription.Trim.ToUpper() <> defaultObjeto.ShortDescription.Trim.ToUpper() Then sentence.Append(CrearSentencia(sentence.ToString(), "ShortDescription", sqlEscape(.ShortDescription)))
                    If String.Compare(.UrlDocumentation.Trim(), defaultObjeto.UrlDocumentation.Trim(), True) <> 0 Then sentence.Append(CrearSentencia(sentence.ToString(), "UrlDocumentation", sqlEscape(.UrlDocumentation)))
                    If String.Compare(.ProgramCode, defaultObjeto.ProgramCode, True) <> 0 Then sentence.Append(CrearSentencia(sentence.ToString(), "ProgramCode", Funciones.sqlEscape(.ProgramCode)))

                End With
                ' Wraps the AND-joined predicates in parentheses after a WHERE keyword.
                If sentence.ToString().Trim() <> String.Empty Then sentence = New StringBuilder(String.Format(" WHERE ({0})", sentence.ToString().Trim()))
                Dim tabla As DataTable = PROCNASA.DataAccess.SqlHelper.ExecuteDatatable(String.Format("SELECT * FROM T_FILE01 {0}", sentence.ToString().Trim()), Me.ConnectionString)
                If tabla IsNot Nothing AndAlso tabla.Rows.Count > 0 Then
                    ListaDeObjetos = New List(Of CLS_MenuOptionInfo)
                    For Each ROW As DataRow In tabla.Rows
                        ' Each row goes through the DataRow mapper, so errors there are wrapped
                        ' again by this method's Catch.
                        ListaDeObjetos.Add(Me.GetEntityObject(ROW, IncludeFile))
                    Next
                End If
            Else
                Throw New Exception("Parametro OptionMenu no puede ser nulo")
            End If
        Catch ex As Exception
            Dim listaDeMensajes As String = String.Format("Ocurrio el siguiente error:{0}", ex.Message)
            Console.WriteLine(listaDeMensajes)
            Throw New Exception(listaDeMensajes)
        End Try
        Return ListaDeObjetos
    End Function
    ''' <summary>
    ''' Crea la sentencia para ser agregada en la sentencia SQL WHERE
    ''' </summary>
    Private Function CrearSentencia(CurrentSentence As String, ColumnName As String, Value As String) As String
        Dim s As New StringBuilder
        If Not String.IsNullOrEmpty(CurrentSentence) Then s.Append(" AND ")
        s.Append(String.Format("{0}='{1}'", ColumnName, Value))
        Return s.ToString()
    End Function
    ''' <summary>
    ''' Returns only four columns ordered by Id. Errors are printed and rethrown with the message
    ''' prefix.
    ''' </summary>
    Public Function GetOptionTable() As DataTable
        Try
            Return SQL.SQLDisconectedSchema.ExecuteDatatable("SELECT Id,Clave,Modulo,FileName FROM T_FILE01 ORDER BY Id", Me.ConnectionString)
        Catch ex As Exception
            Dim sMsg As String = String.Format("Ocurrio el siguiente error:{0}", ex.Message)
            Console.WriteLine(sMsg)
            Throw New Exception(sMsg)
        End Try
    End Function
    ''' <summary>
    ''' T_FILE02 supplies the per-user link: INITIALS must equal the given initials and PositionCode
    ''' is matched with LIKE, so % and _ in PositionCode act as wildcards. DISTINCT removes
    ''' duplicates when several T_FILE02 rows link to the same option. Single quotes are doubled
    ''' before insertion.
    ''' </summary>
    Public Function GetOptionTableForUSer(Initials As String, PositionCode As String, GroupCode As String) As DataTable
        Dim strscript As New StringBuilder("SELECT DISTINCT a.Id,a.Clave,a.Modulo,a.FileName FROM T_FILE01 a ")
        strscript.AppendLine()
        strscript.AppendLine(String.Format("INNER JOIN T_FILE02 d on a.Id=d.FILE01_ID and (d.INITIALS ='{0}'", Replace(Initials, "'", "''")))
        strscript.AppendLine(String.Format(" and d.PositionCode like '{0}')", Replace(PositionCode, "'", "''")))
        ' Blank initials filter by the GroupCode argument; otherwise the user's groups come from
        ' GetGroupUser.
        If String.IsNullOrWhiteSpace(Initials) Then
            strscript.AppendLine(String.Format("WHERE GroupCode='{0}'", Replace(GroupCode, "'", "''")))
        Else
            Dim GroupCodes As DataTable = GetGroupUser(Initials)
            Dim cadena As String = "WHERE GroupCode IN ( "
            ' Builds the IN list from the group6 column, and TrimEnd drops the last comma. For
            ' example, groups A and B'C give WHERE GroupCode IN ( 'A','B''C' ).
            For Each dr As DataRow In GroupCodes.Rows
                cadena &= String.Format("'{0}',", Replace(dr("group6").ToString(), "'", "''"))
            Next
            cadena = cadena.TrimEnd(",")
            cadena &= " )"
            strscript.AppendLine(String.Format("{0} ", cadena))
        End If
        strscript.AppendLine(" ORDER BY Id")
        Return PROCNASA.DataAccess.SqlHelper.ExecuteDatatable(strscript.ToString(), Me.ConnectionString)

    End Function
    ''' <summary>
    ''' Reads the rows of t_permiso07 for one INICPW through CONN_STRING_PASS, a different
    ''' connection string from ConnectionString.
    ''' </summary>
    Public Function GetGroupUser(INICPW As String) As DataTable
        Dim strscript As New StringBuilder
        strscript.AppendLine(String.Format("select * from t_permiso07 where INICPW = '{0}'", Replace(INICPW, "'", "''")))
        Return PROCNASA.DataAccess.SqlHelper.ExecuteDatatable(strscript.ToString(), [GLOBAL].CONFIG.CONN_STRING_PASS)
    End Function
    ''' <summary>
    ''' FileData is selected only when requested, while Icon is always included. Ordering by MenuId
    ''' and then Id keeps the options of one menu together.
    ''' </summary>
    Public Function GetOptionTable(IncludeFileData As Boolean) As DataTable
        Try
            Return SQL.SQLDisconectedSchema.ExecuteDatatable("SELECT Id,Clave,MenuId,UrlDocumentation,Parameters,FileName,ShortDescription,LongDescription,ProgramCode,ItemType" & IIf(IncludeFileData, ",FileData", "") & ",Icon,FileFullPath FROM T_FILE01 ORDER BY MenuId,Id", Me.ConnectionString)
        Catch ex As Exception
            Dim sMsg As String = String.Format("Ocurrio el siguiente error:{0}", ex.Message)
            Console.WriteLine(sMsg)
            Throw New Exception(sMsg)
        End Try
    End Function
End Class
End Namespace
