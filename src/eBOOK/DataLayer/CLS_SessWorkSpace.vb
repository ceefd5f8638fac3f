Imports System.Text
Imports LORVAVEX.PROCNASA
Imports LORVAVEX.PROCNASA.GLOBAL
Imports LORVAVEX.PROCNASA.GLOBAL.CONFIG
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.DataAccess.SQL

Namespace eBOOK.DataLayer

    ''' <summary>
    ''' Maps one WS_Repository row. Chain and SqlStatement are each stored across three columns of
    ''' 2000 characters.
    ''' </summary>
    Public Class CLS_SessWorkSpace

#Region " Dominio "

        ''' <summary>
        ''' Primary key of the row. It is 0 on a new object and stays 0 after Insert, so set it from
        ''' Insert's return value before calling Update.
        ''' </summary>
        Public Property Id As Integer
        Public Property WsReport_Id As Integer
        ''' <summary>
        ''' Every string property starts as String.Empty so that the Trim and ToUpper calls in the
        ''' scripts and in FindBy work on a new object; assigning Nothing to any of them makes those
        ''' calls throw.
        ''' </summary>
        Public Property User_Ini As String = String.Empty
        ''' <summary>
        ''' Only the first 6000 characters are persisted, 2000 in each of the columns Chain1 to
        ''' Chain3.
        ''' </summary>
        Public Property Chain As String = String.Empty
        Public Property SqlStatement As String = String.Empty
        Public Property Actual_Prompts As String = String.Empty
        Public Property Filter_Selection As String = String.Empty
        Public Property Aditional_Info1 As String = String.Empty
        Public Property Aditional_Info2 As String = String.Empty
        Public Property Aditional_Info3 As String = String.Empty

#End Region

#Region "constructos"

        ''' <summary>
        ''' No database access happens here. A new row and a FindBy criteria object both start from
        ''' this constructor, with every property at its default.
        ''' </summary>
        Public Sub New()

        End Sub


        ''' <summary>
        ''' Throws when no row has this Id, unlike the parameterless constructor.
        ''' </summary>
        Public Sub New(ByVal Id As Integer)
            ' Any failure in Load escapes the constructor, so no half-filled object is returned.
            Load(Id)
        End Sub

#End Region

