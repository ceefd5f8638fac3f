' Maps rows of the iCatalogoConfig book to CLS_CatalogoConfigInfo objects and writes those objects
' back. Unlike the per-call lookup in the ActiveUsers layer, the constructor resolves the header
' table name once, and every SQL query reuses it. Insert and Update address the book by BookName
' through DataLayer.Functions, so they do not depend on that lookup. Most methods write the error
' message to the console and rethrow it as a new Exception with only that message.
Imports System.Data.SqlClient

Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.InternalBooks
Imports LORVAVEX.PROCNASA

Namespace eBook.DataLayer.InternalBooks
    Public Class CLS_CatalogoConfigDAL

#Region "Constantes"
        ''' <summary>
        ''' Nombre del libro (Tabla)
        ''' </summary>
        ''' <remarks></remarks>
        Public Const BookName As String = "iCatalogoConfig"
#End Region

#Region "Campos"
        ''' <summary>
        ''' Set once by the constructor. It stays empty when the global configuration or its
        ''' connection string is missing. Only VerifyCodeField checks it before use.
        ''' </summary>
        Private m_HeaderTableName As String = String.Empty
        ''' <summary>
        ''' Obtiene o establece la cadena de conexion
        ''' </summary>
        ''' <remarks></remarks>
        Public Property ConnectionString As String
#End Region

#Region "Constructores"
        ''' <summary>
        ''' Changing ConnectionString after construction does not repeat the table-name lookup. The
        ''' name stays the one resolved here.
        ''' </summary>
        Public Sub New()
            ' Guards against a missing configuration object before reading its connection string.
            If LORVAVEX.PROCNASA.GLOBAL.CONFIG IsNot Nothing Then
                If Not String.IsNullOrEmpty(LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString) Then
                    Me.ConnectionString = LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString
                    ' This CLS_MAESTRA is created without assigning its ConnectionString, unlike
                    ' the lookups in the ActiveUsers layer.
                    Dim MAESTRA = New DataLayer.CLS_MAESTRA()
                    m_HeaderTableName = MAESTRA.GetHeaderTableName(BookName)
                End If
            End If
        End Sub
#End Region

        ''' <summary>
        ''' Always returns an object: a Nothing row produces an entity with only default values
        ''' instead of Nothing.
        ''' </summary>
        Public Function GetEntityObject(ByVal Row As DataRow) As CLS_CatalogoConfigInfo
            Try
                Dim MC = New CLS_CatalogoConfigInfo()
                If Row IsNot Nothing Then
                    With MC
                        ' Column names are literal strings here, and each value is copied only
                        ' when it is not DBNull.
                        If Not IsDBNull(Row("FIELD_ID")) Then
                            .Id = CInt(Row("FIELD_ID"))
                        End If
                        If Not IsDBNull(Row("Code")) Then
                            .Code = CStr(Row("Code"))
                        End If
                        If Not IsDBNull(Row("Name")) Then
                            .Name = CStr(Row("Name"))
                        End If
                        If Not IsDBNull(Row("Description")) Then
                            .Description = CStr(Row("Description"))
                        End If
                        If Not IsDBNull(Row("idCatalog")) Then
                            .IdCatalog = CInt(Row("idCatalog"))
                        End If
                        If Not IsDBNull(Row("idTreeConfig")) Then
                            .IdTreeConfig = CInt(Row("idTreeConfig"))
                        End If
                    End With
                End If
                Return MC
            Catch ex As Exception
                Dim ms As String
                ms = ex.Message
                ' The message is logged to the console before being rethrown without the original
                ' exception type.
                Console.WriteLine(ms)
                Throw New Exception(ms)
            End Try
        End Function

        ''' <summary>
        ''' Returns the whole table ordered by Name exactly as SqlHelper gives it, with no check for
        ''' Nothing or for zero rows.
        ''' </summary>
        Public Function GetEntityObject() As DataTable

            Try

                Return PROCNASA.DataAccess.SqlHelper.ExecuteDatatable(String.Format("SELECT * FROM {0} ORDER BY Name", m_HeaderTableName), Me.ConnectionString)
            Catch ex As Exception
                Dim ms As String
                ms = ex.Message
                Console.WriteLine(ms)
                Throw New Exception(ms)
            End Try

        End Function

