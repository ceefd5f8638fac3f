' Loads, saves and searches country records stored in the table registered under the "eCountry"
' book. An instance is filled either by id, which runs a query and passes the first row on, or
' directly from a DataRow. Insert and Update hand the name and abbreviation to the book functions,
' and Update also keys the change by the id. The shared FindBy turns a sample object's non-default
' values into a WHERE clause. GetSimpleHelpTable lists abbreviation and name pairs, and
' VerifyCountryData seeds one starting row while the book has no assigned document number.
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.PROCNASA
Imports LORVAVEX.PROCNASA.[GLOBAL]
Imports System.Text

Namespace eBOOK.DataLayer.DefaultBooks

    Public Class Country

#Region "Buisness"

        ''' <summary>
        ''' Key passed to Functions, CLS_Book and CLS_Conf_Bloq to look up this book's table name,
        ''' book id and document numbering.
        ''' </summary>
        Public Const BookName As String = "eCountry"

#End Region

#Region "fields"
        Protected m_Id As Integer
        ''' <summary>
        ''' Empty-string defaults matter: FindBy compares a sample against a fresh instance, so an
        ''' empty value means "do not filter on this column".
        ''' </summary>
        Protected m_Name04 As String = String.Empty
        ''' <summary>
        ''' Column names shared by row reading, inserts, updates and every built query; the id
        ''' column "empais_Id" is written literally instead.
        ''' </summary>
        Public Shared NameField As String = "empais_Name"
        Protected m_Abbreviation04 As String = String.Empty
        Public Shared AbbreviationField As String = "empais_Abbr"
#End Region

#Region "constructors"
        ''' <summary>
        ''' Leaves Id at 0 and both strings empty, which is the baseline FindBy uses to decide which
        ''' filters apply.
        ''' </summary>
        Public Sub New()
        End Sub

        ''' <summary>
        ''' If no row matches, or the table name is blank, the object keeps its defaults (Id 0) and
        ''' no exception is raised.
        ''' </summary>
        Public Sub New(ByVal Id As Integer)
            GetData(Id)
        End Sub

        ''' <summary>
        ''' A Nothing row makes GetData throw, so this constructor fails rather than returning an
        ''' empty object.
        ''' </summary>
        Public Sub New(ByVal Row As DataRow)
            GetData(Row)
        End Sub
#End Region

#Region "properties"
        'general
        Public Property Id As Integer
            Get
                Return Me.m_Id
            End Get
            Set(ByVal value As Integer)
                Me.m_Id = value
            End Set
        End Property
        Public Property Name04 As String
            Get
                Return Me.m_Name04
            End Get
            Set(ByVal value As String)
                Me.m_Name04 = value
            End Set
        End Property
        Public Property Abbreviation04 As String
            Get
                Return Me.m_Abbreviation04
            End Get
            Set(ByVal value As String)
                Me.m_Abbreviation04 = value
            End Set
        End Property
#End Region

