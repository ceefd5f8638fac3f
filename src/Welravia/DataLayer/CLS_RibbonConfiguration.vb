' Manages ribbon configuration rows in F_CFG_RIBBON_ITEM and reads menu options from F_CFG_MENU
' and f_cfg_menu_prog. Rows form a tree through ParentId, with ItemType 1 rows queried as pages, 2
' as groups under a page and 3 as items under a group. Each method builds SQL text, wrapping
' values in SqlText or SqlIdentifier, and runs it through SqlHelper on the ConnectionString filled
' by the constructor. Insert and update methods write single rows, GetEntityObject maps a row back
' to an entity, and the RibbonRemove and RibbonFix methods prune items and groups that no longer
' match the current options, after which empty groups and pages can be deleted.
Imports System.Data
Imports System.Data.SqlClient
Imports LORVAVEX.MINETRA.CoreFoundation.Welravia.EntityObjects
Imports LORVAVEX.MINETRA.CoreFoundation.Welravia.EntityObjects.CLS_RibbonConfigurationInfo

Namespace Welravia.DataLayer

    Public Class CLS_RibbonConfiguration

        Dim da As SqlDataAdapter
        Dim cb As SqlCommandBuilder
        Public Property ConnectionString As String
        ''' <summary>
        ''' ConnectionString stays Nothing when the global configuration or its Welravia connection
        ''' string is missing, and every query except RibbonRemoveEmptyGroups then depends on the
        ''' caller assigning it.
        ''' </summary>
        Public Sub New()
            If LORVAVEX.PROCNASA.GLOBAL.CONFIG Is Nothing = False AndAlso String.IsNullOrEmpty(LORVAVEX.PROCNASA.GLOBAL.CONFIG.WelraviaConnectionString) = False Then
                ConnectionString = LORVAVEX.PROCNASA.GLOBAL.CONFIG.WelraviaConnectionString
            End If
        End Sub
        ''' <summary>
        ''' Returns every F_CFG_MENU row with Id below 2500; GetOptionMenu() returns the same rows,
        ''' since its AppendLine only adds a trailing line break.
        ''' </summary>
        Public Function GetSimpleTable() As DataTable
            Dim Query As String = "SELECT * FROM F_CFG_MENU where Id < 2500"
            Return LORVAVEX.PROCNASA.DataAccess.SqlHelper.ExecuteDatatable(Query, Me.ConnectionString)
        End Function
        Public Function GetUnassignedOptionMenu() As DataTable
            Dim Query As New System.Text.StringBuilder("SELECT * FROM F_CFG_MENU where Id < 2500")
            Query.AppendLine()
            ' Keeps only menus not referenced as menu_id in f_cfg_menu_prog; if that column holds
            ' any NULL, NOT IN matches nothing and the table comes back empty.
            Query.AppendLine("And  Id not in(select menu_id from f_cfg_menu_prog)")
            Return LORVAVEX.PROCNASA.DataAccess.SqlHelper.ExecuteDatatable(Query.ToString, Me.ConnectionString)
        End Function
        Public Function PageAlreadyExists(PageName As String) As Boolean
            Dim Query As New System.Text.StringBuilder
            ' Only {0} and {1} are used here and the extra arguments are ignored. The next line
            ' uses {2} and {3}, so a page matches on name, ItemType other than 0, no parent, and a
            ' non-empty ProgramCode.
            Query.AppendLine(String.Format("SELECT count(*) FROM " & TABLE_NAME & " Where {0}='{1}'", FieldNames.Descripcion, SqlText(PageName), FieldNames.ProgramCode, SqlText(PageName), FieldNames.ItemType, 0))
            Query.AppendLine(String.Format("And {2}<>'{3}'", FieldNames.Descripcion, SqlText(PageName), FieldNames.ItemType, 0))
            Query.AppendLine("and isnull(ParentId,0)=0")
            Query.AppendLine("and isnull(PROGRAMCODE,'')<>''")

            Dim Result As Object = LORVAVEX.PROCNASA.DataAccess.SqlHelper.ExecuteScalar(Query.ToString, Me.ConnectionString)
            ' A zero count, a Nothing result or a non-numeric scalar all give False.
            If Result IsNot Nothing AndAlso IsNumeric(Result) AndAlso CInt(Result) > 0 Then
                Return True
            Else
                Return False
            End If
        End Function
        Public Function GetOptionMenu() As DataTable
            Dim Query As New System.Text.StringBuilder("SELECT * FROM F_CFG_MENU where Id < 2500")
            Query.AppendLine()
            Return LORVAVEX.PROCNASA.DataAccess.SqlHelper.ExecuteDatatable(Query.ToString, Me.ConnectionString)
        End Function
        Public Function UpdateChild(RibbonConfigurationInfo As CLS_RibbonConfigurationInfo) As Integer
            Try
                If RibbonConfigurationInfo IsNot Nothing Then
                    Dim Params = RibbonConfigurationInfo
                    Dim Query As New System.Text.StringBuilder("UPDATE F_CFG_RIBBON_ITEM SET ")
                    Query.AppendLine()
                    ' Unlike UpdateParent, this also writes MenuOptionId; every line but the last
                    ' ends in a comma so the SET list stays valid SQL.
                    Query.AppendLine(String.Format("{0}={1},", FieldNames.ParentId, Params.ParentId))
                    Query.AppendLine(String.Format("{0}='{1}',", FieldNames.Descripcion, SqlText(Params.Descripcion)))
                    Query.AppendLine(String.Format("{0}={1},", FieldNames.[Order], Params.Order))
                    Query.AppendLine(String.Format("{0}={1},", FieldNames.ItemType, Params.ItemType))
                    Query.AppendLine(String.Format("{0}='{1}',", FieldNames.ProgramCode, SqlText(Params.ProgramCode)))
                    Query.AppendLine(String.Format("{0}={1}", FieldNames.MenuOptionId, Params.MenuOptionId))
                    Query.AppendLine(String.Format("WHERE {0}={1}", FieldNames.Id, Params.Id))

                    ' The scalar result is discarded and the entity's own Id is returned, so the
                    ' return value does not show whether any row matched.
                    LORVAVEX.PROCNASA.DataAccess.SqlHelper.ExecuteScalar(Query.ToString, Me.ConnectionString)
                    Return RibbonConfigurationInfo.Id
                End If
                ' Return Nothing in an Integer function yields 0, so a Nothing argument returns 0
                ' instead of throwing.
                Return Nothing
            Catch ex As Exception
                Throw New Exception(String.Format("ERROR AL ACTUALIZAR RIBBON PAGE: {0}", ex.Message))
            End Try
        End Function
        Public Function InsertChild(RibbonConfigurationInfo As CLS_RibbonConfigurationInfo) As Integer
            ' Id starts at 0 and is returned unchanged for a Nothing argument; there is no Try
            ' block, so database errors reach the caller unwrapped.
            Dim Id As Integer = Nothing
            If RibbonConfigurationInfo Is Nothing = False Then
                Dim Params = RibbonConfigurationInfo
                ' VALUES is positional: ParentId, Descripcion, MenuOptionId, Order, ItemType and
                ' ProgramCode must follow the table's column order after Id, and SCOPE_IDENTITY
                ' returns the new Id, converted implicitly to Integer.
                Id = LORVAVEX.PROCNASA.DataAccess.SqlHelper.ExecuteScalar("INSERT INTO F_CFG_RIBBON_ITEM " & String.Format("VALUES({0}, '{1}',{2}, {3},{4}, '{5}'); SELECT SCOPE_IDENTITY()", Params.ParentId, SqlText(Params.Descripcion), Params.MenuOptionId, Params.Order, Params.ItemType, SqlText(Params.ProgramCode)), Me.ConnectionString)
            End If
            Return Id
        End Function
        Public Function UpdateParent(RibbonConfigurationInfo As CLS_RibbonConfigurationInfo) As Integer
            Try
                If RibbonConfigurationInfo IsNot Nothing Then
                    Dim Params = RibbonConfigurationInfo
                    Dim Query As New System.Text.StringBuilder("UPDATE F_CFG_RIBBON_ITEM SET ")
                    Query.AppendLine()
                    Query.AppendLine(String.Format("{0}={1},", FieldNames.ParentId, Params.ParentId))
                    Query.AppendLine(String.Format("{0}='{1}',", FieldNames.Descripcion, SqlText(Params.Descripcion)))
                    Query.AppendLine(String.Format("{0}={1},", FieldNames.[Order], Params.Order))
                    Query.AppendLine(String.Format("{0}={1},", FieldNames.ItemType, Params.ItemType))
                    ' MenuOptionId is left out of the SET list, so its stored value is kept.
                    Query.AppendLine(String.Format("{0}='{1}'", FieldNames.ProgramCode, SqlText(Params.ProgramCode)))
                    Query.AppendLine(String.Format("WHERE {0}={1}", FieldNames.Id, Params.Id))

                    LORVAVEX.PROCNASA.DataAccess.SqlHelper.ExecuteScalar(Query.ToString, Me.ConnectionString)
                    Return RibbonConfigurationInfo.Id
                End If
                Return Nothing
            Catch ex As Exception
                Throw New Exception(String.Format("ERROR AL ACTUALIZAR RIBBON PAGE: {0}", ex.Message))
            End Try
        End Function
        Public Function InsertParent(RibbonConfigurationInfo As CLS_RibbonConfigurationInfo) As Integer
            Dim Id As Integer = Nothing
            If RibbonConfigurationInfo Is Nothing = False Then
                Dim Params = RibbonConfigurationInfo
                ' Same positional insert as InsertChild, with a NULL MenuOptionId.
                Id = LORVAVEX.PROCNASA.DataAccess.SqlHelper.ExecuteScalar("INSERT INTO F_CFG_RIBBON_ITEM " & String.Format("VALUES({0}, '{1}',NULL,{2},{3}, '{4}'); SELECT SCOPE_IDENTITY()", Params.ParentId, SqlText(Params.Descripcion), Params.Order, Params.ItemType, SqlText(Params.ProgramCode)), Me.ConnectionString)
            End If
            Return Id
        End Function
        ''' <summary>
        ''' The untyped arguments arrive as Opcion then ProgramCode, the reverse of their order in
        ''' the WHERE clause; when no row matches, the Nothing scalar converts to 0.
        ''' </summary>
        Public Function GetOptionMenu(Opcion, ProgramCode) As Integer
            Return LORVAVEX.PROCNASA.DataAccess.SqlHelper.ExecuteScalar(String.Format("select menu_id from f_cfg_menu_prog where program_code='{0}' and Opcion='{1}'", SqlText(ProgramCode), SqlText(Opcion)), Me.ConnectionString)
        End Function
        Public Function GetPageConfiguration(PageName As String, Optional ProgramCode As String = Nothing)

            ' A blank page name returns Nothing without querying; the function has no declared
            ' type, so callers otherwise receive an Object holding a DataTable.
            If String.IsNullOrWhiteSpace(PageName) Then
                Return Nothing
            End If

            Dim Condition As String = String.Empty
            If String.IsNullOrWhiteSpace(ProgramCode) = False Then
                ' The optional ProgramCode narrows only the inner lookup of the page by
                ' description.
                Condition = String.Format(" and ProgramCode='{0}'", SqlText(ProgramCode))
            End If
            Dim Cmd As String = String.Empty

            ' Columns come out as page Id and Descripcion, then group Descripcion, Id, ItemType,
            ' MenuOptionId, Order and ProgramCode, so code reading them by position depends on
            ' this order.
            Cmd += String.Format("SELECT rp." & FieldNames.Id & ", rp." & FieldNames.Descripcion & ", rg." & FieldNames.Descripcion & ", rg." & FieldNames.Id & ", rg." & FieldNames.ItemType & ", rg." & FieldNames.MenuOptionId & ", rg." & FieldNames.[Order] & ", rg." & FieldNames.ProgramCode & " FROM {0} rp", TABLE_NAME)
            Cmd += String.Format(" INNER JOIN (Select Id from {2} where " & FieldNames.Descripcion & "='{0}'{1}) as pg ON rp.Id = pg.Id", SqlText(PageName), Condition, TABLE_NAME)
            ' The left join keeps a page with no groups as one row whose group columns are null.
            Cmd += String.Format(" LEFT JOIN (Select * from {0} where " & FieldNames.ItemType & "='2') as rg ON rp.Id = rg.ParentId", TABLE_NAME)
            ' The ri join adds no columns but repeats each group row once per ItemType 3 child, so
            ' a group with three items yields three identical rows.
            Cmd += String.Format(" LEFT JOIN (Select * from {0} where " & FieldNames.ItemType & "='3') as ri ON rg.Id = ri.ParentId", TABLE_NAME)
            ' Only ItemType 1 rows survive as pages, even if the description also matches a group
            ' or item; rows sort by page Id then group Id, not by Order.
            Cmd += String.Format(" WHERE rp." & FieldNames.ItemType & "='1' ORDER BY rp." & FieldNames.Id & ", rg." & FieldNames.Id, TABLE_NAME)
            Cmd += vbCrLf
            Return LORVAVEX.PROCNASA.DataAccess.SqlHelper.ExecuteDatatable(Cmd, Me.ConnectionString)
        End Function
        Public Function RibbonGetElementId(ProgramCode As String, ItemType As Integer, Description As String, ParentId As Integer)
            ' ParentId is compared with =, so a row whose ParentId is NULL is never found, even
            ' when 0 is passed.
            Return LORVAVEX.PROCNASA.DataAccess.SqlHelper.ExecuteScalar(String.Format("SELECT " & FieldNames.Id & " FROM " & TABLE_NAME & " where ProgramCode='{0}' and ItemType={1} and " & FieldNames.Descripcion & "='{2}' and ParentId={3}", SqlText(ProgramCode), ItemType, SqlText(Description), ParentId), Me.ConnectionString)
        End Function
        Public Function RibbonGetFieldValue(Id, FieldName)
            ' SqlIdentifier brackets the column name, so Order becomes [Order] and any ']' inside
            ' is doubled; the Id is compared as a quoted literal.
            Return LORVAVEX.PROCNASA.DataAccess.SqlHelper.ExecuteScalar(String.Format("SELECT {0} FROM " & TABLE_NAME & " where " & FieldNames.Id & "='{1}'", SqlIdentifier(FieldName), SqlText(Id)), Me.ConnectionString)
        End Function
        Public Function RibbonUpdateOrder(Id, Order)
            ' Order and Id are both sent as quoted literals and left to SQL Server to convert.
            Return LORVAVEX.PROCNASA.DataAccess.SqlHelper.ExecuteNonQuery(String.Format("UPDATE " & TABLE_NAME & " SET " & FieldNames.[Order] & "='{0}' WHERE " & FieldNames.Id & " = '{1}'", SqlText(Order), SqlText(Id)), Me.ConnectionString)
        End Function
        Public Function RibbonGetElementById(Id As Integer) As CLS_RibbonConfigurationInfo
            Try
                Dim dt As DataTable = LORVAVEX.PROCNASA.DataAccess.SqlHelper.ExecuteDatatable(String.Format("Select * from " & TABLE_NAME & " Where " & FieldNames.Id & " = '{0}'", Id), Me.ConnectionString)
                If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
                    Return GetEntityObject(dt.Rows(0))
                End If
                Return Nothing
            Catch ex As Exception
                Throw New Exception(String.Format("ERROR AL OBTENER DATOS: {0}", ex.Message))
            End Try
        End Function
        Public Function GetEntityObject(Row As DataRow) As CLS_RibbonConfigurationInfo
            Dim Ribbon As CLS_RibbonConfigurationInfo = Nothing
            Try
                If Row IsNot Nothing Then
                    With Row
                        ' IIf evaluates both branches, which is harmless here since each reads the
                        ' same column; DBNull numbers become 0, DBNull text becomes Nothing, and
                        ' the Object results are converted on assignment to the property types.
                        Ribbon = New CLS_RibbonConfigurationInfo With _
                        {
                            .Id = IIf(Row(FieldNames.Id) Is DBNull.Value = False, Row(FieldNames.Id), 0),
                            .Descripcion = IIf(Row(FieldNames.Descripcion) Is DBNull.Value = False, Row(FieldNames.Descripcion), Nothing),
                            .ItemType = IIf(Row(FieldNames.ItemType) Is DBNull.Value = False, Row(FieldNames.ItemType), 0),
                            .Order = IIf(Row(FieldNames.Order) Is DBNull.Value = False, Row(FieldNames.Order), 0),
                            .MenuOptionId = IIf(Row(FieldNames.MenuOptionId) Is DBNull.Value = False, Row(FieldNames.MenuOptionId), 0),
                            .ParentId = IIf(Row(FieldNames.ParentId) Is DBNull.Value = False, Row(FieldNames.ParentId), 0),
                            .ProgramCode = IIf(Row(FieldNames.ProgramCode) Is DBNull.Value = False, Row(FieldNames.ProgramCode), Nothing)
                            }
                    End With
                End If
                ' A Nothing row returns Nothing; a column missing from the row throws and is
                ' rewrapped below with only its message.
                Return Ribbon
            Catch ex As Exception
                Throw New Exception(String.Format("ERROR OBTENIENDO LA TABLA DE CONFIGURACION DEL RIBBON: {0}", ex.Message))
            End Try
        End Function
        Public Sub RibbonRemoveEmptyGroups(PageId As Integer)
            Dim Sentence As String = String.Empty

            Sentence += "delete  from F_CFG_RIBBON_ITEM"
            ' Deletes ItemType 2 rows under the page that no row names as parent, that is groups
            ' with no children; ISNULL keeps NULL ParentIds out of the subquery, since one NULL
            ' there would make NOT IN match no row.
            Sentence += String.Format(" where Id not in (SELECT ISNULL(ParentId, 0) FROM F_CFG_RIBBON_ITEM) And ParentId = {0}", PageId)
            Sentence += " And itemType=2"


            ' This statement runs on the global configured connection string directly, so a
            ' ConnectionString assigned on the instance is not used here.
            LORVAVEX.PROCNASA.DataAccess.SqlHelper.ExecuteNonQuery(Sentence, LORVAVEX.PROCNASA.GLOBAL.CONFIG.WelraviaConnectionString)

        End Sub
        Public Sub RibbonRemoveMissingItems(GroupId As Integer, CurrentOptionsList As List(Of String))
            Dim Values As String = String.Empty
            If CurrentOptionsList IsNot Nothing AndAlso CurrentOptionsList.Count > 0 Then
                For Each s As String In CurrentOptionsList
                    If String.IsNullOrWhiteSpace(Values) = False Then
                        Values += ","
                    End If
                    ' Each option is quoted and joined, so {A, it's} becomes 'A','it''s'; the
                    ' comma is added only once Values already holds text.
                    Values += String.Format("'{0}'", SqlText(s))
                Next
            End If
            If String.IsNullOrWhiteSpace(Values) Then
                ' A null or empty list becomes '' so the IN clause stays valid SQL.
                Values = "''"
            End If

            ' Deletes ItemType 3 children of the group whose MenuOptionId is not among the
            ' menu_ids mapped to the listed options, under any program code; with the '' fallback
            ' every such child goes unless some row has Opcion '', and children with a NULL
            ' MenuOptionId compare as unknown and are kept.
            Dim Sentence As String = String.Format("delete  from {1} where " & FieldNames.ParentId & "='{0}'", GroupId, TABLE_NAME) +
                                     String.Format(" and " & FieldNames.MenuOptionId & " not in (SELECT menu_id FROM f_cfg_menu_prog WHERE", TABLE_NAME)
            Sentence += String.Format(" Opcion in ({0})) And itemType=3", Values, TABLE_NAME)
            Sentence += vbCrLf

            LORVAVEX.PROCNASA.DataAccess.SqlHelper.ExecuteNonQuery(Sentence, Me.ConnectionString)


        End Sub

        Public Sub RibbonFixGroupProgramCode(PageId As Integer, ProgramCode As String)
            ' Deletes the page's groups whose ProgramCode differs from the one given; a group with
            ' a NULL ProgramCode compares as unknown and is kept.
            LORVAVEX.PROCNASA.DataAccess.SqlHelper.ExecuteNonQuery(String.Format("delete  from F_CFG_RIBBON_ITEM where ProgramCode <> '{0}' and ParentId = {1} And ItemType=2", SqlText(ProgramCode), PageId), Me.ConnectionString)
        End Sub

        Public Function FindProgramCodeItem(ItemId As Integer) As String
            Try
                If ItemId > 0 Then
                    ' Only positive ids are queried; the row's ProgramCode is returned through
                    ' implicit conversion of the scalar.
                    Return LORVAVEX.PROCNASA.DataAccess.SqlHelper.ExecuteScalar(String.Format("SELECT ProgramCode FROM F_CFG_RIBBON_ITEM where Id={0}", ItemId), Me.ConnectionString)
                End If
                Return False
            Catch ex As Exception
                Throw New Exception(String.Format("ERROR OBTENIENDO LA TABLA DE CONFIGURACION DEL RIBBON: {0}", ex.Message))
            End Try
        End Function

        Public Sub RibbonRemoveItems(CurrentOptionsList As List(Of Integer))
            Try
                If CurrentOptionsList Is Nothing = False AndAlso CurrentOptionsList.Count > 0 Then
                    ' The ids are joined as plain numbers, so {4, 7, 9} gives id In (4,7,9); a
                    ' null or empty list deletes nothing.
                    Dim Values = String.Join(Of Integer)(",", CurrentOptionsList.ToArray)
                    Dim Sentence As String = String.Format("delete from F_CFG_RIBBON_ITEM where id In ({0})", Values)
                    ' The statement text is passed to CLS_FileAccess.WriteTextFile before it is
                    ' executed.
                    PROCNASA.BusinessLayer.CLS_FileAccess.WriteTextFile("RibbonRemoveItems", Sentence)

                    LORVAVEX.PROCNASA.DataAccess.SqlHelper.ExecuteNonQuery(Sentence, Me.ConnectionString)
                End If

            Catch Ex As Exception
                Throw New Exception(String.Format("ERROR REMOVING RIBBON ITEMS: {0}", Ex.Message))
            End Try


        End Sub
        Public Sub RibbonRemoveItems(Parent As String, CurrentOptionsList As List(Of Integer))
            Try
                If CurrentOptionsList Is Nothing = False AndAlso CurrentOptionsList.Count > 0 Then
                    Dim Values = String.Join(Of Integer)(",", CurrentOptionsList.ToArray)
                    ' Removes the opposite set: direct children of Parent with ProgramCode '10'
                    ' whose id is not listed, so Parent '5' with {4, 7} deletes every such child
                    ' except 4 and 7; an empty list skips the delete rather than clearing all
                    ' children.
                    Dim Sentence As String = String.Format("delete from F_CFG_RIBBON_ITEM where id In (SELECT rp.Id" +
                                                    " FROM F_CFG_RIBBON_ITEM rp" +
                                                    " WHERE rp.ParentId = '{0}' )" +
                                                 " and ProgramCode = '10'" +
                                                 " and not id in ({1})", SqlText(Parent), Values)
                    PROCNASA.BusinessLayer.CLS_FileAccess.WriteTextFile("RibbonRemoveItems", Sentence)

                    LORVAVEX.PROCNASA.DataAccess.SqlHelper.ExecuteNonQuery(Sentence, Me.ConnectionString)
                End If
            Catch Ex As Exception
                Throw New Exception(String.Format("ERROR REMOVING RIBBON ITEMS: {0}", Ex.Message))
            End Try


        End Sub
        Public Sub RibbonRemoveEmtyPagesAndGroups()
            Try
                ' Deletes every ItemType 2 row that is not a group under an ItemType 1 page with
                ' ProgramCode '10', which also removes groups under other pages and groups whose
                ' parent is gone.
                LORVAVEX.PROCNASA.DataAccess.SqlHelper.ExecuteNonQuery("DELETE FROM F_CFG_RIBBON_ITEM where Id not in (" +
                                                " SELECT rg.Id" +
                                                " FROM F_CFG_RIBBON_ITEM rp" +
                                                " LEFT JOIN (Select * from F_CFG_RIBBON_ITEM where itemType = 2) as rg " +
                                                " ON rp.Id = rg.ParentId" +
                                                " WHERE rp.ItemType = '1'" +
                                                " And rp.ProgramCode ='10' And rg.Id Is Not Null )and ItemType=2", Me.ConnectionString)

                ' Runs after the group pass, so a page left without groups is caught here; it
                ' deletes every ItemType 1 row that is not a ProgramCode '10' page with at least
                ' one ProgramCode '10' group. If this call throws, the first delete has already
                ' run.
                LORVAVEX.PROCNASA.DataAccess.SqlHelper.ExecuteNonQuery("DELETE FROM F_CFG_RIBBON_ITEM where Id not in( " +
                                                " SELECT distinct rp.Id" +
                                                " FROM F_CFG_RIBBON_ITEM rp" +
                                                " LEFT JOIN (Select ParentId from F_CFG_RIBBON_ITEM where itemType = 2 and ProgramCode = '10') as rg ON rp.Id = rg.ParentId" +
                                                " WHERE rp.ItemType = '1' " +
                                                " and rp.ProgramCode ='10' And rg.ParentId Is Not Null) and ItemType=1", Me.ConnectionString)

            Catch Ex As Exception
                Throw New Exception(String.Format("ERROR DELETING EMPTY RIBBON PAGES: {0}", Ex.Message))
            End Try


        End Sub

        Private Shared Function SqlText(Value As Object) As String
            ' Doubles single quotes for use inside a quoted SQL literal, so it's becomes it''s;
            ' Convert.ToString turns Nothing into an empty string.
            Return Convert.ToString(Value).Replace("'", "''")
        End Function

        Private Shared Function SqlIdentifier(Value As Object) As String
            ' QuoteIdentifier wraps the name in brackets and doubles any ']' inside it; the
            ' builder exists only for this call.
            Using Builder As New SqlCommandBuilder()
                Return Builder.QuoteIdentifier(Convert.ToString(Value))
            End Using
        End Function

    End Class




End Namespace