#Region "GET Catalogos Configurables"

        Public Function GetEntityObject(ByVal Code As String) As CLS_CatalogoConfigInfo
            Dim retVal As CLS_CatalogoConfigInfo = Nothing
            Try
                ' Single quotes in Code are doubled, and a Nothing Code is searched as an empty
                ' string. Only the first matching row is mapped. Nothing is returned when no row
                ' matches.
                Dim dt As DataTable = PROCNASA.DataAccess.SqlHelper.ExecuteDatatable(String.Format("SELECT * FROM {0} WHERE {1}='{2}'", m_HeaderTableName, "Code", If(Code, String.Empty).Replace("'", "''")), Me.ConnectionString)
                If dt IsNot Nothing Then
                    If dt.Rows.Count > 0 Then
                        retVal = GetEntityObject(dt.Rows(0))
                    End If
                End If
            Catch ex As Exception
                Dim ms As String
                ms = ex.Message
                Console.WriteLine(ms)
                Throw New Exception(ms)
            End Try
            Return retVal
        End Function
        ''' <summary>
        ''' This overload has no Try block, so query errors reach the caller unwrapped and are not
        ''' logged.
        ''' </summary>
        Public Function GetEntityObject(ByVal Id As Integer) As CLS_CatalogoConfigInfo
            Dim retVal As CLS_CatalogoConfigInfo = Nothing
            Dim dt As DataTable = PROCNASA.DataAccess.SqlHelper.ExecuteDatatable(String.Format("SELECT * FROM {0} WHERE FIELD_ID = {1}", m_HeaderTableName, Id), Me.ConnectionString)
            If dt IsNot Nothing Then
                If dt.Rows.Count > 0 Then
                    retVal = GetEntityObject(dt.Rows(0))
                End If
            End If
            Return retVal
        End Function

#End Region

#Region "Create (Insert a Data Register)"
        ''' <summary>
        ''' Creates a new Register for the Objeto Entidad en la Tabla
        ''' </summary>
        ''' <param name="CatalogoConfigInfo">El Objeto Entidad que contiene la informacion</param>
        ''' <returns>El Id del creado</returns>
        ''' <remarks></remarks>
        Public Function Insert(CatalogoConfigInfo As CLS_CatalogoConfigInfo) As Integer
            Try
                ' A Nothing entity skips the insert and returns 0.
                If CatalogoConfigInfo IsNot Nothing Then
                    With CatalogoConfigInfo
                        Dim ListOfFieldValue As New List(Of CLS_FieldValues)
                        ListOfFieldValue.Add(New CLS_FieldValues("Code", .Code, ModEnums.FieldType.Texto))
                        ListOfFieldValue.Add(New CLS_FieldValues("Description", .Description, ModEnums.FieldType.Texto))
                        ListOfFieldValue.Add(New CLS_FieldValues("Name", .Name, ModEnums.FieldType.Texto))
                        ' Numeric ids are sent as text and tagged Numero.
                        ListOfFieldValue.Add(New CLS_FieldValues("idCatalog", CStr(.IdCatalog), ModEnums.FieldType.Numero))
                        ListOfFieldValue.Add(New CLS_FieldValues("idTreeConfig", CStr(.IdTreeConfig), ModEnums.FieldType.Numero))

                        ' Addressed by BookName, so the insert works even if the constructor
                        ' lookup left the table name empty.
                        Return DataLayer.Functions.InsertinBook(BookName, ListOfFieldValue, Nothing, Me.ConnectionString)
                    End With
                End If
            Catch ex As Exception
                Dim ms As String
                ms = ex.Message
                Console.WriteLine(ms)
                Throw New Exception(ms)
            End Try
            Return Nothing
        End Function
#End Region

