' Maps rows of DORVOVIK.dbo.REL_GROUP_USER, which pair a GROUP_ID with a USER_ID along with a
' status and creation data, to CLS_RelGroupUserInfo objects and back. Reads build SELECT text and
' turn each returned DataRow into an object through GetEntityObject(DataRow). Writes build INSERT
' or UPDATE text with the Get…Script methods and run it through ExecuteScalar. Every query uses
' the connection string in _connString, which a constructor or the ConnectionString property must
' set before any call.
Option Explicit On
Option Strict On
Imports LORVAVEX.MINETRA.CoreFoundation.DORVOVIK.EntityObjects
Imports System.Text

Namespace DORVOVIK.DataLayer
    ''' <summary>
    ''' Data access for DORVOVIK.dbo.REL_GROUP_USER. Every public method writes failures to the console
    ''' and rethrows a plain Exception of the form "ERROR EN: &lt;method&gt; MENSAJE: &lt;original
    ''' message&gt;". The original exception type is not passed on.
    ''' </summary>
    Public Class CLS_RelGroupUser

        ''' <summary>
        ''' Takes the connection string from the global configuration when one exists. Otherwise the
        ''' field keeps its String.Empty initializer, which runs before this body.
        ''' </summary>
        Public Sub New()
            If LORVAVEX.PROCNASA.GLOBAL.CONFIG IsNot Nothing Then
                _connString = LORVAVEX.PROCNASA.GLOBAL.CONFIG.PassConnectionString
            End If
        End Sub

        ''' <summary>
        ''' Uses the given connection string as is, with no check for Nothing or empty text.
        ''' </summary>
        Public Sub New(ConnectionString As String)
            _connString = ConnectionString
        End Sub

        ''' <summary>
        ''' Shared by every query method and read at the moment of each call, so a change through
        ''' ConnectionString affects later calls only.
        ''' </summary>
        Private _connString As String = String.Empty

        Public Property ConnectionString() As String
            Get
                Return _connString
            End Get
            Set(value As String)
                _connString = value
            End Set
        End Property

