' Maps rows of the ProgramParameters table to CLS_ProgramParametersInfo objects and writes those
' objects back. Every read builds a SQL string against the table name resolved in the constructor
' and runs it through SqlHelper with ConnectionString. Each returned DataRow then goes to the
' DataRow overload of GetEntityObjects, which is the only place columns are mapped to properties.
' Insert and Update instead pass a list of column, value and type entries to InsertinBook and
' UpdateinBook under the book name. ConnectionString must be set, from CONFIG at construction or
' by the caller, before any query runs. Apart from GetSimpleTableHelp, a failing call writes its
' message to the console and is rethrown as a new Exception prefixed with "Error: ".
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.PROCNASA
Imports LORVAVEX.PROCNASA.GLOBAL
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.InternalBooks
Imports LORVAVEX.MINETRA.CoreFoundation.Common
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBook

Namespace eBook.DataLayer.InternalBooks
 Public Class CLS_ProgramParametersDAL
    
    Public Const BookName As String = "ProgramParameters"

    ''' <summary>
    ''' Resolved once in the constructor. Every method that builds its own SQL checks it and does
    ''' not run when it is null or empty.
    ''' </summary>
    Private Property HeaderTableName As String
    Private Property _ConnectionString As String
    Public Sub New()
        HeaderTableName = GetHeaderTableName("ProgramParameters")
        ' ConnectionString is set only when CONFIG exists and holds a non-empty system connection
        ' string. Otherwise it stays Nothing until a caller assigns it.
        If CONFIG IsNot Nothing AndAlso Not String.IsNullOrEmpty(CONFIG.SystemConnectionString) Then ConnectionString = CONFIG.SystemConnectionString
    End Sub
    Public Property ConnectionString() As String
        Get
            Return _ConnectionString
        End Get
        Set(ByVal value As String)
            _ConnectionString = value
        End Set
    End Property
    ''' <summary>
    ''' A Nothing row returns Nothing. A column holding DBNull leaves the matching property at its
    ''' default value. A column missing from the row makes the indexer throw, and the error is
    ''' rethrown with the "Error: " prefix.
    ''' </summary>
    Public Function GetEntityObjects(ByVal Row As DataRow) As CLS_ProgramParametersInfo
        Dim ProgramParametersInfo As CLS_ProgramParametersInfo = Nothing
        Try
            If Row IsNot Nothing Then
                Dim Result = New CLS_ProgramParametersInfo
                With Result
                    ' Column names here must match the table exactly, because the other overloads
                    ' select with SELECT * and map through this method.
                    If Not IsDBNull(Row("Comparator")) Then .Comparator = Row("Comparator")
                    If Not IsDBNull(Row("DESCRIPTION")) Then .Description = Row("DESCRIPTION")
                    If Not IsDBNull(Row("ID")) Then .Id = Row("ID")
                    If Not IsDBNull(Row("NAME")) Then .Name = Row("NAME")
                    If Not IsDBNull(Row("Default_Value")) Then .DefaultValue = Row("Default_Value")
                    If Not IsDBNull(Row("Environment_Variable")) Then .EnvironmentVariable = Row("Environment_Variable")
                    If Not IsDBNull(Row("Field_Type")) Then .FieldType = Row("Field_Type")
                    If Not IsDBNull(Row("Id_Help")) Then .IdHelp = Row("Id_Help")
                    If Not IsDBNull(Row("ID_Procedure")) Then .ProcedureId = Row("ID_Procedure")
                    If Not IsDBNull(Row("Mandatory")) Then .Mandatory = Row("Mandatory")
                    If Not IsDBNull(Row("Read_Only")) Then .Read_Only = Row("Read_Only")
                    If Not IsDBNull(Row("Type")) Then .Type = Row("Type")
                    If Not IsDBNull(Row("FatherField")) Then .FatherField = Row("FatherField")

                End With
                ProgramParametersInfo = Result
            End If
        Catch ex As Exception
            Dim ErrMsg = String.Format("Error: {0}", ex.Message)
            Console.WriteLine(ErrMsg)
            Throw New Exception(ErrMsg)
        End Try
        Return ProgramParametersInfo
    End Function
    Public Function GetEntityObjects(ByVal Id As Integer) As CLS_ProgramParametersInfo
        Dim ProgramParametersInfo As CLS_ProgramParametersInfo = Nothing
        Try
            ' An Id of zero or less returns Nothing without querying.
            If Id > 0 Then
                If Not String.IsNullOrEmpty(HeaderTableName) Then
                    ' Only the first row is mapped. If no row matches, the result is Nothing.
                    Dim DTResult As DataTable = SqlHelper.ExecuteDatatable(String.Format("SELECT * FROM {0} WHERE ID = {1}", HeaderTableName, Id.ToString), ConnectionString)
                    If DTResult IsNot Nothing AndAlso DTResult.Rows.Count > 0 Then
                        ' A mapping failure inside the DataRow overload is wrapped twice, once
                        ' there and once here, so the message reaches the caller as "Error: Error:
                        ' ...".
                        ProgramParametersInfo = GetEntityObjects(DTResult.Rows(0))
                    End If
                Else
                    Throw New Exception(String.Format("Header table not available: {0}", HeaderTableName))
                End If
            End If
        Catch ex As Exception
            Dim ErrMsg = String.Format("Error: {0}", ex.Message)
            Console.WriteLine(ErrMsg)
            Throw New Exception(ErrMsg)
        End Try
        Return ProgramParametersInfo
    End Function
    Public Function GetEntityObjects(ByVal Name As String, ByVal ProcedureId As Integer) As CLS_ProgramParametersInfo
        Dim ProgramParametersInfo As CLS_ProgramParametersInfo = Nothing
        Try
            ' An empty or Nothing name returns Nothing without querying. A name that is not found
            ' also returns Nothing.
            If Not String.IsNullOrEmpty(Name) Then
                If Not String.IsNullOrEmpty(HeaderTableName) Then
                    ' Single quotes in the name are doubled so the text stays inside the SQL
                    ' literal, for example it's becomes it''s. ProcedureId is quoted as well, so 7
                    ' is written as ID_Procedure ='7'.
                    Dim DTResult As DataTable = SqlHelper.ExecuteDatatable(String.Format("SELECT * FROM {0} WHERE Name = '{1}' AND ID_Procedure ='{2}'", HeaderTableName, Name.Replace("'", "''"), ProcedureId.ToString), ConnectionString)
                    If DTResult IsNot Nothing AndAlso DTResult.Rows.Count > 0 Then
                        ProgramParametersInfo = GetEntityObjects(DTResult.Rows(0))
                    End If
                Else
                    Throw New Exception(String.Format("Header table not available: {0}", HeaderTableName))
                End If
            End If
        Catch ex As Exception
            Dim ErrMsg = String.Format("Error: {0}", ex.Message)
            Console.WriteLine(ErrMsg)
            Throw New Exception(ErrMsg)
        End Try
        Return ProgramParametersInfo
    End Function
    ''' <summary>
    ''' Returns Nothing rather than an empty list when the table has no rows, so callers must check
    ''' for Nothing before iterating.
    ''' </summary>
    Public Function GetEntityObjects() As List(Of CLS_ProgramParametersInfo)
        Dim ProgramParameters As List(Of CLS_ProgramParametersInfo) = Nothing
        Try
            Dim List = New List(Of CLS_ProgramParametersInfo)
            If Not String.IsNullOrEmpty(HeaderTableName) Then
                Dim DTResult = SqlHelper.ExecuteDatatable(String.Format("SELECT * FROM {0}", HeaderTableName), ConnectionString)
                If DTResult IsNot Nothing AndAlso DTResult.Rows.Count <> 0 Then
                    For Each Row As DataRow In DTResult.Rows
                        ' Each row goes through the DataRow overload. A failure on any row aborts
                        ' the whole call, and no partial list is returned.
                        List.Add(GetEntityObjects((Row)))
                    Next
                    ProgramParameters = List
                End If
            Else
                Throw New Exception(String.Format("Header table not available: {0}", "ProgramParameters"))
            End If
        Catch ex As Exception
            Dim ErrMsg = String.Format("Error: {0}", ex.Message)
            Console.WriteLine(ErrMsg)
            Throw New Exception(ErrMsg)
        End Try
        Return ProgramParameters
    End Function
     ''' <summary>
     ''' Id is matched against ID_Procedure, not against the row's own ID, so this returns every
     ''' parameter of one procedure. It returns Nothing when that procedure has none.
     ''' </summary>
     Public Function GetEntityObjectsList(ByVal Id As Integer) As List(Of CLS_ProgramParametersInfo)
         Dim ProgramParameters As List(Of CLS_ProgramParametersInfo) = Nothing
         Try
             Dim List = New List(Of CLS_ProgramParametersInfo)
             If Not String.IsNullOrEmpty(HeaderTableName) Then
                 Dim DTResult = SqlHelper.ExecuteDatatable(String.Format("SELECT * FROM {0} WHERE ID_Procedure= {1}", HeaderTableName, Id), ConnectionString)
                 If DTResult IsNot Nothing AndAlso DTResult.Rows.Count <> 0 Then
                     For Each Row As DataRow In DTResult.Rows
                         List.Add(GetEntityObjects((Row)))
                     Next
                     ProgramParameters = List
                 End If
             Else
                 Throw New Exception(String.Format("Header table not available: {0}", "ProgramParameters"))
             End If
         Catch ex As Exception
             Dim ErrMsg = String.Format("Error: {0}", ex.Message)
             Console.WriteLine(ErrMsg)
             Throw New Exception(ErrMsg)
         End Try
         Return ProgramParameters
     End Function
    ''' <summary>
    ''' Returns the value given back by InsertinBook. If the info is Nothing, nothing is written and
    ''' 0 is returned.
    ''' </summary>
    Public Function Insert(ByVal ProgramParametersInfo As CLS_ProgramParametersInfo) As Integer
        Dim IdProgramParameters As Integer
        Try
            If ProgramParametersInfo IsNot Nothing Then
                ' Id is not part of the column list, so the key comes from InsertinBook. This
                ' column list must stay in step with the one in Update and with the reads in
                ' GetEntityObjects.
                Dim ListFieldValues As New List(Of CLS_FieldValues)

                With ProgramParametersInfo
                    ListFieldValues.Add(New CLS_FieldValues("Comparator", .Comparator, FieldType.Texto))
                    ListFieldValues.Add(New CLS_FieldValues("DESCRIPTION", .Description, FieldType.Texto))
                    ListFieldValues.Add(New CLS_FieldValues("NAME", .Name, FieldType.Texto))
                    ListFieldValues.Add(New CLS_FieldValues("Default_Value", .DefaultValue, FieldType.Texto))
                    ListFieldValues.Add(New CLS_FieldValues("Environment_Variable", .EnvironmentVariable, FieldType.Numero))
                    ListFieldValues.Add(New CLS_FieldValues("Field_Type", .FieldType, FieldType.Texto))
                    ListFieldValues.Add(New CLS_FieldValues("Id_Help", .IdHelp, FieldType.Numero))
                    ListFieldValues.Add(New CLS_FieldValues("ID_Procedure", .ProcedureId, FieldType.Numero))
                    ' Mandatory and Read_Only are sent as "1" or "0". On read, the stored values
                    ' are assigned straight back to the properties.
                    ListFieldValues.Add(New CLS_FieldValues("Mandatory", IIf(.Mandatory, "1", "0"), FieldType.Numero))
                    ListFieldValues.Add(New CLS_FieldValues("Read_Only", IIf(.Read_Only, "1", "0"), FieldType.Texto))
                    ListFieldValues.Add(New CLS_FieldValues("Type", .Type, FieldType.Texto))
                    ListFieldValues.Add(New CLS_FieldValues("FatherField", .FatherField, FieldType.Texto))

                End With
                IdProgramParameters = InsertinBook("ProgramParameters", ListFieldValues, Nothing)
            End If
        Catch ex As Exception
            Dim ErrMsg As String = String.Format("Error: {0}", ex.Message)
            Console.WriteLine(ErrMsg)
            Throw New Exception(ErrMsg)
        End Try
        Return IdProgramParameters
    End Function
    ''' <summary>
    ''' Sends the same column list as Insert and uses ProgramParametersInfo.Id to select the row to
    ''' change. If the info is Nothing, nothing is written and 0 is returned.
    ''' </summary>
    Public Function Update(ByVal ProgramParametersInfo As CLS_ProgramParametersInfo) As Integer
        Dim Result As Integer
        Try
            If ProgramParametersInfo IsNot Nothing Then
                Dim ListFieldValues As New List(Of CLS_FieldValues)

                With ProgramParametersInfo
                    ListFieldValues.Add(New CLS_FieldValues("Comparator", .Comparator, FieldType.Texto))
                    ListFieldValues.Add(New CLS_FieldValues("DESCRIPTION", .Description, FieldType.Texto))
                    ListFieldValues.Add(New CLS_FieldValues("NAME", .Name, FieldType.Texto))
                    ListFieldValues.Add(New CLS_FieldValues("Default_Value", .DefaultValue, FieldType.Texto))
                    ListFieldValues.Add(New CLS_FieldValues("Environment_Variable", .EnvironmentVariable, FieldType.Numero))
                    ListFieldValues.Add(New CLS_FieldValues("Field_Type", .FieldType, FieldType.Texto))
                    ListFieldValues.Add(New CLS_FieldValues("Id_Help", .IdHelp, FieldType.Numero))
                    ListFieldValues.Add(New CLS_FieldValues("ID_Procedure", .ProcedureId, FieldType.Numero))
                    ListFieldValues.Add(New CLS_FieldValues("Mandatory", IIf(.Mandatory, "1", "0"), FieldType.Numero))
                    ListFieldValues.Add(New CLS_FieldValues("Read_Only", IIf(.Read_Only, "1", "0"), FieldType.Texto))
                    ListFieldValues.Add(New CLS_FieldValues("Type", .Type, FieldType.Texto))
                    ListFieldValues.Add(New CLS_FieldValues("FatherField", .FatherField, FieldType.Texto))

                End With
                ' The result is whatever UpdateinBook returns.
                Result = UpdateinBook("ProgramParameters", ListFieldValues, Nothing, ProgramParametersInfo.Id)
            End If
        Catch ex As Exception
            Dim ErrMsg As String = String.Format("Error: {0}", ex.Message)
            Console.WriteLine(ErrMsg)
            Throw New Exception(ErrMsg)
        End Try
        Return Result
    End Function
    ''' <summary>
    ''' Deletes by ID regardless of whether the row exists.
    ''' </summary>
    Public Function Delete(ByVal Id As Integer) As Integer
        Dim Result As Integer
        Try
            If Not String.IsNullOrEmpty(HeaderTableName) Then
                ' SELECT @@ROWCOUNT after the DELETE yields the number of rows removed, so a
                ' missing Id returns 0 and a match returns 1 for a unique ID.
                Result = SqlHelper.ExecuteScalar(String.Format("DELETE FROM {0} WHERE ID ={1}; SELECT @@ROWCOUNT", HeaderTableName, Id), ConnectionString)
            Else
                Throw New Exception(String.Format("Header table not available: {0}", "ProgramParameters"))
            End If
        Catch ex As Exception
            Dim ErrMsg As String = String.Format("Error: {0}", ex.Message)
            Console.WriteLine(ErrMsg)
            Throw New Exception(ErrMsg)
        End Try
        Return Result
    End Function

    ''' <summary>
    ''' Returns only ID and Description for lookup use. The empty Catch means any query failure
    ''' returns Nothing with no console message, and an empty table name also returns Nothing.
    ''' </summary>
    Public Function GetSimpleTableHelp() As DataTable
        Dim Table As DataTable = Nothing
        Try
            If Not String.IsNullOrEmpty(HeaderTableName) Then
                Table = SqlHelper.ExecuteDatatable(String.Format("SELECT ID,Description FROM {0}", HeaderTableName), ConnectionString)
            End If
        Catch
        End Try
        Return Table
    End Function
End Class
End Namespace
