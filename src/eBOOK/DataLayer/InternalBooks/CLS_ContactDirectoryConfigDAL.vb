' Reads and writes contact directory configuration records stored in the header table of the book
' named iDirectoryConfig, converting data rows into CLS_ContactDirectoryConfigInfo objects and
' back. Every data method creates its own CLS_MAESTRA with this instance's connection string to
' look up the header table name, builds a SQL string for that table with String.Format and runs it
' through SqlHelper. The lookups by Id, by Code and FindBy all pass their result rows through the
' DataRow overload of GetDirectoryConfig. Insert and Update instead hand a list of column/value
' pairs to InsertinBook and UpdateinBook. The connection string is the only state the methods
' share, so it must be set before any call that queries.
#Region "Imports"

Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.Functions
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.ModEnums
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.InternalBooks
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.PROCNASA

#End Region

Namespace eBook.DataLayer.InternalBooks
    Public Class CLS_ContactDirectoryConfigDAL
#Region "Constants"

        ''' <summary>
        ''' Nombre del libro iDirectoryConfig
        ''' </summary>
        Public Const BookName As String = "iDirectoryConfig"

#End Region

#Region "Constructor"


        Public Sub New()
            ' ConnectionString is copied only when the global configuration exists and holds a
            ' non-empty system connection string. Otherwise it stays Nothing, and the caller must
            ' assign it before using any query method.
            If (Not [GLOBAL].CONFIG Is Nothing) AndAlso (Not String.IsNullOrEmpty([GLOBAL].CONFIG.SystemConnectionString)) Then Me.ConnectionString = [GLOBAL].CONFIG.SystemConnectionString
        End Sub

#End Region

#Region "Properties"
        Dim _ConnectionString As String
        ''' <summary>
        ''' Obtiene o Establece la Cadena de conexión con la Base de Datos
        ''' </summary>
        ''' <value>Cadena de conexión con la Base de Datos</value>
        ''' <returns>Devuelve el valor de la propiedad Conexión con la Base de Datos</returns>
        Public Property ConnectionString() As String
            Get
                Return _ConnectionString

            End Get
            Set(ByVal value As String)
                _ConnectionString = value
            End Set
        End Property