#Region "public methods"
        ''' <summary>
        ''' method for getting the bo from the DB
        ''' </summary>
        ''' <param name="Id">Id</param>
        ''' <remarks></remarks>
        Protected Overridable Sub GetData(ByVal Id As Integer)
            Try
                Dim tableName As String = Functions.GetHeaderTableName(Country.BookName)
                ' A missing or blank table name skips loading silently, unlike FindBy and
                ' GetSimpleHelpTable, which throw in that case.
                If tableName IsNot Nothing AndAlso tableName.Trim <> String.Empty Then
                    ' Id is an Integer, so it is formatted as a plain number; only the first
                    ' returned row is used.
                    Dim dt As DataTable = Common.DataLayer.DataAccess.SQL.SQLDisconectedSchema.ExecuteDatatable(String.Format("SELECT * FROM {0} WHERE {0}.empais_Id={1}", tableName, Id), CONFIG.SystemConnectionString)
                    If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
                        Me.GetData(dt.Rows(0))
                    End If
                End If
            Catch ex As Exception
                Console.WriteLine("Error getting the bo data: " + ex.Message)
                Throw ex
            End Try
        End Sub

        ''' <summary>
        ''' method for getting the bo from a datarow
        ''' </summary>
        ''' <param name="Row">datarow</param>
        ''' <remarks></remarks>
        Protected Overridable Sub GetData(ByVal Row As DataRow)
            Try
                If Row IsNot Nothing Then
                    ' A null id leaves the current Id unchanged, which is 0 on a new object.
                    If Not IsDBNull(Row("empais_Id")) Then Me.Id = CInt(Row("empais_Id"))
                    ' A DBNull value turns into an empty string through ToString, and Trim strips
                    ' any padding, so loaded text never carries surrounding spaces.
                    Me.Name04 = Row(Country.NameField).ToString.Trim
                    Me.Abbreviation04 = Row(Country.AbbreviationField).ToString.Trim
                Else
                    Throw New Exception("The given datarow is nothing")
                End If
            Catch ex As Exception
                ' The Nothing-row exception above is caught here too, so callers see "Error
                ' getting the bo data: The given datarow is nothing" as a new Exception, without
                ' the original type or inner exception.
                Dim msg As String = "Error getting the bo data: " + ex.Message
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try
        End Sub

        ''' <summary>
        ''' method for inserting the db data
        ''' </summary>
        ''' <returns>result of the insert, exception if fails</returns>
        ''' <remarks></remarks>
        Public Overridable Function Insert() As Integer
            Try
                ' Only name and abbreviation are sent; the id is not, matching the identity column
                ' noted in VerifyCountryData.
                Dim fields As New List(Of CLS_FieldValues)

                fields.Add(New CLS_FieldValues(Country.NameField, Me.Name04, ModEnums.FieldType.Texto))
                fields.Add(New CLS_FieldValues(Country.AbbreviationField, Me.Abbreviation04, ModEnums.FieldType.Clave))

                ' The value returned by InsertinBook is passed straight back to the caller.
                Return Functions.InsertinBook(Country.BookName, fields, Nothing)
            Catch ex As Exception
                Console.WriteLine("Error executing method: " + ex.TargetSite.Name + ". " + ex.Message)
                Throw ex
            End Try
        End Function

        ''' <summary>
        ''' method for updating the db data
        ''' </summary>
        ''' <returns>integer</returns>
        ''' <remarks></remarks>
        Public Overridable Function Update() As Integer
            Try
                Dim fields As New List(Of CLS_FieldValues)

                ' Update sends the id both as a numeric field and as the separate key argument
                ' below.
                fields.Add(New CLS_FieldValues("empais_Id", CStr(Me.Id), ModEnums.FieldType.Numero))
                fields.Add(New CLS_FieldValues(Country.NameField, Me.Name04, ModEnums.FieldType.Texto))
                fields.Add(New CLS_FieldValues(Country.AbbreviationField, Me.Abbreviation04, ModEnums.FieldType.Clave))

                Return Functions.UpdateinBook(Country.BookName, fields, Nothing, Me.m_Id)
            Catch ex As Exception
                Console.WriteLine("Error executing method: " + ex.TargetSite.Name + ". " + ex.Message)
                ' Unlike Insert, failures are not rethrown; callers must check for -1.
                Return -1
            End Try
        End Function

        ''' <summary>
        ''' method for getting find by
        ''' </summary>
        ''' <param name="Country">object filters</param>
        ''' <returns>list of country</returns>
        ''' <remarks></remarks>
        Public Shared Function FindBy(ByVal Country As Country) As List(Of Country)
            ' Stays Nothing when the sample is Nothing or no rows match, so callers get Nothing
            ' rather than an empty list.
            Dim lst As List(Of Country) = Nothing
            Try
                If Country IsNot Nothing Then
                    Dim tableName As String = Functions.GetHeaderTableName(Country.BookName)
                    If Not String.IsNullOrEmpty(tableName) Then
                        ' A value becomes a filter only when it differs from this default: Id
                        ' other than 0, or text that is not empty after trimming and upper-casing.
                        Dim def As Country = New Country()
                        Dim filter = New StringBuilder()
                        Dim c = Country
                        If c.Id <> def.Id Then
                            ' Checks whether an earlier condition exists so " AND " only appears
                            ' between conditions.
                            If filter.ToString().Trim() <> String.Empty Then
                                filter.Append(" AND ")
                            End If
                            filter.AppendFormat("{0}={1}", "empais_Id", c.Id)
                        End If
                        If c.Abbreviation04.Trim().ToUpper() <> def.Abbreviation04.Trim().ToUpper() Then
                            If filter.ToString().Trim() <> String.Empty Then
                                filter.Append(" AND ")
                            End If
                            ' The emptiness test uses the trimmed value, but the LIKE pattern uses
                            ' the raw value with single quotes doubled; for example O'Neil becomes
                            ' '%O''Neil%'.
                            filter.AppendFormat("{0} LIKE '%{1}%'", AbbreviationField, c.Abbreviation04.Replace("'", "''"))
                        End If
                        If c.Name04.Trim().ToUpper() <> def.Name04.Trim().ToUpper() Then
                            If filter.ToString().Trim() <> String.Empty Then
                                filter.Append(" AND ")
                            End If
                            filter.AppendFormat("{0} LIKE '%{1}%'", NameField, c.Name04.Replace("'", "''"))
                        End If
                        c = Nothing
                        'all filters
                        If filter.ToString().Trim() <> String.Empty Then
                            ' Example: a sample with Id 5 and Name04 "Spa" gives "empais_Id=5 AND
                            ' empais_Name LIKE '%Spa%' AND 1=1", while an all-default sample gives
                            ' "1=1" and returns every row.
                            filter.Append(" AND 1=1")
                        Else
                            filter.Append("1=1")
                        End If
                        ' Results are sorted by the name column, qualified with the table name.
                        Dim dt As DataTable = Common.DataLayer.DataAccess.SQL.SQLDisconectedSchema.ExecuteDatatable(String.Format("SELECT * FROM {0} WHERE {1} ORDER BY {0}.{2}", tableName, filter.ToString(), NameField), CONFIG.SystemConnectionString)
                        If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
                            Dim lstCountrys As New List(Of Country)
                            For Each row As DataRow In dt.Rows
                                ' Rows with a null id are skipped, so the list can be shorter than
                                ' the table result.
                                If Not IsDBNull(row("empais_Id")) Then
                                    lstCountrys.Add(New Country(row))
                                End If
                            Next
                            lst = lstCountrys
                        End If
                    Else
                        ' Thrown inside the Try, so it is printed and rethrown by the handler
                        ' below.
                        Throw New Exception("The country header table name wasn't found.")
                    End If
                End If
            Catch ex As Exception
                Console.WriteLine("Error finding the eCountrys: " + ex.Message)
                Throw ex
            End Try
            Return lst
        End Function

        ''' <summary>
        ''' method for getting simple help table from this header
        ''' </summary>
        ''' <returns>simple help table</returns>
        ''' <remarks></remarks>
        Public Shared Function GetSimpleHelpTable() As DataTable
            Dim dt As DataTable = Nothing
            Try
                Dim tableName As String = Functions.GetHeaderTableName(Country.BookName)
                If Not String.IsNullOrEmpty(tableName) Then
                    ' Returns every row, unfiltered and unsorted, with columns aliased
                    ' 'Abreviatura' and 'Nombre'.
                    dt = Common.DataLayer.DataAccess.SQL.SQLDisconectedSchema.ExecuteDatatable(String.Format("SELECT {0} AS 'Abreviatura', {1} AS 'Nombre' FROM {2}", AbbreviationField, NameField, tableName), CONFIG.SystemConnectionString)
                Else
                    Throw New Exception("The country header table name wasn't found.")
                End If
            Catch ex As Exception
                Dim msg As String = "An error occured while trying to get the help table. " + ex.Message
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try
            Return dt
        End Function

        ''' <summary>
        ''' Returns the ExecuteNonQuery result, or 0 when seeding is skipped because numbers were
        ''' already assigned or the table name is blank.
        ''' </summary>
        Public Shared Function VerifyCountryData() As Integer
            Dim result As Integer = 0
            Try
                ' Seeding runs only while the book's last assigned document number is 0.
                If CLS_Book.GetLastAssignedDocumentNumber(Country.BookName) = 0 Then
                    Dim tran As New System.Text.StringBuilder
                    Dim tableName As String = Functions.GetHeaderTableName(Country.BookName)
                    If tableName IsNot Nothing AndAlso tableName.Trim <> String.Empty Then
                        ' The column list comes from MinetraWrite for this book's id; the VALUES
                        ' entries must line up with it by position.
                        Dim insertInHeaderTable As String = String.Format("INSERT INTO {0} " & CLS_Book.MinetraWrite(CStr(New CLS_Conf_Bloq().GetBookId(Country.BookName))) & " VALUES (1,'{1}','USA')", tableName, CLS_Book.MinetraVariables(), NameField)
                        ' The insert and an escaped note about the identity column are placed into
                        ' the transaction template.
                        tran.AppendLine(String.Format(transactionDeclareBegin2_2008, insertInHeaderTable.ToString(), LORVAVEX.PROCNASA.Funciones.sqlEscape("IDENTITY COL: empais_Id.")))
                        tran.AppendLine(String.Format(transactionCommit, tableName))
                        ' The book id is looked up again through a new CLS_Conf_Bloq instance for
                        ' the version-setting statement.
                        tran.AppendLine(String.Format(transactionSetDncDbVers, tableName, New CLS_Conf_Bloq().GetBookId(Country.BookName)))
                        ' The script runs in a fixed order: begin marker, the transaction, commit
                        ' marker, goto-end declaration, end label, then the error-message sender.
                        Dim sqlScript As New System.Text.StringBuilder(beginTypeScript)
                        sqlScript.AppendLine()
                        sqlScript.Append(tran.ToString())
                        sqlScript.AppendLine(commitTypeScript)
                        sqlScript.AppendLine(declareGotoEndLabel)
                        sqlScript.AppendLine(endLabel)
                        sqlScript.AppendLine(sendScrErrMsg)
                        ' The whole script is sent in one call, so the insert, commit and version
                        ' update run together.
                        result = SqlHelper.ExecuteNonQuery(sqlScript.ToString(), CONFIG.SystemConnectionString)
                    End If
                Else
                    result = 0
                End If
            Catch ex As Exception
                Dim message As String = String.Format("Error setting the initial countryData: {0}", ex.Message)
                Console.WriteLine(message)
                Throw New Exception(message)
            End Try
            Return result
        End Function
#End Region

    End Class

End Namespace
