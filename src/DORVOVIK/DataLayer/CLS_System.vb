' Reads and writes rows of Tbl_Systems as CLS_SystemInfo entities. The Id and code lookups run a
' SELECT through SQLDisconectedSchema with the configured connection string and pass the first row
' to the DataRow overload, which maps columns to properties. Writes go the other way:
' GetInsertScript and GetUpdateScript build T-SQL text from an entity, and Insert and Update
' append a trailing SELECT and run the batch as a scalar. Each method catches any exception,
' writes its message to the console and throws a new Exception carrying that message.
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.DataAccess.SQL
Imports LORVAVEX.MINETRA.CoreFoundation.DORVOVIK.EntityObjects
Imports System.Text


Namespace DORVOVIK.DataLayer
Public Class CLS_System

#Region " - - - - - - - - - - Transformation - - - - - - - - - - "

    ''' <summary>
    ''' Maps one Tbl_Systems row onto a new entity, trimming the three text columns. A Nothing row
    ''' gives Nothing rather than an error. A DBNull in Id_System makes CInt throw, and that error
    ''' is rethrown through the Catch below.
    ''' </summary>
    Public Function GetEntityObject(ByVal Row As DataRow) As CLS_SystemInfo
        Dim EntityObj As CLS_SystemInfo = Nothing
        Try
            If Not Row Is Nothing Then
                EntityObj = New CLS_SystemInfo() With {
                                                    .Code = Row("cod_system").ToString.Trim,
                                                    .Description = Row("des_system").ToString.Trim,
                                                    .WorkingPath = Row("des_working_path").ToString.Trim,
                                                    .Id = CInt(Row("Id_System"))
                                                   }
            End If
        Catch ex As Exception
            ' The original exception type and stack are not kept, only its message text.
            Dim ErrorMessage As String = String.Format("Error on building CLS_System.GetEntityObject with information from database. ErrorMessage: {0}", ex.Message)
            Console.WriteLine(ErrorMessage)
            Throw New Exception(ErrorMessage)
        End Try
        Return EntityObj
    End Function

    ''' <summary>
    ''' Id is an Integer, so it is formatted straight into the unquoted WHERE value, e.g. 7 gives
    ''' "Where Id_System = 7".
    ''' </summary>
    Public Function GetEntityObject(ByVal Id As Integer) As CLS_SystemInfo
        Dim EntityObj As CLS_SystemInfo = Nothing
        Try
            Dim Dt As DataTable = SQLDisconectedSchema.ExecuteDatatable(String.Format("Select * from Tbl_Systems Where {0} = {1}", "Id_System", Id), LORVAVEX.PROCNASA.GLOBAL.CONFIG.PassConnectionString)
            ' Returns Nothing when no row matches. If several rows match, only the first is
            ' mapped.
            If Not Dt Is Nothing AndAlso Dt.Rows.Count > 0 Then
                EntityObj = GetEntityObject(Dt.Rows(0))
            End If
        Catch ex As Exception
            Dim ErrorMessage As String = String.Format("Error on building CLS_System.GetEntityObject with information from database. ErrorMessage: {0}", ex.Message)
            Console.WriteLine(ErrorMessage)
            Throw New Exception(ErrorMessage)
        End Try
        Return EntityObj
    End Function

    ''' <summary>
    ''' Each single quote in Code is doubled so the value stays inside the quoted literal, e.g.
    ''' O'Neil becomes 'O''Neil'.
    ''' </summary>
    Public Function GetEntityObject(ByVal Code As String) As CLS_SystemInfo
        Dim EntityObj As CLS_SystemInfo = Nothing
        Try
            Dim Dt As DataTable = SQLDisconectedSchema.ExecuteDatatable(String.Format("Select * from Tbl_Systems Where {0} = '{1}'", "cod_system", Replace(Code, "'", "''")), LORVAVEX.PROCNASA.GLOBAL.CONFIG.PassConnectionString)
            If Not Dt Is Nothing AndAlso Dt.Rows.Count > 0 Then
                EntityObj = GetEntityObject(Dt.Rows(0))
            End If
        Catch ex As Exception
            Dim ErrorMessage As String = String.Format("Error on building CLS_System.GetEntityObject with information from database. ErrorMessage: {0}", ex.Message)
            Console.WriteLine(ErrorMessage)
            Throw New Exception(ErrorMessage)
        End Try
        Return EntityObj
    End Function

    ''' <summary>
    ''' Builds a three-statement batch as text and does not run it. Insert adds the identity select
    ''' and executes the result.
    ''' </summary>
    Public Function GetInsertScript(ByVal SystemInfo As CLS_SystemInfo) As String
        Try
            If Not SystemInfo Is Nothing Then
                Dim InsertScript As New StringBuilder
                InsertScript.AppendLine(String.Format("Declare @{0} int", "cod_system", Replace(SystemInfo.Code, "'", "''")))
                InsertScript.AppendLine(String.Format("Select @{0} = isnull(Max({0}),0) + 1 from Tbl_Systems", "cod_system", "des_system", "des_working_path"))
                ' The values are given by position with no column list, so their order must match
                ' the table's non-identity columns: code, description, working path.
                InsertScript.Append(String.Format("Insert into Tbl_Systems values ('{0}','{1}','{2}')", Replace(SystemInfo.Code, "'", "''"), Replace(SystemInfo.Description, "'", "''"), Replace(SystemInfo.WorkingPath, "'", "''")))
                Return InsertScript.ToString
            Else
                Throw New Exception("Null entity reference on CLS_System")
            End If
        Catch ex As Exception
            Dim ErrorMessage As String = String.Format("Error on building insert script for CLS_System. ErrorMessage: {0}", ex.Message)
            Console.WriteLine(ErrorMessage)
            Throw New Exception(ErrorMessage)
        End Try

    End Function

    ''' <summary>
    ''' Rewrites all three text columns of the row whose Id_System equals the entity's Id. Quotes
    ''' are doubled as in the lookups.
    ''' </summary>
    Public Function GetUpdateScript(ByVal SystemInfo As CLS_SystemInfo) As String
        Try
            If Not SystemInfo Is Nothing Then
                Dim UpdateScript As New StringBuilder
                UpdateScript.Append(String.Format("Update Tbl_Systems set {0} = '{1}'", "cod_system", Replace(SystemInfo.Code, "'", "''")))
                UpdateScript.Append(String.Format(",{0} = '{1}'", "des_system", Replace(SystemInfo.Description, "'", "''")))
                UpdateScript.Append(String.Format(",{0} = '{1}'", "des_working_path", Replace(SystemInfo.WorkingPath, "'", "''")))
                UpdateScript.Append(String.Format(" Where {0} = {1}", "Id_System", SystemInfo.Id))
                Return UpdateScript.ToString
            Else
                Throw New Exception("Null entity reference on CLS_System")
            End If
        Catch ex As Exception
            Dim ErrorMessage As String = String.Format("Error on building update script for CLS_System. ErrorMessage: {0}", ex.Message)
            Console.WriteLine(ErrorMessage)
            Throw New Exception(ErrorMessage)
        End Try
    End Function

#End Region

    Public Function Insert(ByVal SystemInfo As CLS_SystemInfo) As Integer
        Try
            If Not SystemInfo Is Nothing Then
                Dim InsertScript As String = String.Format("{0};Select @{1}", GetInsertScript(SystemInfo), "@IDENTITY")
                Return CInt(SQLDisconectedSchema.ExecuteScalar(InsertScript, LORVAVEX.PROCNASA.GLOBAL.CONFIG.PassConnectionString))
            Else
                Throw New Exception("Null entity reference on CLS_System")
            End If
        Catch ex As Exception
            ' A failure in GetInsertScript is wrapped twice, e.g. "Error on executing insert
            ' script for CLS_System. ErrorMessage: Error on building insert script for CLS_System.
            ' ErrorMessage: Null entity reference on CLS_System".
            Dim ErrorMessage As String = String.Format("Error on executing insert script for CLS_System. ErrorMessage: {0}", ex.Message)
            Console.WriteLine(ErrorMessage)
            Throw New Exception(ErrorMessage)
        End Try

    End Function

    ''' <summary>
    ''' Has no null check of its own. A Nothing entity fails inside GetUpdateScript and comes back
    ''' wrapped in this method's message.
    ''' </summary>
    Public Function Update(ByVal SystemInfo As CLS_SystemInfo) As Integer
        Try
            ' Appends ";Select @@ROWCOUNT", so the result is the number of rows the UPDATE
            ' touched. It is 0 when no row has that Id.
            Dim UpdateScript As String = String.Format("{0};Select @{1}", GetUpdateScript(SystemInfo), "@ROWCOUNT")
            Return CInt(SQLDisconectedSchema.ExecuteScalar(UpdateScript, LORVAVEX.PROCNASA.GLOBAL.CONFIG.PassConnectionString))
        Catch ex As Exception
            Dim ErrorMessage As String = String.Format("Error on executing update script for CLS_System. ErrorMessage: {0}", ex.Message)
            Console.WriteLine(ErrorMessage)
            Throw New Exception(ErrorMessage)
        End Try
    End Function

End Class
End Namespace