#Region "Update"
        ''' <summary>
        ''' Updates the item in the table with the values of the entity object and returns the Id of the object that was modified
        ''' </summary>
        ''' <param name="CatalogoConfigInfo">Entity object that holds the values to be modified</param>
        ''' <returns>The modified object Id</returns>
        ''' <remarks></remarks>
        Public Function Update(CatalogoConfigInfo As CLS_CatalogoConfigInfo) As Integer
            Try
                If CatalogoConfigInfo IsNot Nothing Then
                    With CatalogoConfigInfo
                        Dim ListOfFieldValue As New List(Of CLS_FieldValues)
                        ListOfFieldValue.Add(New CLS_FieldValues("Code", .Code, ModEnums.FieldType.Texto))
                        ListOfFieldValue.Add(New CLS_FieldValues("Description", .Description, ModEnums.FieldType.Texto))
                        ListOfFieldValue.Add(New CLS_FieldValues("Name", .Name, ModEnums.FieldType.Texto))
                        ListOfFieldValue.Add(New CLS_FieldValues("idCatalog", CStr(.IdCatalog), ModEnums.FieldType.Numero))
                        ListOfFieldValue.Add(New CLS_FieldValues("idTreeConfig", CStr(.IdTreeConfig), ModEnums.FieldType.Numero))

                        ' The row to change is identified by the entity's Id widened to Long. All
                        ' five fields are rewritten.
                        Return DataLayer.Functions.UpdateinBook(BookName, ListOfFieldValue, Nothing, CLng(.Id), Me.ConnectionString)
                    End With
                End If
            Catch ex As Exception
                Dim ms As String
                ms = ex.Message
                Console.WriteLine(ms)
                Throw New Exception(ms)
            End Try
            Return Nothing
        End Function
#End Region

#Region "Delete (Delete a Data Register)"
        ''' <summary>
        ''' Delete a item of entity object in the table
        ''' </summary>
        ''' <param name="Id">Item Id to be deleted</param>
        ''' <returns>Deleted Item Id</returns>
        ''' <remarks></remarks>
        Public Function Delete(Id As Integer) As Integer
            Dim ItemId As Integer

            Try
                ' The batch deletes by FIELD_ID and then selects the same Id only if @@ROWCOUNT
                ' shows a row was removed. For example, deleting Id 7 returns 7. When nothing was
                ' deleted, the SELECT produces no row, so no id comes back.
                ItemId = CInt(PROCNASA.DataAccess.SqlHelper.ExecuteScalar(String.Format("DELETE FROM {0} WHERE FIELD_ID = {1}; SELECT {1} WHERE @@ROWCOUNT > 0", m_HeaderTableName, Id), Me.ConnectionString))
                Return ItemId
            Catch ex As Exception
                Dim ms As String
                ms = ex.Message
                Console.WriteLine(ms)
                Throw New Exception(ms)
            End Try
        End Function

#End Region

        ''' <summary>
        ''' Returns True when a row with the given Code exists. A blank table name or no match falls
        ''' through to the end of the function, which returns the Boolean default, False.
        ''' </summary>
        Public Function VerifyCodeField(ByVal Code As String) As Boolean
            Try
                If Not String.IsNullOrWhiteSpace(m_HeaderTableName) Then
                    Dim retVal As String = CStr(PROCNASA.DataAccess.SqlHelper.ExecuteScalar(String.Format("SELECT Code FROM {0} WHERE Code ='{1}'", m_HeaderTableName, If(Code, String.Empty).Replace("'", "''")), Me.ConnectionString))
                    If Not String.IsNullOrEmpty(retVal) Then
                        ' The comparison ignores letter case, so a stored "abc" matches a request
                        ' for "ABC". This branch is reached only with a non-empty retVal, which a
                        ' Nothing Code (queried as '') cannot produce.
                        If String.Compare(retVal.ToUpper(), Code.ToUpper()) = 0 Then
                            Return True
                        Else
                            Return False
                        End If
                    End If
                End If
            Catch ex As Exception
                Throw New Exception(ex.Message)
            End Try
        End Function

    End Class
End Namespace