#Region "funciones"

        ''' <summary>
        ''' Load is called only from the Integer constructor, and it overwrites every property from
        ''' the first matching row.
        ''' </summary>
        Private Sub Load(ByVal Id As Integer)

            Try
                Dim dt As DataTable = SQLDisconectedSchema.ExecuteDatatable(String.Format("Select * from  WS_Repository  where Id = {0}", Id), CONFIG.SystemConnectionString)

                ' A null table and an empty table both go to the Else branch and throw.
                If Not dt Is Nothing AndAlso dt.Rows.Count > 0 Then
                    ' If several rows came back, only the first is read.
                    Dim dr As DataRow = dt.Rows(0)
                    ' ToString turns a DBNull into an empty string, so null text columns load as
                    ' "" and never as Nothing.
                    Me.Actual_Prompts = dr("Actual_Prompts").ToString.Trim
                    Me.Aditional_Info1 = dr("Aditional_Info1").ToString.Trim
                    Me.Aditional_Info2 = dr("Aditional_Info2").ToString.Trim
                    Me.Aditional_Info3 = dr("Aditional_Info3").ToString.Trim
                    ' The parts are joined before trimming, so whitespace at a 2000-character
                    ' boundary survives a save and load.
                    Me.Chain = (dr("Chain1").ToString & dr("Chain2").ToString & dr("Chain3").ToString).Trim
                    Me.Filter_Selection = dr("Filter_Selection").ToString.Trim
                    ' The DBNull checks matter because converting DBNull to Integer would throw.
                    ' When the column is null, the property keeps its current value, which is 0 on
                    ' a fresh object.
                    If Not IsDBNull(dr("Id")) Then Me.Id = dr("Id")
                    Me.SqlStatement = (dr("SqlStatement1").ToString & dr("SqlStatement2").ToString & dr("SqlStatement3").ToString).Trim
                    Me.User_Ini = dr("User_Ini").ToString.Trim
                    If Not IsDBNull(dr("WsReport_Id")) Then Me.WsReport_Id = dr("WsReport_Id")
                Else
                    ' After the catch adds its prefix, the message reads
                    ' "Session_WorkSpace.Load(): Session_WorkSpace.Load(): No hay resultados."
                    Throw New Exception("Session_WorkSpace.Load(): No hay resultados.")
                End If
            Catch ex As Exception
                ' Each method in the class handles errors in the same way: it prefixes its own
                ' tag, writes the message to the console and throws a new plain Exception.
                Dim errMsg As String = "Session_WorkSpace.Load(): " & ex.Message
                Console.WriteLine(errMsg)
                ' Callers get a plain Exception carrying only the message. The original type and
                ' stack are not kept.
                Throw New Exception(errMsg)
            End Try
        End Sub

        ''' <summary>
        ''' Mid is 1-based, so the chunks start at characters 1, 2001 and 4001. For example, a
        ''' 4500-character Chain splits into 2000, 2000 and 500 characters, and an empty third chunk
        ''' results when the text is 4000 characters or shorter. Anything past 6000 characters is
        ''' dropped. Values are trimmed before splitting.
        ''' </summary>
        Public Function GetInsertScript() As String
            Try
                ' Id is not in the column list. The table generates it, and Insert reads it back.
                ' WsReport_Id is written unquoted, as a number.
                Return "INSERT INTO WS_Repository(WsReport_Id,User_Ini,Chain1,Chain2,Chain3,SqlStatement1,SqlStatement2,SqlStatement3," &
                                "Actual_Prompts,Filter_Selection,Aditional_Info1,Aditional_Info2,Aditional_Info3) Values(" &
                                Me.WsReport_Id & "," &
                                "'" & Funciones.sqlEscape(Me.User_Ini.Trim()) & "'," &
                                "'" & Funciones.sqlEscape(Mid(Me.Chain.Trim(), 1, 2000)) & "'," &
                                "'" & Funciones.sqlEscape(Mid(Me.Chain.Trim(), 2001, 2000)) & "'," &
                                "'" & Funciones.sqlEscape(Mid(Me.Chain.Trim(), 4001, 2000)) & "'," &
                                "'" & Funciones.sqlEscape(Mid(Me.SqlStatement.Trim(), 1, 2000)) & "'," &
                                "'" & Funciones.sqlEscape(Mid(Me.SqlStatement.Trim(), 2001, 2000)) & "'," &
                                "'" & Funciones.sqlEscape(Mid(Me.SqlStatement.Trim(), 4001, 2000)) & "'," &
                                "'" & Funciones.sqlEscape(Me.Actual_Prompts.Trim()) & "'," &
                                "'" & Funciones.sqlEscape(Me.Filter_Selection.Trim()) & "'," &
                                "'" & Funciones.sqlEscape(Me.Aditional_Info1.Trim()) & "'," &
                                "'" & Funciones.sqlEscape(Me.Aditional_Info2.Trim()) & "'," &
                                "'" & Funciones.sqlEscape(Me.Aditional_Info3.Trim()) & "')"
            Catch ex As Exception
                ' The tag here differs from the method name. A failure reached through Insert
                ' reads "Session_WorkSpace.insert() : Session_WorkSpace.insert04ss() : " followed
                ' by the message.
                Dim errMsg As String = "Session_WorkSpace.insert04ss() : " & ex.Message
                Console.WriteLine(errMsg)
                Throw New Exception(errMsg)
            End Try
        End Function

        ''' <summary>
        ''' Creates a new row from the current properties. It does not check for an existing row, so
        ''' calling it twice stores two rows with different Ids.
        ''' </summary>
        Public Function Insert() As Integer
            Try
                ' Returns the Id generated by this insert. Me.Id is left
                ' unchanged.
                Dim id As Integer = SQLDisconectedSchema.ExecuteScalar(GetInsertScript() & "; select cast(SCOPE_IDENTITY() as int)", CONFIG.SystemConnectionString)
                Return id
            Catch ex As Exception
                Dim errMsg As String = "Session_WorkSpace.insert() : " & ex.Message
                Console.WriteLine(errMsg)
                Throw New Exception(errMsg)
            End Try
        End Function

        ''' <summary>
        ''' Every column is overwritten from the current properties for the row Me.Id. Unlike
        ''' GetInsertScript, no value is trimmed here. For example, a Chain set to "  abc" keeps its
        ''' two leading spaces, and the 2000-character chunks start two characters earlier in the
        ''' text.
        ''' </summary>
        Public Function GetUpdateScript() As String
            Try
                ' The trailing space after Me.Id separates the where clause from the "Select
                ' @@RowCount" that Update appends without a semicolon.
                Return "Update  WS_Repository  set " &
                 "WsReport_Id = " & Me.WsReport_Id & "," &
                 "User_Ini = '" & Funciones.sqlEscape(Me.User_Ini) & "'," &
                 "Chain1 = '" & Funciones.sqlEscape(Mid(Me.Chain, 1, 2000)) & "'," &
                 "Chain2 = '" & Funciones.sqlEscape(Mid(Me.Chain, 2001, 2000)) & "'," &
                 "Chain3 =  '" & Funciones.sqlEscape(Mid(Me.Chain, 4001, 2000)) & "'," &
                 "SqlStatement1 = '" & Funciones.sqlEscape(Mid(Me.SqlStatement, 1, 2000)) & "'," &
                 "SqlStatement2 = '" & Funciones.sqlEscape(Mid(Me.SqlStatement, 2001, 2000)) & "'," &
                 "SqlStatement3 = '" & Funciones.sqlEscape(Mid(Me.SqlStatement, 4001, 2000)) & "'," &
                 "Actual_Prompts = '" & Funciones.sqlEscape(Me.Actual_Prompts) & "'," &
                 "Filter_Selection = '" & Funciones.sqlEscape(Me.Filter_Selection) & "'," &
                 "Aditional_Info1 = '" & Funciones.sqlEscape(Me.Aditional_Info1) & "'," &
                 "Aditional_Info2 = '" & Funciones.sqlEscape(Me.Aditional_Info2) & "'," &
                 "Aditional_Info3 = '" & Funciones.sqlEscape(Me.Aditional_Info3) & "'  where Id = " & Me.Id & " "

            Catch ex As Exception
                ' A failure reached through Update gets the same tag twice, because Update also
                ' prefixes "Session_WorkSpace.update(): ".
                Dim errMsg As String = "Session_WorkSpace.update(): " & ex.Message
                Console.WriteLine(errMsg)
                Throw New Exception(errMsg)
            End Try
        End Function

        ''' <summary>
        ''' Callers can check for a return of 0 to tell that no row with Me.Id existed. In that case
        ''' nothing is inserted.
        ''' </summary>
        Public Function Update() As Integer
            Try
                ' @@RowCount gives the rows the update touched, which is 0 when no row has Me.Id.
                Dim rows As Integer = SQLDisconectedSchema.ExecuteScalar(GetUpdateScript() + "Select @@RowCount", CONFIG.SystemConnectionString)
                Return rows
            Catch ex As Exception
                Dim errMsg As String = "Session_WorkSpace.update(): " & ex.Message
                Console.WriteLine(errMsg)
                Throw New Exception(errMsg)
            End Try
        End Function

        ''' <summary>
        ''' Only fields that differ from their defaults (empty strings, 0) become conditions; with
        ''' none set, every workspace is returned. Chain and SqlStatement cannot be searched. Returns
        ''' Nothing when nothing matches. A null argument throws.
        ''' </summary>
        Public Shared Function FindBy(Session As CLS_SessWorkSpace) As List(Of CLS_SessWorkSpace)
            Try
                If Not Session Is Nothing Then
                    ' sqlbase is a default instance used only as the baseline for "not set".
                    ' Because of this, 0 for Id or WsReport_Id and an empty or blank string can
                    ' never be searched for.
                    Dim sqlbase As New CLS_SessWorkSpace
                    Dim sqlwhere As New StringBuilder
                    With Session
                        ' The trimmed, case-insensitive comparison only decides whether to filter.
                        ' The condition itself uses the value as given.
                        If Not .Actual_Prompts.Trim.ToUpper = sqlbase.Actual_Prompts.Trim.ToUpper Then
                            ' " and " goes in only when an earlier condition exists. For example,
                            ' with User_Ini "AB" and WsReport_Id 5 the clause becomes "User_Ini =
                            ' 'AB'  and  WsReport_Id = 5" after trimming.
                            If Not sqlwhere.ToString.Trim() = String.Empty Then sqlwhere.Append(" and ")
                            sqlwhere.AppendFormat(" Actual_Prompts = '{0}' ", Funciones.sqlEscape(.Actual_Prompts))
                        End If
                        If Not .Aditional_Info1.Trim.ToUpper = sqlbase.Aditional_Info1.Trim.ToUpper Then
                            If Not sqlwhere.ToString.Trim() = String.Empty Then sqlwhere.Append(" and ")
                            sqlwhere.AppendFormat(" Aditional_Info1 = '{0}' ", Funciones.sqlEscape(.Aditional_Info1))
                        End If
                        If Not .Aditional_Info2.Trim.ToUpper = sqlbase.Aditional_Info2.Trim.ToUpper Then
                            If Not sqlwhere.ToString.Trim() = String.Empty Then sqlwhere.Append(" and ")
                            sqlwhere.AppendFormat(" Aditional_Info2 = '{0}' ", Funciones.sqlEscape(.Aditional_Info2))
                        End If
                        If Not .Aditional_Info3.Trim.ToUpper = sqlbase.Aditional_Info3.Trim.ToUpper Then
                            If Not sqlwhere.ToString.Trim() = String.Empty Then sqlwhere.Append(" and ")
                            sqlwhere.AppendFormat(" Aditional_Info3 = '{0}' ", Funciones.sqlEscape(.Aditional_Info3))
                        End If
                        If Not .Filter_Selection.Trim.ToUpper = sqlbase.Filter_Selection.Trim.ToUpper Then
                            If Not sqlwhere.ToString.Trim() = String.Empty Then sqlwhere.Append(" and ")
                            sqlwhere.AppendFormat(" Filter_Selection = '{0}' ", Funciones.sqlEscape(.Filter_Selection))
                        End If
                        ' Numeric fields are compared directly. Any non-zero value, including a
                        ' negative one, becomes a condition.
                        If Not .Id = sqlbase.Id Then
                            If Not sqlwhere.ToString.Trim() = String.Empty Then sqlwhere.Append(" and ")
                            sqlwhere.AppendFormat(" Id = {0} ", .Id)
                        End If
                        If Not .User_Ini.Trim.ToUpper = sqlbase.User_Ini.Trim.ToUpper Then
                            If Not sqlwhere.ToString.Trim() = String.Empty Then sqlwhere.Append(" and ")
                            sqlwhere.AppendFormat(" User_Ini = '{0}' ", Funciones.sqlEscape(.User_Ini))
                        End If
                        If Not .WsReport_Id = sqlbase.WsReport_Id Then
                            If Not sqlwhere.ToString.Trim() = String.Empty Then sqlwhere.Append(" and ")
                            sqlwhere.AppendFormat(" WsReport_Id = {0} ", .WsReport_Id)
                        End If
                    End With
                    ' Only Ids are selected here; each full row is read later by the Integer
                    ' constructor. "1=1" keeps the Where valid when no condition was built.
                    Dim dt As DataTable = SQLDisconectedSchema.ExecuteDatatable(String.Format("Select Id from WS_Repository  Where   {0}", If(sqlwhere.ToString().Trim() <> String.Empty, sqlwhere.ToString().Trim(), "1=1")), CONFIG.SystemConnectionString)

                    ' When there are no rows, the code skips to the final Return Nothing, so
                    ' callers must test for Nothing and cannot rely on getting an empty list.
                    If Not dt Is Nothing AndAlso dt.Rows.Count > 0 Then
                        Dim list As New List(Of CLS_SessWorkSpace)
                        For Each dr As DataRow In dt.Rows
                            ' Rows with a null Id are skipped. Each match loads separately, and a
                            ' row that is gone by then makes Load throw, which aborts the whole
                            ' search.
                            If Not IsDBNull(dr("Id")) Then list.Add(New CLS_SessWorkSpace(dr("Id")))
                        Next
                        ' The list follows the row order of the query, which has no Order By.
                        Return list
                    End If
                Else
                    ' This throw is inside the Try, so the caller sees
                    ' "Session_WorkSpace.FindBy(): Session_WorkSpace.FindBy(): Parametro nulo."
                    Throw New Exception("Session_WorkSpace.FindBy(): Parametro nulo.")
                End If
            Catch ex As Exception
                ' A Load failure inside the loop reaches the caller as
                ' "Session_WorkSpace.FindBy(): Session_WorkSpace.Load(): " followed by the inner
                ' message.
                Dim errMsg As String = "Session_WorkSpace.FindBy(): " & ex.Message
                Console.WriteLine(errMsg)
                Throw New Exception(errMsg)
            End Try
            ' This line is reached only when the query returns a null or empty table. Every other
            ' path either returns the list or throws.
            Return Nothing
        End Function

#End Region

    End Class

End Namespace