#Region "SELECT"

        ''' <summary>
        ''' Returns Nothing when the query gives no table or no rows. When several rows match, only
        ''' the first is mapped.
        ''' </summary>
        Public Function GetEntityObject(Id As Integer) As CLS_RelGroupUserInfo
            Dim RelGroupUser As CLS_RelGroupUserInfo = Nothing
            Try
                ' The integer Id is formatted straight into the SQL text, so 42 gives "... WHERE
                ' ID = 42".
                Dim Data As DataTable = LORVAVEX.PROCNASA.DataAccess.SqlHelper.ExecuteDatatable(String.Format("SELECT * FROM DORVOVIK.dbo.REL_GROUP_USER WHERE ID = {0}", Id), _connString)
                If Data IsNot Nothing Then
                    If Data.Rows.Count > 0 Then
                        ' Delegates the column-by-column mapping to the DataRow overload, so both
                        ' read paths fill objects the same way.
                        RelGroupUser = GetEntityObject(Data.Rows(0))
                    End If
                End If
            Catch ex As Exception
                Dim msg As String = String.Format("ERROR EN: CLS_RelGroupUser.GetEntityObject(DataRow) MENSAJE: {0}", ex.Message)
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try
            Return RelGroupUser
        End Function

        ''' <summary>
        ''' Throws, through its catch, when Row is Nothing. It also throws when any of the six named
        ''' columns is absent from the row, because DataRow indexing by an unknown name raises an
        ''' error.
        ''' </summary>
        Public Function GetEntityObject(Row As DataRow) As CLS_RelGroupUserInfo
            Try
                If Row IsNot Nothing Then
                    Dim RelGroupUser As New CLS_RelGroupUserInfo()
                    With RelGroupUser
                        ' A DBNull column is skipped, so the property keeps whatever value the new
                        ' CLS_RelGroupUserInfo gave it.
                        If Not IsDBNull(Row("CREATE_DATE")) Then .CreateDate = CDate(Row("CREATE_DATE"))
                        If Not IsDBNull(Row("CREATE_USER")) Then .CreateUser = CInt(Row("CREATE_USER"))
                        If Not IsDBNull(Row("GROUP_ID")) Then .GroupId = CInt(Row("GROUP_ID"))
                        ' ID is read as Long, while the other numeric columns are read as Integer.
                        If Not IsDBNull(Row("ID")) Then .Id = CLng(Row("ID"))
                        ' The stored integer is cast to the eStatus enum without checking that it
                        ' names a defined member.
                        If Not IsDBNull(Row("STATUS")) Then .Status = CType(CInt(Row("STATUS")), CLS_RelGroupUserInfo.eStatus)
                        If Not IsDBNull(Row("USER_ID")) Then .UserId = CInt(Row("USER_ID"))
                    End With
                    Return RelGroupUser
                Else
                    Throw New Exception("No puede ser NULL")
                End If
            Catch ex As Exception
                Dim msg As String = String.Format("ERROR EN: CLS_RelGroupUser.GetEntityObject(DataRow) MENSAJE: {0}", ex.Message)
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try
        End Function

#End Region

#Region "INSERT"

        ''' <summary>
        ''' CreateDate 5 March 2024, CreateUser 4, GroupId 7, Status 1 and UserId 12 give "INSERT
        ''' INTO DORVOVIK.dbo.REL_GROUP_USER (CREATE_DATE, CREATE_USER, GROUP_ID, STATUS, USER_ID)
        ''' VALUES ('20240305', 4, 7, '1', '12')".
        ''' </summary>
        Public Function GetInsertScript(RelGroupUser As CLS_RelGroupUserInfo) As String
            Try
                If RelGroupUser IsNot Nothing Then
                    Dim ScriptBuilder As New StringBuilder()
                    ' The script never sets ID, so the value in RelGroupUser.Id is ignored on
                    ' insert.
                    ScriptBuilder.Append(String.Format("INSERT INTO DORVOVIK.dbo.REL_GROUP_USER ({0}, {1}, {2}, ", "CREATE_DATE", "CREATE_USER", "GROUP_ID"))
                    ScriptBuilder.Append(String.Format("{0}, {1}) VALUES (", "STATUS", "USER_ID"))
                    ' The date keeps only the day, with the time dropped: 5 March 2024 becomes
                    ' '20240305', which SQL Server reads whatever its date format.
                    ScriptBuilder.Append(String.Format("'{0}', {1}, {2}, ", Format(RelGroupUser.CreateDate, "yyyyMMdd"), RelGroupUser.CreateUser, RelGroupUser.GroupId))
                    ' Status and UserId are written as quoted text, while CreateUser and GroupId
                    ' are written bare.
                    ScriptBuilder.Append(String.Format("'{0}', '{1}')", CInt(RelGroupUser.Status), RelGroupUser.UserId))
                    Return ScriptBuilder.ToString()
                Else
                    Throw New Exception("No puede ser NULL")
                End If
            Catch ex As Exception
                Dim msg As String = String.Format("ERROR EN: CLS_RelGroupUser.GetInsertScript(RelGroupUser) MENSAJE: {0}", ex.Message)
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try
        End Function

        ''' <summary>
        ''' Rewrites every column, CREATE_DATE included, and drops its time part. With the values
        ''' from the insert example plus Id 30, it gives "UPDATE ... SET CREATE_DATE = '20240305',
        ''' CREATE_USER = 4, GROUP_ID = 7, STATUS = 1, USER_ID = 12 WHERE ID = 30".
        ''' </summary>
        Public Function GetUpdateScript(RelGroupUser As CLS_RelGroupUserInfo) As String
            Try
                Dim ScriptBuilder As New StringBuilder()
                ScriptBuilder.Append(String.Format("UPDATE DORVOVIK.dbo.REL_GROUP_USER SET {0} = '{1}', ", "CREATE_DATE", Format(RelGroupUser.CreateDate, "yyyyMMdd")))
                ScriptBuilder.Append(String.Format("{0} = {1}, ", "CREATE_USER", RelGroupUser.CreateUser))
                ScriptBuilder.Append(String.Format("{0} = {1}, ", "GROUP_ID", RelGroupUser.GroupId))
                ScriptBuilder.Append(String.Format("{0} = {1}, ", "STATUS", CInt(RelGroupUser.Status)))
                ScriptBuilder.Append(String.Format("{0} = {1} ", "USER_ID", RelGroupUser.UserId))
                ' The row is chosen only by Id, so an Id that matches no row changes nothing and
                ' raises no error.
                ScriptBuilder.Append(String.Format("WHERE {0} = {1}", "ID", RelGroupUser.Id))
                Return ScriptBuilder.ToString()
            Catch ex As Exception
                Dim msg As String = String.Format("ERROR EN: CLS_RelGroupUser.GetUpdateScript(RelGroupUser) MENSAJE: {0}", ex.Message)
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try
        End Function

        Public Function Insert(RelGroupUser As CLS_RelGroupUserInfo) As Integer
            Try
                If RelGroupUser IsNot Nothing Then
                    ' Runs the INSERT text alone and returns the ExecuteScalar result converted
                    ' with CInt.
                    Dim id As Integer = CInt(LORVAVEX.PROCNASA.DataAccess.SqlHelper.ExecuteScalar(String.Format("{0}", GetInsertScript(RelGroupUser)), _connString))
                    Return id
                Else
                    Throw New Exception("No puede ser NULL")
                End If
            Catch ex As Exception
                Dim msg As String = String.Format("ERROR EN: CLS_RelGroupUser.Insert(RelGroupUser) MENSAJE: {0}", ex.Message)
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try
        End Function

        ''' <summary>
        ''' Works the same as the one-argument Insert, but builds its text with the overload that
        ''' also writes LICENSE.
        ''' </summary>
        Public Function Insert(RelGroupUser As CLS_RelGroupUserInfo, License As String) As Integer
            Try
                If RelGroupUser IsNot Nothing Then
                    Dim id As Integer = CInt(LORVAVEX.PROCNASA.DataAccess.SqlHelper.ExecuteScalar(String.Format("{0}", GetInsertScript(RelGroupUser, License)), _connString))
                    Return id
                Else
                    Throw New Exception("No puede ser NULL")
                End If
            Catch ex As Exception
                Dim msg As String = String.Format("ERROR EN: CLS_RelGroupUser.Insert(RelGroupUser) MENSAJE: {0}", ex.Message)
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try
        End Function

        Public Function GetInsertScript(RelGroupUser As CLS_RelGroupUserInfo, License As String) As String
            Try
                If RelGroupUser IsNot Nothing Then
                    Dim ScriptBuilder As New StringBuilder()
                    ScriptBuilder.Append(String.Format("INSERT INTO DORVOVIK.dbo.REL_GROUP_USER ({0}, {1}, {2}, ", "CREATE_DATE", "CREATE_USER", "GROUP_ID"))
                    ScriptBuilder.Append(String.Format("{0}, {1}, LICENSE) VALUES (", "STATUS", "USER_ID"))
                    ScriptBuilder.Append(String.Format("'{0}', {1}, {2}, ", Format(RelGroupUser.CreateDate, "yyyyMMdd"), RelGroupUser.CreateUser, RelGroupUser.GroupId))
                    ' Single quotes in License are doubled so the value stays one SQL string
                    ' literal, so a'b is written as 'a''b'.
                    ScriptBuilder.Append(String.Format("'{0}', '{1}', '{2}')", CInt(RelGroupUser.Status), RelGroupUser.UserId, Replace(License, "'", "''")))
                    Return ScriptBuilder.ToString()
                Else
                    Throw New Exception("No puede ser NULL")
                End If
            Catch ex As Exception
                Dim msg As String = String.Format("ERROR EN: CLS_RelGroupUser.GetInsertScript(RelGroupUser) MENSAJE: {0}", ex.Message)
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try
        End Function

#End Region

#Region "UPDATE"

        ''' <summary>
        ''' Returns the number of rows the UPDATE changed: 1 when the Id matches a row, 0 when it
        ''' matches none.
        ''' </summary>
        Public Function Update(RelGroupUser As CLS_RelGroupUserInfo) As Integer
            Try
                If RelGroupUser IsNot Nothing Then
                    ' Appending "; SELECT @@ROWCOUNT" makes the scalar result the UPDATE's
                    ' affected-row count rather than an empty result.
                    Dim id As Integer = CInt(LORVAVEX.PROCNASA.DataAccess.SqlHelper.ExecuteScalar(String.Format("{0}; SELECT @@ROWCOUNT", GetUpdateScript(RelGroupUser)), _connString))
                    Return id
                Else
                    Throw New Exception("No puede ser NULL")
                End If
            Catch ex As Exception
                Dim msg As String = String.Format("ERROR EN: CLS_RelGroupUser.Update(RelGroupUser) MENSAJE: {0}", ex.Message)
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try
        End Function

#End Region

#Region "FIND"
        ''' <summary>
        ''' Query by example. A field becomes a filter only when it differs from the value in a new
        ''' CLS_RelGroupUserInfo, so a search for that default value is not possible. CreateDate is
        ''' never used as a filter. If every field is left at its default, every link is returned.
        ''' </summary>
        Public Function FindBy(RelGroupUser As CLS_RelGroupUserInfo) As List(Of CLS_RelGroupUserInfo)
            Try
                If RelGroupUser IsNot Nothing Then
                    ' A fresh instance supplies the default of each field, and each default is
                    ' compared against the example to decide which filters apply.
                    Dim dummy As New CLS_RelGroupUserInfo
                    Dim ScriptBuilder As New StringBuilder()
                    With RelGroupUser
                        If .CreateUser <> dummy.CreateUser Then
                            ' " AND " is added only when a condition already exists. GroupId 7 and
                            ' UserId 12 alone give "GROUP_ID = 7 AND USER_ID = 12".
                            If ScriptBuilder.ToString().Trim() <> String.Empty Then ScriptBuilder.Append(" AND ")
                            ScriptBuilder.Append(String.Format("{0} = {1}", "CREATE_USER", .CreateUser))
                        End If
                        If .GroupId <> dummy.GroupId Then
                            If ScriptBuilder.ToString().Trim() <> String.Empty Then ScriptBuilder.Append(" AND ")
                            ScriptBuilder.Append(String.Format("{0} = {1}", "GROUP_ID", .GroupId))
                        End If
                        If .Id <> dummy.Id Then
                            If ScriptBuilder.ToString().Trim() <> String.Empty Then ScriptBuilder.Append(" AND ")
                            ScriptBuilder.Append(String.Format("{0} = {1}", "ID", .Id))
                        End If
                        If .Status <> dummy.Status Then
                            If ScriptBuilder.ToString().Trim() <> String.Empty Then ScriptBuilder.Append(" AND ")
                            ScriptBuilder.Append(String.Format("{0} = {1}", "STATUS", CInt(.Status)))
                        End If
                        If .UserId <> dummy.UserId Then
                            If ScriptBuilder.ToString().Trim() <> String.Empty Then ScriptBuilder.Append(" AND ")
                            ScriptBuilder.Append(String.Format("{0} = {1}", "USER_ID", .UserId))
                        End If
                    End With
                    ' This query runs through a different data-access helper than
                    ' GetEntityObject(Id). With no filters, the WHERE clause falls back to "1=1".
                    Dim Data As DataTable = CoreFoundation.Common.DataLayer.DataAccess.SQL.SQLDisconectedSchema.ExecuteDatatable(String.Format("SELECT * FROM DORVOVIK.dbo.REL_GROUP_USER WHERE {0}", If(ScriptBuilder.ToString().Trim() <> String.Empty, ScriptBuilder.ToString(), "1=1")), _connString)
                    If Data IsNot Nothing Then
                        If Data.Rows.Count > 0 Then
                            Dim ListRelGroupUser As New List(Of CLS_RelGroupUserInfo)()
                            For Each dr As DataRow In Data.Rows
                                ' Each row is mapped by GetEntityObject(DataRow), so one
                                ' unreadable row makes the whole search throw.
                                ListRelGroupUser.Add(GetEntityObject(dr))
                            Next
                            Return ListRelGroupUser
                        End If
                    End If
                Else
                    Throw New Exception("No puede ser NULL")
                End If
            Catch ex As Exception
                Dim msg As String = String.Format("ERROR EN: CLS_RelGroupUser.FindBy(RelGroupUser) MENSAJE: {0}", ex.Message)
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try
            ' Reached when the query returns no table or no rows, so callers get Nothing rather
            ' than an empty list.
            Return Nothing
        End Function
#End Region

    End Class
End Namespace