#End Region

        ''' <summary>
        ''' Carga las propiedades de una configuración de directorio de contactos a partir de una fila (row) de datos
        ''' </summary>
        ''' <param name="Row">System.Data.DataRow con la información del objeto</param>
        ''' <returns>Una instancia de la configuración de directorio según la información obtenida de la fila (row)</returns>
        Public Function GetDirectoryConfig(ByVal Row As DataRow) As CLS_ContactDirectoryConfigInfo
            ' A missing row raises ERR_NullData here. The Id and Code lookups never reach this
            ' case, because they return Nothing before calling it when no row is found.
            If Not Row Is Nothing Then
                Dim ContactInfo As New CLS_ContactDirectoryConfigInfo
                With ContactInfo
                    ' A DBNull in an optional column skips the assignment, so that property keeps
                    ' the default value of the newly created instance.
                    If (Not IsDBNull(Row.Item(CN_BookId))) Then
                        .BookId = Row.Item(CN_BookId)
                    End If
                    ' Code and Name are assigned without a DBNull check, so the row must hold
                    ' values for both columns.
                    .Code = Row.Item(CN_Code)
                    If Not IsDBNull(Row.Item(CN_Description)) Then .Description = Row.Item(CN_Description)
                    If (Not IsDBNull(Row.Item(CN_Id))) Then
                        .Id = Row.Item(CN_Id)
                    End If
                    If Not IsDBNull(Row.Item(CN_IsPublic)) Then
                        .IsPublic = Row.Item(CN_IsPublic)
                    End If
                    .Name = Row.Item(CN_Name)

                End With
                Return ContactInfo
            Else
                Throw New Exception(ERR_NullData)
            End If
        End Function

        Public Function GetDirectoryConfig(ByVal Id As Integer) As CLS_ContactDirectoryConfigInfo
            Dim _ContactConfigInfo As CLS_ContactDirectoryConfigInfo = Nothing
            Dim _maestra As New CLS_MAESTRA With {.ConnectionString = Me.ConnectionString}
            Dim _headerTableName As String = _maestra.GetHeaderTableName(BookName)
            ' The format string receives the header table name, the Id column name and the numeric
            ' Id. The Id is inserted directly as a number.
            Dim _datatable As DataTable = SqlHelper.ExecuteDatatable(String.Format(SQL_SelectAllByIdFormatString, _headerTableName, CN_Id, Id), Me.ConnectionString)
            ' If the query returns no table or no rows, the result stays Nothing. If several rows
            ' come back, only the first one is mapped.
            If Not _datatable Is Nothing AndAlso _datatable.Rows.Count > 0 Then
                _ContactConfigInfo = GetDirectoryConfig(_datatable.Rows(0))

            End If

            Return _ContactConfigInfo
        End Function
        Public Function GetDirectoryConfig(ByVal Code As String) As CLS_ContactDirectoryConfigInfo
            Dim _ContactConfigInfo As CLS_ContactDirectoryConfigInfo = Nothing
            Dim _maestra As New CLS_MAESTRA With {.ConnectionString = Me.ConnectionString}
            Dim _headerTableName As String = _maestra.GetHeaderTableName(BookName)
            ' A Nothing code is passed into the format as it is. Any other code first goes through
            ' Funciones.sqlEscape before it is placed into the text filter.
            Dim _datatable As DataTable = SqlHelper.ExecuteDatatable(String.Format(SQL_SelectBy2FormatString, _headerTableName, CN_Code, If(Code Is Nothing, Code, Funciones.sqlEscape(Code))), Me.ConnectionString)
            If Not _datatable Is Nothing AndAlso _datatable.Rows.Count > 0 Then
                _ContactConfigInfo = GetDirectoryConfig(_datatable.Rows(0))

            End If

            Return _ContactConfigInfo
        End Function

        ''' <summary>
        ''' Valida si la información contenida en la configuración de directorio es válida o no para alguna operación de base de datos.
        ''' </summary>
        ''' <param name="ConfigurationInfo">Instancia de la configuración de directorio</param>
        ''' <returns>Verdadero (True) si el objeto es válido, de caso contrario lanza una excepción</returns>
        Public Function ConfigurationIsValid(ByVal ConfigurationInfo As CLS_ContactDirectoryConfigInfo) As Boolean
            ' The checks run in a fixed order, and the first failure stops the rest. For example,
            ' an object with an empty Code and an empty Name reports only ERR_INVALID_Code.
            Try
                If ConfigurationInfo Is Nothing Then Throw New Exception(ERR_NullObject)
                If String.IsNullOrEmpty(ConfigurationInfo.BookId) Then Throw New Exception(ERR_INVALID_BookId)
                If String.IsNullOrEmpty(ConfigurationInfo.Code) Then Throw New Exception(ERR_INVALID_Code)
                If String.IsNullOrEmpty(ConfigurationInfo.Id) Then Throw New Exception(ERR_INVALID_Id1)
                If String.IsNullOrEmpty(ConfigurationInfo.Name) Then Throw New Exception(ERR_INVALID_Name)


                Return True
            Catch ex As Exception
                ' Every failure, including the Nothing check, is caught here and its message is
                ' wrapped in ERR_WorkBussinessENTITYNotValid.
                Dim msg As String = String.Format(ERR_WorkBussinessENTITYNotValid, ex.Message)
                Console.WriteLine(msg)
                ' Because every failed check ends in a new exception, the function either returns
                ' True or throws. It never returns False.
                Throw New Exception(msg)
            End Try

        End Function

        ''' <summary>
        ''' Elimina un registro de configuración de directorio
        ''' </summary>
        ''' <param name="ConfigurationID">El Id de la entidad a eliminar</param>
        ''' <returns>Un valor entero correspondiente a la cantidad de filas afectadas</returns>
        Public Function Delete(ByVal ConfigurationID As Integer) As Integer
            Dim _RowsAffecteds As Integer
            Dim _maestra As New CLS_MAESTRA With {.ConnectionString = Me.ConnectionString}
            Dim _headerTableName As String = _maestra.GetHeaderTableName(BookName)
            ' If no header table name is found, no statement runs and the function returns 0.
            If String.IsNullOrEmpty(_headerTableName) = False Then
                Dim _ReturnedValue = SqlHelper.ExecuteScalar(String.Format(SQL_DeleteByFormatString, _headerTableName, CN_Id, ConfigurationID), Me.ConnectionString)
                ' CInt converts the scalar returned by the delete statement, and that number
                ' becomes the function's result.
                _RowsAffecteds = CInt(_ReturnedValue)
            End If
            Return _RowsAffecteds
        End Function

        ''' <summary>
        ''' Actualiza un registro de configuración de directorio
        ''' </summary>
        ''' <param name="DirectoryConfigInfo">La entidad a operar</param>
        ''' <returns>Un valor entero correspondiente a la cantidad de filas afectadas</returns>
        Public Function Update(ByVal DirectoryConfigInfo As CLS_ContactDirectoryConfigInfo) As Integer
            Dim _RowsAffecteds As Integer
            Try
                ' Id is left out of the column list because it identifies the row to change and is
                ' passed separately to UpdateinBook.
                Dim _FieldValuesList As New List(Of CLS_FieldValues)

                With DirectoryConfigInfo
                    _FieldValuesList.Add(New CLS_FieldValues(CN_BookId, .BookId, FieldType.Numero))
                    _FieldValuesList.Add(New CLS_FieldValues(CN_Code, .Code, FieldType.Texto))
                    _FieldValuesList.Add(New CLS_FieldValues(CN_Description, .Description, FieldType.Texto))
                    ' IsPublic is stored as a number, so True becomes 1 and False becomes 0.
                    _FieldValuesList.Add(New CLS_FieldValues(CN_IsPublic, IIf(.IsPublic, 1, 0), FieldType.Numero))
                    _FieldValuesList.Add(New CLS_FieldValues(CN_Name, .Name, FieldType.Texto))

                End With
                ' The record is located by DirectoryConfigInfo.Id. The columns are matched by the
                ' book name rather than by a table name resolved here.
                _RowsAffecteds = UpdateinBook(BookName, _FieldValuesList, Nothing, DirectoryConfigInfo.Id, Me.ConnectionString)
            Catch ex As Exception
                ' Any failure, including a Nothing argument reaching the With block, is logged to
                ' the console and rethrown wrapped in ERR_UpdateMethod.
                Dim _msg As String = String.Format(ERR_UpdateMethod, ex.Message)
                Console.WriteLine(_msg)
                Throw New Exception(_msg)

            End Try
            Return _RowsAffecteds
        End Function

        ''' <summary>
        ''' Inserta un registro de configuración de directorio
        ''' </summary>
        ''' <param name="DirectoryConfigInfo">La entidad a operar</param>
        ''' <returns>Un valor entero correspondiente a la cantidad de filas afectadas</returns>
        Public Function Insert(ByVal DirectoryConfigInfo As CLS_ContactDirectoryConfigInfo) As Integer
            Dim _RowsAffecteds As Integer
            Try
                ' This is the duplicate guard. GetId returns 0 when no record has this code, so
                ' any positive id means the code is already taken, and the insert is refused with
                ' ERR_RInsertDictionary. GetId also throws when the header table cannot be found,
                ' and that exception lands in the Catch below.
                If GetId(DirectoryConfigInfo.Code) <= 0 Then
                    Dim _FieldValuesList As New List(Of CLS_FieldValues)

                    With DirectoryConfigInfo
                        _FieldValuesList.Add(New CLS_FieldValues(CN_BookId, .BookId, FieldType.Numero))
                        _FieldValuesList.Add(New CLS_FieldValues(CN_Code, .Code, FieldType.Texto))
                        _FieldValuesList.Add(New CLS_FieldValues(CN_Description, .Description, FieldType.Texto))
                        _FieldValuesList.Add(New CLS_FieldValues(CN_IsPublic, IIf(.IsPublic, 1, 0), FieldType.Numero))
                        _FieldValuesList.Add(New CLS_FieldValues(CN_Name, .Name, FieldType.Texto))
                    End With

                    _RowsAffecteds = InsertinBook(BookName, _FieldValuesList, Nothing, Me.ConnectionString)
                Else
                    Throw New Exception(ERR_RInsertDictionary)
                End If

            Catch ex As Exception
                ' The failure is logged using the ERR_InsertMethod format, and then the original
                ' exception is thrown again unwrapped.
                Console.WriteLine(String.Format(ERR_InsertMethod, ex.Message))
                Throw ex

            End Try
            Return _RowsAffecteds
        End Function

        ''' <summary>
        ''' Obtener el identificador de una configuración de directorio
        ''' </summary>
        ''' <param name="DirectoryCode">El código de la configuración de directorio</param>
        ''' <returns>Entero con el valor del identificador de la configuración buscada</returns>
        Public Function GetId(ByVal DirectoryCode As String) As Integer
            Dim _ContactId As Integer
            Dim _maestra As New CLS_MAESTRA With {.ConnectionString = Me.ConnectionString}
            Dim _headerTableName As String = _maestra.GetHeaderTableName(BookName)
            ' Unlike Delete, a missing header table raises ERR_BookNotFound here instead of
            ' quietly returning 0.
            If Not String.IsNullOrEmpty(_headerTableName) Then
                Dim _valor As Object = SqlHelper.ExecuteScalar(String.Format(SQL_SelectIdByFormatString, _headerTableName, CN_Code, If(DirectoryCode Is Nothing, DirectoryCode, Funciones.sqlEscape(DirectoryCode))), Me.ConnectionString)
                ' When the query finds no matching code, the scalar is Nothing, so _ContactId
                ' keeps its default of 0. Insert relies on that 0 to mean the code is free.
                If Not _valor Is Nothing Then _ContactId = CInt(_valor)
            Else
                Throw New Exception(String.Format(ERR_BookNotFound, BookName))
            End If


            Return _ContactId
        End Function

        Public Function GetSimpleHelpTable() As DataTable
            Dim _maestra As New CLS_MAESTRA With {.ConnectionString = Me.ConnectionString}
            Dim _headerTableName As String = _maestra.GetHeaderTableName(BookName)
            ' The format receives the Id, Code and Name columns, the header table name, and the
            ' BookId and IsPublic columns, in that order.
            Dim _sql As String = String.Format(SQL_FormatMaestraAyudaSimple2, CN_Id, CN_Code, CN_Name, _headerTableName, CN_BookId, CN_IsPublic)
            Dim _datatable As DataTable = SqlHelper.ExecuteDatatable(_sql, Me.ConnectionString)
            Return _datatable
        End Function


        Public Function FindBy(ByVal DirectoryConfigInfo As CLS_ContactDirectoryConfigInfo) As List(Of CLS_ContactDirectoryConfigInfo)
            ' A Nothing argument raises ERR_InvaliddirectoryInfo before any database work starts.
            If DirectoryConfigInfo Is Nothing Then Throw New Exception(ERR_InvaliddirectoryInfo)

            ' The WHERE clause is built up step by step. Each property whose value differs from a
            ' freshly constructed instance adds one equality filter, and IsPublic never adds one.
            Dim _Whereclause As String = SQL_WHERE

            With DirectoryConfigInfo
                Dim emptyClass As New CLS_ContactDirectoryConfigInfo
                ' For example, an input with BookId 5 and every other property at its default
                ' produces SQL_WHERE followed by a single numeric filter on the BookId column.
                If .BookId <> emptyClass.BookId Then _Whereclause &= String.Format(SQL_equalfilteredbyNumero, CN_BookId, .BookId)
                ' Text properties are compared to their defaults ignoring case, and their values
                ' are escaped with Funciones.sqlEscape before they go into the filter.
                If String.Compare(.Code, emptyClass.Code, True) <> 0 Then _Whereclause &= String.Format(SQL_equalfilteredbyTexto, CN_Code, Funciones.sqlEscape(.Code))
                If String.Compare(.Description, emptyClass.Description, True) <> 0 Then _Whereclause &= String.Format(SQL_equalfilteredbyTexto, CN_Description, Funciones.sqlEscape(.Description))
                If .Id <> emptyClass.Id Then _Whereclause &= String.Format(SQL_equalfilteredbyNumero, CN_Id, .Id)
                If String.Compare(.Name, emptyClass.Name, True) <> 0 Then _Whereclause &= String.Format(SQL_equalfilteredbyTexto, CN_Name, Funciones.sqlEscape(.Name))
            End With

            Dim _maestra As New CLS_MAESTRA With {.ConnectionString = Me.ConnectionString}
            Dim _headerTableName As String = _maestra.GetHeaderTableName(BookName)
            If String.IsNullOrEmpty(_headerTableName) Then
                Throw New Exception(String.Format(ERR_headerbookConfig, BookName))
            End If
            ' The format receives the table name, the WHERE clause that was built, and the Code
            ' column.
            Dim _sqlQuery As String = String.Format(SQL_ContactBy, _headerTableName, _Whereclause, CN_Code)

            Dim _datatable As DataTable = SqlHelper.ExecuteDatatable(_sqlQuery, Me.ConnectionString)
            Dim _Alist As New List(Of CLS_ContactDirectoryConfigInfo)
            ' When nothing matches, the function returns an empty list rather than Nothing.
            If Not _datatable Is Nothing AndAlso _datatable.Rows.Count > 0 Then
                For Each _row As DataRow In _datatable.Rows
                    ' Each row is mapped with the DataRow overload. A row whose Code or Name is
                    ' DBNull would fail inside that mapping.
                    _Alist.Add(GetDirectoryConfig(_row))
                Next

            End If
            Return _Alist
        End Function

        Public Function GetSimpleHelpTable(ByVal Bookid As Integer) As DataTable
            Dim _maestra As New CLS_MAESTRA With {.ConnectionString = Me.ConnectionString}
            ' The header table is resolved from the numeric book id passed in, not from BookName.
            ' This lets the same query format read the header table of whichever book the caller
            ' names.
            Dim _headerTableName As String = _maestra.GetHeaderTableName(Bookid)

            ' SELECT_FROM is placed in front of the formatted fragment that contains the resolved
            ' table name. The resulting table is returned directly, without mapping it to objects.
            Dim _sql As String = SELECT_FROM & String.Format(SQL_GetContactDirectoryConfig, _headerTableName)

            Dim _datatable As DataTable = SqlHelper.ExecuteDatatable(_sql, Me.ConnectionString)
            Return _datatable
        End Function

    End Class
End Namespace
