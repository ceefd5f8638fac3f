Option Explicit On
Option Strict On

Imports System.Collections.Generic
Imports System.Data
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.MINETRA.CoreFoundation.Welravia.EntityObjects
Namespace Welravia.DataLayer
    Public Class CLS_TASKLIST_DET

#Region "CONSTRUCTOR"
        ''' <summary>
        ''' Takes the connection string from the global configuration only when that configuration
        ''' exists and its Welravia connection string is not empty; otherwise ConnectionString stays
        ''' Nothing and must be assigned before any data method is called.
        ''' </summary>
        Public Sub New()
            If ((Not (PROCNASA.GLOBAL.CONFIG) Is Nothing) AndAlso Not String.IsNullOrEmpty(PROCNASA.GLOBAL.CONFIG.WelraviaConnectionString)) Then
                Me.ConnectionString = PROCNASA.GLOBAL.CONFIG.WelraviaConnectionString
            End If
        End Sub
#End Region

#Region "PROPIEDADES"
        ''' <summary>
        ''' Connection string passed to every SqlHelper call in this class; it can be replaced after
        ''' construction to target another database.
        ''' </summary>
        Public Property ConnectionString As String
#End Region

#Region "METODOS"
        ''' <summary>
        ''' Adds one detail row for a task list, taking every column value from the given item;
        ''' Last_Execution is not written here, so it keeps whatever the table gives it.
        ''' </summary>
        Public Function Insert(TaskItemInfo As CLS_TaskItemInfo) As Integer
            Try
                If Not TaskItemInfo Is Nothing Then
                    With TaskItemInfo
                        ' The text columns are passed through sqlEscape and placed inside single
                        ' quotes, while the numeric columns are concatenated as plain numbers; the
                        ' result is whatever scalar the helper returns, converted with CInt.
                        Return CInt(LORVAVEX.PROCNASA.DataAccess.SqlHelper.ExecuteScalar(("INSERT INTO CNF_TaskList_Det " +
                        "(TaskList_Id,Item_Id,Item_Description,Item_Type_Id,Item_Param,Item_Order,Next_Item_Succ,Next_Item_Fail,Enabled_Status,Execution_Status,InputVariables,OutputVariables) " +
                        "VALUES(" & .TaskListId & "," & .ItemId & ",'" & PROCNASA.Funciones.sqlEscape(.ItemDescription) & "'," & .ItemTypeId & ",'" & PROCNASA.Funciones.sqlEscape(.ItemParam) & "'," & .ItemOrder & "," & .NextItemSucc & "," & .NextItemFail & "," & .EnabledStatus & "," & .ExecutionStatus & ",'" + PROCNASA.Funciones.sqlEscape(.InputVariables) + "','" + PROCNASA.Funciones.sqlEscape(.OutputVariables) + "')"), Me.ConnectionString))
                    End With
                Else
                    ' This exception is raised inside the Try, so the Catch below also catches it
                    ' and the caller receives it with the insertion error prefix added.
                    Throw New Exception("El parametro TaskItemInfo es nulo")
                End If
            Catch ex As Exception
                ' Each method in this class handles errors the same way: it writes the message to
                ' the console and throws a new plain Exception that carries only the message text,
                ' so the original exception type and inner exception are not passed on.
                Dim msg As String = String.Format("Ha ocurrido un error durante la inserción del elemento del listado: {0}", ex.Message)
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try
        End Function

        ''' <summary>
        ''' Rewrites an existing detail row, which is located by the pair TaskList_Id and
        ''' Item_Order; the method returns how many rows the update changed.
        ''' </summary>
        Public Function Update(ByVal TaskItem As CLS_TaskItemInfo) As Integer
            Try
                If Not TaskItem Is Nothing Then
                    With TaskItem
                        ' Placeholders {0} and {5} appear in both SET and WHERE, so the key
                        ' columns are written back with their current values and the key cannot
                        ' change through this call. The trailing SELECT @@ROWCOUNT makes the
                        ' scalar the affected row count, for example 0 when no row has that list
                        ' id and order.
                        Return CInt(PROCNASA.DataAccess.SqlHelper.ExecuteScalar(String.Format("UPDATE CNF_TaskList_Det SET TaskList_Id = {0},Item_Id = {1},Item_Description = '{2}',Item_Type_Id = {3},Item_Param = '{4}',Item_Order = {5},Next_Item_Succ = {6},Next_Item_Fail = {7},Enabled_Status = {8},Execution_Status = {9},InputVariables = '{10}',OutputVariables = '{11}' WHERE TaskList_Id = {0} AND Item_Order = {5}; SELECT @@ROWCOUNT",
                                        .TaskListId, .ItemId, PROCNASA.Funciones.sqlEscape(.ItemDescription), .ItemTypeId, PROCNASA.Funciones.sqlEscape(.ItemParam), .ItemOrder, .NextItemSucc, .NextItemFail, .EnabledStatus, .ExecutionStatus, PROCNASA.Funciones.sqlEscape(.InputVariables), PROCNASA.Funciones.sqlEscape(.OutputVariables)), Me.ConnectionString))
                    End With
                Else
                    Throw New Exception("El parametro a actualizar es nulo")
                End If
            Catch ex As Exception
                Dim msg As String = String.Format("Ha ocurrido un error al actualizar la tarea programada: {0}", ex.Message)
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try
        End Function

        Public Function Delete(TaskListId As Integer, ItemOrder As Integer) As Integer
            Try
                Return CInt(PROCNASA.DataAccess.SqlHelper.ExecuteScalar(String.Format("DELETE FROM CNF_TaskList_Det WHERE TaskList_Id = {0} AND Item_Order = {1}; SELECT @@ROWCOUNT", TaskListId, ItemOrder), Me.ConnectionString))
            Catch ex As Exception
                Dim msg As String = String.Format("Ha ocurrido un error al intentar eliminar el elemento: {0}", ex.Message)
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try
        End Function

        ''' <summary>
        ''' Loads a single item by task list id and item order; returns Nothing when no row matches,
        ''' and if several rows match, only the first is mapped.
        ''' </summary>
        Public Function GetTaskListItem(TaskList_id As Integer, Item_Order As Integer) As CLS_TaskItemInfo
            Dim ti As CLS_TaskItemInfo = Nothing
            Try
                Dim dt As DataTable = LORVAVEX.PROCNASA.DataAccess.SqlHelper.ExecuteDatatable(String.Format("SELECT * FROM CNF_TaskList_Det WHERE TaskList_Id = {0} AND Item_Order = {1} ", TaskList_id, Item_Order), Me.ConnectionString)
                If Not dt Is Nothing AndAlso dt.Rows.Count > 0 Then
                    ' Hands the row to the DataRow overload below, so both lookups share one
                    ' column-to-property mapping.
                    ti = Me.GetTaskListItem(dt.Rows(0))
                End If
            Catch ex As Exception
                Dim msg As String = (String.Format("Ha ocurrido un error durante la consulta de elementos: {0}", ex.Message))
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try
            Return (ti)
        End Function

        ''' <summary>
        ''' Maps one row from CNF_TaskList_Det or VWE_TASKLIST_DET onto a new CLS_TaskItemInfo; the
        ''' row must contain every column named here, or the lookup throws and the error is wrapped.
        ''' </summary>
        Public Function GetTaskListItem(ByVal Row As DataRow) As CLS_TaskItemInfo
            Try
                If Not Row Is Nothing Then
                    Dim ti As New CLS_TaskItemInfo
                    With ti
                        ' Numeric and date columns are assigned only when they are not DBNull, so
                        ' a null column leaves the property at the default value of
                        ' CLS_TaskItemInfo.
                        If Not IsDBNull(Row("TaskList_Id")) Then
                            .TaskListId = CInt(Row("TaskList_Id"))
                        End If
                        If Not IsDBNull(Row("Item_Id")) Then
                            .ItemId = CInt(Row("Item_Id"))
                        End If

                        ' Text columns are converted with ToString and trimmed without a DBNull
                        ' check; a null value becomes an empty string because DBNull.ToString
                        ' returns one.
                        .ItemDescription = (Row("Item_Description").ToString.Trim)
                        If Not IsDBNull(Row("Item_Type_Id")) Then
                            .ItemTypeId = CInt(Row("Item_Type_Id"))
                        End If

                        .ItemParam = Row("Item_Param").ToString.Trim

                        If Not IsDBNull(Row("Item_Order")) Then
                            .ItemOrder = CInt(Row("Item_Order"))
                        End If

                        If Not IsDBNull(Row("Next_Item_Succ")) Then
                            .NextItemSucc = CInt(Row("Next_Item_Succ"))
                        End If

                        If Not IsDBNull(Row("Next_Item_Fail")) Then
                            .NextItemFail = CInt(Row("Next_Item_Fail"))
                        End If

                        If Not IsDBNull(Row("Enabled_Status")) Then
                            .EnabledStatus = CInt(Row("Enabled_Status"))
                        End If

                        If Not IsDBNull(Row("Execution_Status")) Then
                            .ExecutionStatus = CInt(Row("Execution_Status"))
                        End If

                        If Not IsDBNull(Row("Last_Execution")) Then
                            ' Last_Execution is read here even though Insert and Update never
                            ' write it, so its value comes only from the database.
                            .LastExecution = CDate(Row("Last_Execution"))
                        End If

                        .InputVariables = Row("InputVariables").ToString.Trim

                        .OutputVariables = Row("OutputVariables").ToString.Trim
                    End With
                    Return ti
                Else
                    Throw New Exception("La fila datarow pasada como parametros es nula.")
                End If
            Catch ex As Exception
                Dim msg As String = (String.Format("Ha ocurrido un error durante la consulta de elementos: {0}", ex.Message))
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try
        End Function

        ''' <summary>
        ''' Runs a query-by-example search. Each property of the given item is compared with a
        ''' freshly constructed CLS_TaskItemInfo, and only the properties that differ become filter
        ''' conditions. As a result, a search cannot filter on a value that equals the default.
        ''' </summary>
        Public Function FindBy(TaskItem As CLS_TaskItemInfo) As List(Of CLS_TaskItemInfo)
            Dim procedures As List(Of CLS_TaskItemInfo) = Nothing
            Try
                If Not TaskItem Is Nothing Then
                    ' The default instance is the reference for "not set"; if the defaults of
                    ' CLS_TaskItemInfo change, the set of filters a caller triggers changes with
                    ' them.
                    Dim def_item As New CLS_TaskItemInfo
                    Dim cmd As String = String.Empty
                    If TaskItem.EnabledStatus <> def_item.EnabledStatus Then
                        ' The first condition is added without a leading AND and each later one
                        ' with it; the clauses therefore appear in the fixed order of these
                        ' blocks, not in the order the caller set the properties.
                        If cmd.Trim = String.Empty Then
                            cmd += String.Format("Enabled_Status = {0}", TaskItem.EnabledStatus)
                        Else
                            cmd += String.Format(" AND Enabled_Status = {0}", TaskItem.EnabledStatus)
                        End If
                    End If

                    ' Text properties use a case-insensitive comparison against the default and
                    ' become substring matches through LIKE '%value%', with single quotes doubled;
                    ' the LIKE itself follows the database collation.
                    If String.Compare(TaskItem.ItemDescription, def_item.ItemDescription, True) <> 0 Then
                        If cmd.Trim = String.Empty Then
                            cmd += String.Format("Item_Description LIKE '%{0}%'", Replace(TaskItem.ItemDescription, "'", "''"))
                        Else
                            cmd += String.Format(" AND Item_Description LIKE '%{0}%'", Replace(TaskItem.ItemDescription, "'", "''"))
                        End If
                    End If

                    ' Integer properties become exact equality tests. For example, if only
                    ' EnabledStatus = 1 and ItemOrder = 3 differ from the defaults, cmd ends as
                    ' "Enabled_Status = 1 AND Item_Order = 3".
                    If TaskItem.ItemId <> def_item.ItemId Then
                        If cmd.Trim = String.Empty Then
                            cmd += "Item_Id = " & TaskItem.ItemId
                        Else
                            cmd += " AND Item_Id = " & TaskItem.ItemId
                        End If
                    End If

                    If TaskItem.ItemOrder <> def_item.ItemOrder Then
                        If cmd.Trim = String.Empty Then
                            cmd += "Item_Order = " & TaskItem.ItemOrder
                        Else
                            cmd += " AND Item_Order = " & TaskItem.ItemOrder
                        End If
                    End If

                    If TaskItem.NextItemFail <> def_item.NextItemFail Then
                        If cmd.Trim = String.Empty Then
                            cmd += "Next_Item_Fail = " & TaskItem.NextItemFail
                        Else
                            cmd += " AND Next_Item_Fail = " & TaskItem.NextItemFail
                        End If
                    End If

                    If TaskItem.NextItemSucc <> def_item.NextItemSucc Then
                        If cmd.Trim = String.Empty Then
                            cmd += "Next_Item_Succ = " & TaskItem.NextItemSucc
                        Else
                            cmd += " AND Next_Item_Succ = " & TaskItem.NextItemSucc
                        End If
                    End If

                    If TaskItem.ItemTypeId <> def_item.ItemTypeId Then
                        If cmd.Trim = String.Empty Then
                            cmd += "Item_Type_Id = " & TaskItem.ItemTypeId
                        Else
                            cmd += " AND Item_Type_Id = " & TaskItem.ItemTypeId
                        End If
                    End If

                    If String.Compare(TaskItem.OutputVariables, def_item.OutputVariables, True) <> 0 Then
                        If cmd.Trim = String.Empty Then
                            cmd += String.Format("OutputVariables LIKE '%{0}%'", Replace(TaskItem.OutputVariables, "'", "''"))
                        Else
                            cmd += String.Format(" AND OutputVariables LIKE '%{0}%'", Replace(TaskItem.OutputVariables, "'", "''"))
                        End If
                    End If

                    If String.Compare(TaskItem.InputVariables, def_item.InputVariables, True) <> 0 Then
                        If cmd.Trim = String.Empty Then
                            cmd += String.Format("InputVariables LIKE '%{0}%'", Replace(TaskItem.InputVariables, "'", "''"))
                        Else
                            cmd += String.Format(" AND InputVariables LIKE '%{0}%'", Replace(TaskItem.InputVariables, "'", "''"))
                        End If
                    End If

                    If String.Compare(TaskItem.ItemParam, def_item.ItemParam, True) <> 0 Then
                        If cmd.Trim = String.Empty Then
                            cmd += String.Format("Item_Param LIKE '%{0}%'", Replace(TaskItem.ItemParam, "'", "''"))
                        Else
                            cmd += String.Format(" AND Item_Param LIKE '%{0}%'", Replace(TaskItem.ItemParam, "'", "''"))
                        End If
                    End If

                    If TaskItem.ExecutionStatus <> def_item.ExecutionStatus Then
                        If cmd.Trim = String.Empty Then
                            cmd += "Execution_Status = " & TaskItem.ExecutionStatus
                        Else
                            cmd += " AND Execution_Status = " & TaskItem.ExecutionStatus
                        End If
                    End If

                    ' TaskListId is checked last, so with the example above plus TaskListId = 7
                    ' the filter ends with " AND TaskList_Id = 7".
                    If TaskItem.TaskListId <> def_item.TaskListId Then
                        If cmd.Trim = String.Empty Then
                            cmd += "TaskList_Id = " & TaskItem.TaskListId
                        Else
                            cmd += " AND TaskList_Id = " & TaskItem.TaskListId
                        End If
                    End If

                    ' WHERE is added only when at least one condition was built; an item left
                    ' entirely at its defaults selects every row in the view.
                    If cmd.Trim <> String.Empty Then
                        cmd = (" WHERE " & cmd)
                    End If

                    ' The search reads from the view VWE_TASKLIST_DET instead of the base table,
                    ' so that view must expose every column the DataRow mapper reads.
                    Dim dt As DataTable = LORVAVEX.PROCNASA.DataAccess.SqlHelper.ExecuteDatatable(String.Format("SELECT * FROM VWE_TASKLIST_DET {0}", cmd), Me.ConnectionString)
                    ' When the query returns no rows, procedures stays Nothing, so callers receive
                    ' Nothing rather than an empty list and must check for it.
                    If Not dt Is Nothing AndAlso dt.Rows.Count > 0 Then
                        Dim results As New List(Of CLS_TaskItemInfo)
                        For Each Row As DataRow In dt.Rows
                            results.Add(Me.GetTaskListItem(Row))
                        Next
                        procedures = (results)
                    End If
                Else
                    Throw New Exception("El parametro a consultar es nulo")
                End If
            Catch ex As Exception
                Dim msg As String = String.Format("Ha ocurrido un error durante la consulta de elementos. Error: {0}", ex.Message)
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try
            Return (procedures)
        End Function

        ''' <summary>
        ''' Deletes all detail rows of one task list, using a shared statement from SQLSentences
        ''' followed by a WHERE on TaskList_Id; it returns True on success and otherwise throws, so
        ''' False is never returned.
        ''' </summary>
        Public Function ClearItems(TaskListId As Integer) As Boolean
            Try
                ' ExecuteNonQuery is used because no row count is reported back; an empty task
                ' list is still treated as success.
                LORVAVEX.PROCNASA.DataAccess.SqlHelper.ExecuteNonQuery(String.Format("{0} WHERE TaskList_Id = {1}", Welravia.SQLSentences.Sql_delete_cnf_tasklist_det, TaskListId), Me.ConnectionString)
                Return True
            Catch ex As Exception
                Dim msg As String = String.Format("Ha ocurrido un error durante la limpieza del listado. Error: {0}", ex.Message)
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try
        End Function
#End Region
    End Class
End Namespace
