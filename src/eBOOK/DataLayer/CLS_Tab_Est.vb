' Reads and writes rows of the TAB_EST table and maps each row to and from a CLS_TabEstInfo
' object. Every query is SQL text built by concatenation and run with SqlHelper against the
' ConnectionString property. Insert, Update, Delete and DeleteLogic return the scalar their batch
' ends with, either the new identity or @@ROWCOUNT. GetTab_Est and FindBy turn result rows into
' objects through the protected DataRow overload of GetTab_Est, and GetTab_Est_ looks up an ID by
' CODIGO. GetBindingId combines these: it resolves a book ID, builds a filter object, searches
' with FindBy and inserts the filter only when nothing matches.
Imports System.Windows.Forms
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.PROCNASA

Namespace eBook.DataLayer
''' <summary>
''' Holds no state besides ConnectionString, so one instance can serve any sequence of calls once
''' that property is set.
''' </summary>
Public Class CLS_TAB_EST


    ''' <summary>
    ''' Returns or Sets the ConnectionString for connect the application with the database, default property.
    ''' </summary>
    ''' <value>[String] The connection strings, default value this application connection setting system.</value>
    ''' <returns>The connection strings to connect the application with the database.</returns>
    ''' <remarks>This property can be set to use a database own connetion</remarks>
    Public Property ConnectionString As String

    ''' <summary>
    ''' This Constructor set the ConnectionString with the system setting.
    ''' </summary>
    Public Sub New()
        ' Leaves ConnectionString as Nothing when the global configuration or its connection
        ' string is missing or empty; callers must then assign the property before any method is
        ' used.
        If Not [GLOBAL].CONFIG Is Nothing AndAlso Not String.IsNullOrEmpty([GLOBAL].CONFIG.SystemConnectionString) Then
            Me.ConnectionString = [GLOBAL].CONFIG.SystemConnectionString
        End If
    End Sub

    ''' <summary>
    ''' Insert one register in the database tab_est table.
    ''' </summary>
    ''' <param name="TabEstInfo">TabEst to insert.</param>
    ''' <returns>[Integer] The generate the identity, zero otherwise</returns>
    Public Function Insert(ByVal TabEstInfo As CLS_TabEstInfo) As Integer
        Dim Id As Integer
        Dim oIns As CLS_TabEstInfo

        ' A Nothing argument skips the database and returns 0, the default value of Id.
        If Not TabEstInfo Is Nothing Then
            oIns = TabEstInfo
            ' The batch inserts the row and then selects SCOPE_IDENTITY(), so ExecuteScalar yields
            ' the identity generated by this insert, converted to Integer on assignment.
            ' Placeholders {0} to {14} are quoted text passed through sqlEscape, while BOOKID,
            ' TAB_STATUS and FILTER ({15} to {17}) are written unquoted as numbers. TAB_STATUS is
            ' 1 only for eStatus.Activo and 0 for every other status.
            Id = SqlHelper.ExecuteScalar("INSERT INTO TAB_EST (CODIGO, DESCRIPCION, TABLA, FIELD1, FIELD2" &
                                       ", FIELD3, FIELD4, FIELD5, FIELD6, TAB_HEADER1, TAB_HEADER2" &
                                       ", TAB_HEADER3, TAB_HEADER4, TAB_HEADER5, TAB_HEADER6" &
                                       ", BOOKID, TAB_STATUS, FILTER) VALUES (" &
                                       String.Format("'{0}', '{1}', '{2}', '{3}', '{4}', '{5}', '{6}', '{7}', '{8}', '{9}', '{10}', '{11}', '{12}', '{13}', '{14}', {15}, {16}, {17}); SELECT SCOPE_IDENTITY();",
                                         sqlEscape(oIns.Code),
                                         sqlEscape(oIns.Description),
                                         sqlEscape(oIns.TableName),
                                         sqlEscape(oIns.Field1),
                                         sqlEscape(oIns.Field2),
                                         sqlEscape(oIns.Field3),
                                         sqlEscape(oIns.Field4),
                                         sqlEscape(oIns.Field5),
                                         sqlEscape(oIns.Field6),
                                         sqlEscape(oIns.Header1),
                                         sqlEscape(oIns.Header2),
                                         sqlEscape(oIns.Header3),
                                         sqlEscape(oIns.Header4),
                                         sqlEscape(oIns.Header5),
                                         sqlEscape(oIns.Header6),
                                         oIns.MultipleBookId,
                                         IIf(oIns.Status = CLS_TabEstInfo.eStatus.Activo, "1", "0"),
                                         oIns.FilterId), ConnectionString)
        End If

        Return Id
    End Function

    ''' <summary>
    ''' Update one register in the database tab_est table.
    ''' </summary>
    ''' <param name="TabEstInfo">TabEst to update.</param>
    ''' <returns>[Integer] number rows affect, zero otherwise</returns>
    Public Function Update(ByVal TabEstInfo As CLS_TabEstInfo) As Integer
        Dim Count As Integer
        Dim oUp As CLS_TabEstInfo

        ' A Nothing argument skips the update and returns 0.
        If Not TabEstInfo Is Nothing Then
            oUp = TabEstInfo
            ' The WHERE clause uses oUp.Id, so the object must carry the ID of an existing row; an
            ' ID that matches nothing gives @@ROWCOUNT 0 and a result of 0. ID is not among the
            ' SET columns, so it cannot be changed here. As in Insert, TAB_STATUS becomes 1 only
            ' for Activo.
            Count = SqlHelper.ExecuteScalar("UPDATE TAB_EST SET " &
                                              "CODIGO = '" & sqlEscape(oUp.Code) & "', " &
                                              "DESCRIPCION = '" & sqlEscape(oUp.Description) & "', " &
                                              "TABLA = '" & sqlEscape(oUp.TableName) & "', " &
                                              "FIELD1 = '" & sqlEscape(oUp.Field1) & "', " &
                                              "FIELD2 = '" & sqlEscape(oUp.Field2) & "', " &
                                              "FIELD3 = '" & sqlEscape(oUp.Field3) & "', " &
                                              "FIELD4 = '" & sqlEscape(oUp.Field4) & "', " &
                                              "FIELD5 = '" & sqlEscape(oUp.Field5) & "', " &
                                              "FIELD6 = '" & sqlEscape(oUp.Field6) & "', " &
                                              "TAB_HEADER1 = '" & sqlEscape(oUp.Header1) & "', " &
                                              "TAB_HEADER2 = '" & sqlEscape(oUp.Header2) & "', " &
                                              "TAB_HEADER3 = '" & sqlEscape(oUp.Header3) & "', " &
                                              "TAB_HEADER4 = '" & sqlEscape(oUp.Header4) & "', " &
                                              "TAB_HEADER5 = '" & sqlEscape(oUp.Header5) & "', " &
                                              "TAB_HEADER6 = '" & sqlEscape(oUp.Header6) & "', " &
                                              "BOOKID = " & oUp.MultipleBookId & ", " &
                                              "TAB_STATUS = " & IIf(oUp.Status = CLS_TabEstInfo.eStatus.Activo, "1", "0") & ", " &
                                              "FILTER = " & oUp.FilterId &
                                          " WHERE ID = " & oUp.Id & "; SELECT @@ROWCOUNT;", ConnectionString)
        End If

        Return Count
    End Function

    ''' <summary>
    ''' Delete definitive from database the specified tab_est.
    ''' </summary>
    ''' <param name="TabEstId">Identificator %TA to delete.</param>
    ''' <returns>[Integer] number rows affect, zero otherwise</returns>
    Public Function Delete(ByVal TabEstId As Integer) As Integer
        Dim Count As Integer

        ' Removes the row physically; a later GetTab_Est for that ID returns Nothing. The result
        ' is the deleted-row count read from @@ROWCOUNT in the same batch, so 0 means no row had
        ' that ID.
        Count = SqlHelper.ExecuteScalar("DELETE TAB_EST WHERE ID = " & TabEstId & "; SELECT @@ROWCOUNT;", ConnectionString)

        Return Count
    End Function

    ''' <summary>
    ''' Delete Logical the specified tab_est. Mark the TAB_STATUS field from database to 0.
    ''' </summary>
    ''' <param name="TabEstId">Identificator %TA to delete.</param>
    ''' <returns>[Integer] number rows affect, zero otherwise</returns>
    Public Function DeleteLogic(ByVal TabEstId As Integer) As Integer
        Dim Count As Integer

        ' Only TAB_STATUS changes and the row stays, so GetTab_Est still returns it with Status
        ' InActivo. FindBy has no status condition, so logically deleted rows still appear in its
        ' results.
        Count = SqlHelper.ExecuteScalar("UPDATE TAB_EST SET TAB_STATUS = 0" &
                                          " WHERE ID = " & TabEstId & "; SELECT @@ROWCOUNT;", ConnectionString)

        Return Count
    End Function

    ''' <summary>
    ''' Get one register in the database tab_est table
    ''' </summary>
    ''' <param name="Tab_Id">ID Tab_Est</param>
    ''' <returns>[CLS_TabEstInfo] The tab_est object.</returns>
    Public Function GetTab_Est(Tab_Id As Integer) As CLS_TabEstInfo
        Dim oTab_Est As CLS_TabEstInfo = Nothing
        Dim dt As DataTable
        ' All columns are read because the row mapper indexes every column by name, and a missing
        ' column would make Row(...) throw.
        dt = SqlHelper.ExecuteDatatable("SELECT * FROM TAB_EST WHERE ID = " & Tab_Id, ConnectionString)
        ' An unknown ID yields Nothing rather than an exception.
        If Not dt Is Nothing AndAlso dt.Rows.Count > 0 Then
            oTab_Est = GetTab_Est(dt.Rows(0))
        End If
        Return oTab_Est
    End Function

    ''' <summary>
    ''' Método obtinen el Id de la tabla Tab_est en el campo codigo
    ''' </summary>
    ''' <returns>Codigo de la tabla Tab_est en el campo codigo</returns>
    Public Function GetTab_Est_(descripcion As String) As Integer
        Dim Id As Integer = 0
        Dim dt As DataTable
        ' The argument is matched against CODIGO, not DESCRIPCION. Equality is decided by SQL, so
        ' case sensitivity follows the column collation.
        dt = SqlHelper.ExecuteDatatable("SELECT ID, CODIGO FROM TAB_EST " &
                                        "WHERE CODIGO = '" & sqlEscape(descripcion) & "'", ConnectionString)
        ' Returns 0 when no row matches. With several matches the first returned row is used, and
        ' no ORDER BY fixes which row that is.
        If Not dt Is Nothing AndAlso dt.Rows.Count > 0 Then
            Id = dt.Rows(0)("ID")
        End If
        Return Id
    End Function

    ''' <summary>
    ''' One Tab_Est register in the database Tab_Est table.
    ''' </summary>
    ''' <param name="Row">The row with the Tab_Est data.</param> 
    ''' <returns>[Object] Tab_Est object.</returns> 
    ''' <exception cref="ArgumentException">When the row is Nothing.</exception> 
    Protected Function GetTab_Est(ByVal Row As DataRow) As CLS_TabEstInfo
        Dim aTab_Est As CLS_TabEstInfo

        If Not Row Is Nothing Then
            aTab_Est = New CLS_TabEstInfo

            With aTab_Est
                ' ID, BOOKID and FILTER are copied only when not DBNull; otherwise the defaults of
                ' a new CLS_TabEstInfo remain.
                If Not IsDBNull(Row("ID")) Then
                    .Id = Row("ID")
                End If
                ' ToString turns DBNull into an empty string and Trim drops padding, so reading a
                ' row and passing it to Update writes the trimmed values back.
                .Code = Row("CODIGO").ToString.Trim
                .Description = Row("DESCRIPCION").ToString.Trim
                .TableName = Row("TABLA").ToString.Trim
                .Field1 = Row("FIELD1").ToString.Trim
                .Field2 = Row("FIELD2").ToString.Trim
                .Field3 = Row("FIELD3").ToString.Trim
                .Field4 = Row("FIELD4").ToString.Trim
                .Field5 = Row("FIELD5").ToString.Trim
                .Field6 = Row("FIELD6").ToString.Trim
                .Header1 = Row("TAB_HEADER1").ToString.Trim
                .Header2 = Row("TAB_HEADER2").ToString.Trim
                .Header3 = Row("TAB_HEADER3").ToString.Trim
                .Header4 = Row("TAB_HEADER4").ToString.Trim
                .Header5 = Row("TAB_HEADER5").ToString.Trim
                .Header6 = Row("TAB_HEADER6").ToString.Trim
                If Not IsDBNull(Row("BOOKID")) Then
                    .MultipleBookId = Row("BOOKID")
                End If
                ' Status is changed only for "0"; any other TAB_STATUS value, including NULL,
                ' keeps the default Status of a new CLS_TabEstInfo.
                If Row("TAB_STATUS").ToString.Trim = "0" Then
                    .Status = CLS_TabEstInfo.eStatus.InActivo
                End If
                If Not IsDBNull(Row("FILTER")) Then
                    .FilterId = Row("FILTER")
                End If
            End With
        Else
            Throw New ArgumentException("NOTAB_EST_IN_ROW")
        End If

        Return aTab_Est
    End Function

    ''' <summary>
    ''' Search the list of Tab_Est that satisfy the filter.
    ''' </summary>
    ''' <param name="TabEst">TabEst object to search</param> 
    ''' <returns>[List of Tab_Est] The list of Tab_Est objects found</returns> 
    Public Overridable Function FindBy(ByVal TabEst As CLS_TabEstInfo) As List(Of CLS_TabEstInfo)
        Dim Sql As String
        Dim oTabEst As CLS_TabEstInfo
        Dim def As CLS_TabEstInfo
        Dim dt As DataTable
        Dim Tab_Ests As List(Of CLS_TabEstInfo) = Nothing

        If Not TabEst Is Nothing Then
            ' Each criterion is compared with a freshly built CLS_TabEstInfo and becomes a
            ' condition only when it differs from that default, so a value equal to the default
            ' cannot be searched for. Example: a filter with only Code set to "5-NAME" produces "
            ' WHERE TAB_EST.CODIGO = '5-NAME'".
            def = New CLS_TabEstInfo
            Sql = String.Empty

            oTabEst = TabEst
            If oTabEst.MultipleBookId <> def.MultipleBookId Then
                ' The first condition is added without AND and every later one with AND, so the
                ' order of these blocks only sets the order of the terms.
                If Sql.Trim = String.Empty Then
                    Sql &= " TAB_EST.BOOKID = " & oTabEst.MultipleBookId
                Else
                    Sql &= " AND TAB_EST.BOOKID = " & oTabEst.MultipleBookId
                End If
            End If
            ' The comparison ignores case, so a text property that differs from the default only
            ' in letter case is not used as a filter.
            If String.Compare(oTabEst.Field1, def.Field1, True) <> 0 Then
                If Sql.Trim = String.Empty Then
                    Sql &= " TAB_EST.FIELD1 = '" & sqlEscape(oTabEst.Field1) & "'"
                Else
                    Sql &= " AND TAB_EST.FIELD1 = '" & sqlEscape(oTabEst.Field1) & "'"
                End If
            End If
            If String.Compare(oTabEst.Code, def.Code, True) <> 0 Then
                If Sql.Trim = String.Empty Then
                    Sql &= " TAB_EST.CODIGO = '" & sqlEscape(oTabEst.Code) & "'"
                Else
                    Sql &= " AND TAB_EST.CODIGO = '" & sqlEscape(oTabEst.Code) & "'"
                End If
            End If
            If String.Compare(oTabEst.Description, def.Description, True) <> 0 Then
                If Sql.Trim = String.Empty Then
                    Sql &= " TAB_EST.DESCRIPCION = '" & sqlEscape(oTabEst.Description) & "'"
                Else
                    Sql &= " AND TAB_EST.DESCRIPCION = '" & sqlEscape(oTabEst.Description) & "'"
                End If
            End If
            If String.Compare(oTabEst.Header1, def.Header1, True) <> 0 Then
                If Sql.Trim = String.Empty Then
                    Sql &= " TAB_EST.TAB_HEADER1 = '" & sqlEscape(oTabEst.Header1) & "'"
                Else
                    Sql &= " AND TAB_EST.TAB_HEADER1 = '" & sqlEscape(oTabEst.Header1) & "'"
                End If
            End If
            If oTabEst.Id <> def.Id Then
                If Sql.Trim = String.Empty Then
                    Sql &= " TAB_EST.ID = " & oTabEst.Id
                Else
                    Sql &= " AND TAB_EST.ID = " & oTabEst.Id
                End If
            End If
            If String.Compare(oTabEst.TableName, def.TableName, True) <> 0 Then
                If Sql.Trim = String.Empty Then
                    Sql &= " TAB_EST.TABLA = '" & sqlEscape(oTabEst.TableName) & "'"
                Else
                    Sql &= " AND TAB_EST.TABLA = '" & sqlEscape(oTabEst.TableName) & "'"
                End If
            End If
            If oTabEst.FilterId <> def.FilterId Then
                If Sql.Trim = String.Empty Then
                    Sql &= String.Format(" TAB_EST.FILTER = {0}", oTabEst.FilterId)
                Else
                    Sql &= String.Format(" AND TAB_EST.FILTER = {0}", oTabEst.FilterId)
                End If
            End If

            ' WHERE is prepended after all conditions are collected, when there is one.
            If Sql <> "" Then Sql = " WHERE" & Sql

            ' With no condition set there is no WHERE clause and the whole table is returned.
            dt = SqlHelper.ExecuteDatatable("SELECT TAB_EST.* FROM TAB_EST" & Sql, ConnectionString)

            ' No rows gives Nothing, not an empty list, so callers must check for Nothing as
            ' GetBindingId does.
            If Not dt Is Nothing AndAlso dt.Rows.Count > 0 Then
                Tab_Ests = New List(Of CLS_TabEstInfo)

                For Each row As DataRow In dt.Rows
                    Tab_Ests.Add(GetTab_Est(row))
                Next
            End If
        Else
            ' A Nothing filter shows a Windows Forms message box with the key text and returns
            ' Nothing instead of throwing.
            MessageBox.Show("NOTAB_EST_IN_FILTER")
        End If

        Return Tab_Ests
    End Function

    ''' <summary>
    ''' Finds or creates the TAB_EST row that binds a field of a book and returns its ID. Example:
    ''' BookName "SALES" whose book ID is 7 and FieldName "PRICE" give Code "7-PRICE" and
    ''' Description "SALES-TXT_FIELD_COMPLETENAME", with TableName from
    ''' Functions.GetHeaderTableName("SALES").
    ''' </summary>
    Public Function GetBindingId(BookName As String, FieldName As String, FieldDescription As String) As Integer
        Dim BindingId As Integer
        Dim Filter As CLS_TabEstInfo
        Dim DataBloque As CLS_Conf_Bloq
        Dim Tablename As String
        Dim ListFound As List(Of CLS_TabEstInfo)
        Dim BookId As Integer

        ' FieldDescription may be empty or Nothing, but a missing BookName or FieldName throws a
        ' plain Exception.
        If Not String.IsNullOrEmpty(BookName) AndAlso Not String.IsNullOrEmpty(FieldName) Then
            DataBloque = New CLS_Conf_Bloq()
            BookId = DataBloque.GetBookId(BookName)
            ' A book ID of 0 or less means the book was not resolved, and the method returns 0
            ' without touching TAB_EST.
            If BookId > 0 Then
                Filter = New CLS_TabEstInfo()
                Filter.Code = BookId & "-" & FieldName
                Filter.Description = String.Format("{0}-TXT_FIELD_COMPLETENAME", BookName)
                Tablename = Functions.GetHeaderTableName(BookName)
                Filter.TableName = Tablename
                Filter.Field1 = FieldName
                Filter.Header1 = FieldDescription
                ' FindBy matches on Code, Description, TableName and Field1, and also on Header1
                ' when FieldDescription differs from the default. The same field with a different
                ' description therefore misses the earlier row and leads to a new insert.
                ListFound = FindBy(Filter)
                If Not ListFound Is Nothing AndAlso ListFound.Count > 0 Then
                    ' With several matches the first returned row is taken.
                    BindingId = ListFound(0).Id
                Else
                    ' Insert returns the new identity, so the result is a row ID in both branches.
                    ' The inserted row keeps the default MultipleBookId, Status and FilterId of a
                    ' new CLS_TabEstInfo, because BookId is used only inside Code.
                    BindingId = Insert(Filter)
                End If
            End If
        Else
            Throw New Exception("ERROR_GET_BINDING_ID")
        End If

        Return BindingId
    End Function

End Class
End Namespace
