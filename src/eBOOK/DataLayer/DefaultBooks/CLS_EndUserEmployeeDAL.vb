Imports System.Text
Imports LORVAVEX.PROCNASA
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.DefaultBooks
Imports LORVAVEX.MINETRA.CoreFoundation.eBook

Namespace eBOOK.DataLayer.DefaultBooks
    ''' <summary>
    ''' Reads and writes employee-user contacts stored in the book named by BookName. Each query
    ''' looks up the physical table name through a new CLS_MAESTRA, runs text SQL through
    ''' SqlHelper.ExecuteDatatable with this instance's ConnectionString, and turns rows into
    ''' CLS_EmployeeUserInfo objects via GetContactInfo(DataRow).
    ''' </summary>
    Public Class CLS_EndUserEmployeeDAL

#Region "Declaraciones"

        ''' <summary>
        ''' Book key passed to GetHeaderTableName, Functions.InsertinBook and
        ''' Functions.UpdateinBook. The overloads that take a BookId look the table up by that
        ''' number instead and do not use this key for the lookup.
        ''' </summary>
        Public Const BookName As String = "eEmployeeUser"

#End Region

#Region "Propiedades"

        ''' <summary>
        ''' Shared by every query and by each CLS_MAESTRA these methods create. It stays Nothing
        ''' when the constructor finds no usable global configuration, so in that case the caller
        ''' must set it before any query runs.
        ''' </summary>
        Public Property ConnectionString As String

#End Region

#Region "Constructor"

        ''' <summary>
        ''' Copies the global system connection string only when the configuration object exists and
        ''' its string is neither Nothing nor empty. Otherwise ConnectionString keeps its initial
        ''' value of Nothing.
        ''' </summary>
        Public Sub New()
            If ([GLOBAL].CONFIG IsNot Nothing) Then
                If (Not String.IsNullOrEmpty([GLOBAL].CONFIG.SystemConnectionString)) Then
                    ConnectionString = [GLOBAL].CONFIG.SystemConnectionString
                End If
            End If
        End Sub

#End Region

#Region "Consultas SELECT"

        ''' <summary>
        ''' Obtiene la informacion de un contacto
        ''' </summary>
        ''' <param name="Row"></param>
        ''' <returns></returns>
        Public Function GetContactInfo(ByVal Row As DataRow) As CLS_EmployeeUserInfo
            ' Any failure in the mapping below, including the missing-row exception, is caught and
            ' rethrown with the method prefix. Callers therefore see a plain Exception whose
            ' message starts with CLS_EndUserEmployeeDAL::GetContactInfo.
            Try

                ' A row is required. Every column below is read by name, so the row must come from
                ' a table that has all of them, or the indexer throws and the whole call fails.
                If (Row IsNot Nothing) Then
                    Dim Contact As CLS_EmployeeUserInfo = New CLS_EmployeeUserInfo

                    With Contact
                        ' Text columns go through ToString().Trim(), so a DBNull value becomes an
                        ' empty string instead of raising an error. Integer and flag columns are
                        ' checked with IsDBNull first, because converting DBNull to Integer would
                        ' throw.
                        .City = Row("Ciudad").ToString().Trim()
                        .RFC = Row("RFC").ToString().Trim()
                        .NumEmpleado = Row("Numeroempleado").ToString().Trim()
                        ' Integer columns are assigned only when not DBNull. A NULL leaves the
                        ' property as the new CLS_EmployeeUserInfo set it, so NULL and that
                        ' default cannot be told apart afterwards.
                        If (Not IsDBNull(Row("ClaveSupplier"))) Then
                            .ClientId = CType(Row("ClaveSupplier"), Integer)
                        End If
                        .District = Row("Colonia").ToString().Trim()
                        .Email = Row("Email").ToString().Trim()
                        If (Not IsDBNull(Row("Extension"))) Then
                            ' Extension can hold text: an empty string maps to 0, and any other
                            ' value is converted to Integer, so "123" gives 123. A value that is
                            ' not numeric, such as "12a", makes CType throw, and the call fails
                            ' through the Catch below.
                            .Extension = CType(IIf(Row("Extension") = String.Empty, 0, Row("Extension")), Integer)
                        End If
                        .Fax = Row("fax").ToString().Trim()
                        .FaxExtension = Row("FaxExtension").ToString().Trim()
                        If (Not IsDBNull(Row("Clave"))) Then
                            .Id = CType(Row("Clave"), Integer)
                        End If
                        If (Not IsDBNull(Row("activo"))) Then
                            ' activo is treated as a 1/0 flag. Only the value 1 sets IsActive, so
                            ' 0, any other number, or DBNull leaves IsActive as the new object set
                            ' it. Insert and Update write back exactly 1 or 0.
                            If (Row("activo") = 1) Then
                                .IsActive = True
                            End If
                        End If
                        ' QuienDecide follows the same rule as activo: only 1 sets IsWhoDecides,
                        ' and everything else, including DBNull, leaves the default.
                        If (Not IsDBNull(Row("QuienDecide"))) Then
                            If (Row("QuienDecide") = 1) Then
                                .IsWhoDecides = True
                            End If
                        End If
                        .Name = Row("Nombre").ToString().Trim()
                        ' The Pass column is read as trimmed text. The same column is matched by
                        ' the UserName and Password overload and by FindBy when Password is set.
                        .Password = Row("Pass").ToString().Trim()
                        .Position = Row("Puesto").ToString().Trim()
                        .PostCode = Row("CP").ToString().Trim()
                        If (Not IsDBNull(Row("clavestate"))) Then
                            .StateId = CType(Row("clavestate"), Integer)
                        End If
                        .Street = Row("Calle").ToString().Trim()
                        .Telephone = Row("Telefono").ToString().Trim()
                        .Telephone2 = Row("Telefono2").ToString().Trim()
                        .UserName = Row("UserName").ToString().Trim()
                        ' ClaveNiveles maps to DirectoryCode. Insert, Update and FindBy use the
                        ' same column name, so renaming it means changing all four places
                        ' together.
                        .DirectoryCode = Row("ClaveNiveles").ToString().Trim()
                        .Empresa = Row("Empresa").ToString().Trim()
                        .Notas = Row("Notas").ToString().Trim()
                        ' AdminUser is only read here. Insert and Update do not include it in
                        ' their field lists, so this class never changes it.
                        If (Not IsDBNull(Row("AdminUser"))) Then
                            .AdminUser = CType(Row("AdminUser"), Integer)
                        End If

                    End With
                    Return Contact
                Else
                    ' This is thrown inside the Try, so it reaches the caller wrapped by the Catch
                    ' below with the method prefix added.
                    Throw New Exception("El valor del parámetro Row no puede ser nulo")
                End If
            Catch ex As Exception
                ' The exception is logged to the console and replaced by a new Exception carrying
                ' only the prefixed message text. Callers can distinguish failures only by that
                ' text, not by exception type.
                Dim ErrorMessage As String = String.Format("CLS_EndUserEmployeeDAL::GetContactInfo. {0} ", ex.Message)
                Console.WriteLine(ErrorMessage)
                Throw New Exception(ErrorMessage)
            End Try
        End Function

        ''' <summary>
        '''  Obtiene la informacion de un contacto
        ''' </summary>
        ''' <param name="Id"></param>
        ''' <returns></returns>
        Public Function GetContactInfo(ByVal Id As Integer) As CLS_EmployeeUserInfo
            ' Returns Nothing when no row has this Clave. If several rows match, only the first
            ' row the query returns is mapped.
            Dim Contact As CLS_EmployeeUserInfo = Nothing
            Try
                ' The table name is looked up again on every call, through a new CLS_MAESTRA bound
                ' to this instance's connection string.
                Dim TableName As String = New CLS_MAESTRA() With {.ConnectionString = ConnectionString}.GetHeaderTableName(BookName)
                ' Id is an Integer, so it is formatted directly into the statement without quotes.
                ' For example, Id 42 produces a WHERE clause of Clave=42.
                Dim dt As DataTable = SqlHelper.ExecuteDatatable(String.Format("SELECT * FROM {0} WHERE {1}={2}", TableName, "Clave", Id), ConnectionString)
                ' A Nothing table and an empty table both fall through to the Nothing result
                ' rather than raising an error.
                If (dt IsNot Nothing) Then
                    If (dt.Rows.Count > 0) Then
                        Contact = GetContactInfo(dt.Rows(0))
                    End If
                End If
            Catch ex As Exception
                Dim ErrorMessage As String = String.Format("CLS_EndUserEmployeeDAL::GetContactInfo. {0} ", ex.Message)
                Console.WriteLine(ErrorMessage)
                Throw New Exception(ErrorMessage)
            End Try
            Return Contact
        End Function

        ''' <summary>
        ''' Obtiene la informacion de un contacto
        ''' </summary>
        ''' <param name="ContactId"></param>
        ''' <param name="BookId"></param>
        ''' <returns></returns>
        Public Function GetContactInfo(ByVal ContactId As Integer, ByVal BookId As Integer) As CLS_EmployeeUserInfo
            ' Same lookup as GetContactInfo(Id), except that the table comes from the numeric
            ' BookId. This lets the same row mapping read another book, as long as that book's
            ' table has every column GetContactInfo(DataRow) reads.
            Dim Contact As CLS_EmployeeUserInfo = Nothing
            Try
                ' If BookId resolves to no table, the resulting SQL is invalid and fails inside
                ' the Try. It is then reported through the Catch below.
                Dim TableName As String = New CLS_MAESTRA() With {.ConnectionString = ConnectionString}.GetHeaderTableName(BookId)
                Dim dt As DataTable = SqlHelper.ExecuteDatatable(String.Format("SELECT * FROM {0} WHERE {1}={2}", TableName, "Clave", ContactId), ConnectionString)
                If (dt IsNot Nothing) Then
                    If (dt.Rows.Count > 0) Then
                        Contact = GetContactInfo(dt.Rows(0))
                    End If
                End If
            Catch ex As Exception
                Dim ErrorMessage As String = String.Format("CLS_EndUserDA::GetContactInfo. {0} ", ex.Message)
                Console.WriteLine(ErrorMessage)
                Throw New Exception(ErrorMessage)
            End Try
            Return Contact
        End Function

        ''' <summary>
        ''' Obtiene la informacion de un contacto por el UserName
        ''' </summary>
        ''' <param name="UserName"></param>
        ''' <returns></returns>
        Public Function GetContactInfo(ByVal UserName As String, ByVal Password As String) As CLS_EmployeeUserInfo
            ' Returns the contact only when both UserName and Pass match exactly. Otherwise it
            ' returns Nothing.
            Dim Contact As CLS_EmployeeUserInfo = Nothing
            Try
                Dim TableName As String = New CLS_MAESTRA() With {.ConnectionString = ConnectionString}.GetHeaderTableName(BookName)
                ' Both values are embedded as quoted literals after each single quote is doubled,
                ' so O'Neil becomes 'O''Neil'. Since the comparison is plain equality, whether
                ' letter case matters depends on the database collation.
                Dim dt As DataTable = SqlHelper.ExecuteDatatable(String.Format("SELECT * FROM {0} WHERE {1}='{2}' AND {3}='{4}'", TableName, "UserName", Replace(UserName, "'", "''"), "Pass", Replace(Password, "'", "''")), ConnectionString)
                If (dt IsNot Nothing) Then
                    If (dt.Rows.Count > 0) Then
                        Contact = GetContactInfo(dt.Rows(0))
                    End If
                End If
            Catch ex As Exception
                Dim ErrorMessage As String = String.Format("CLS_EndUserEmployeeDAL::GetContactInfo. {0} ", ex.Message)
                Console.WriteLine(ErrorMessage)
                Throw New Exception(ErrorMessage)
            End Try
            Return Contact
        End Function

        ''' <summary>
        ''' Obtiene la informacion de un contacto por su numero de empleado
        ''' </summary>
        ''' <param name="NumEmpleado"></param>
        ''' <returns></returns>
        Public Function GetContactInfoByNumEmpleado(NumEmpleado As String) As CLS_EmployeeUserInfo
            ' Looks a contact up by employee number. Only the first match is returned, and the
            ' result is Nothing when none exists.
            Dim Contact As CLS_EmployeeUserInfo = Nothing
            Try
                Dim TableName As String = New CLS_MAESTRA() With {.ConnectionString = ConnectionString}.GetHeaderTableName(BookName)
                ' The employee number is compared as quoted text with single quotes doubled.
                ' Surrounding spaces in the argument are kept, so " 15" does not match a stored
                ' "15".
                Dim dt As DataTable = SqlHelper.ExecuteDatatable(String.Format("SELECT * FROM {0} WHERE {1}='{2}'", TableName, "Numeroempleado", Replace(NumEmpleado, "'", "''")), ConnectionString)
                If (dt IsNot Nothing) Then
                    If (dt.Rows.Count > 0) Then
                        Contact = GetContactInfo(dt.Rows(0))
                    End If
                End If
            Catch ex As Exception
                Dim ErrorMessage As String = String.Format("CLS_EndUserEmployeeDAL::GetContactInfo. {0} ", ex.Message)
                Console.WriteLine(ErrorMessage)
                Throw New Exception(ErrorMessage)
            End Try
            Return Contact
        End Function

        ''' <summary>
        ''' Obtiene la informacion de un contacto por el UserName
        ''' </summary>
        ''' <param name="UserName"></param>
        ''' <returns></returns>
        Public Function GetContactInfo(ByVal UserName As String) As CLS_EmployeeUserInfo
            ' Unlike the two-argument overload, this match ignores letter case and surrounding
            ' spaces on both sides of the comparison.
            Dim Contact As CLS_EmployeeUserInfo = Nothing
            Try
                Dim TableName As String = New CLS_MAESTRA() With {.ConnectionString = ConnectionString}.GetHeaderTableName(BookName)
                ' Both the column and the argument are trimmed and upper-cased before comparing,
                ' so "  abc " finds a row stored as "ABC". Single quotes are doubled after the
                ' upper-casing.
                Dim dt As DataTable = SqlHelper.ExecuteDatatable(String.Format("SELECT * FROM {0} WHERE UPPER(TRIM({1}))='{2}'", TableName, "UserName", Replace(UCase(Trim(UserName)), "'", "''")), ConnectionString)
                If (dt IsNot Nothing) Then
                    If (dt.Rows.Count > 0) Then
                        Contact = GetContactInfo(dt.Rows(0))
                    End If
                End If
            Catch ex As Exception
                Dim ErrorMessage As String = String.Format("CLS_EndUserEmployeeDAL::GetContactInfo. {0} ", ex.Message)
                Console.WriteLine(ErrorMessage)
                Throw New Exception(ErrorMessage)
            End Try
            Return Contact
        End Function


        ''' <summary>
        ''' Obtiene la informacion de un contacto por clave supplier
        ''' </summary>
        ''' <param name="ClaveSupplier"></param>
        ''' <returns></returns>
        Public Function GetContactInfoByClaveSupplier(ClaveSupplier As Integer) As CLS_EmployeeUserInfo
            ' Numeric match on ClaveSupplier. Only the first matching row is returned, even when
            ' several contacts share the same supplier key.
            Dim Contact As CLS_EmployeeUserInfo = Nothing
            Try
                Dim TableName As String = New CLS_MAESTRA() With {.ConnectionString = ConnectionString}.GetHeaderTableName(BookName)
                Dim dt As DataTable = SqlHelper.ExecuteDatatable(String.Format("SELECT * FROM {0} WHERE {1}={2}", TableName, "ClaveSupplier", ClaveSupplier), ConnectionString)
                If (dt IsNot Nothing) Then
                    If (dt.Rows.Count > 0) Then
                        Contact = GetContactInfo(dt.Rows(0))
                    End If
                End If
            Catch ex As Exception
                Dim ErrorMessage As String = String.Format("CLS_EndUserEmployeeDAL::GetContactInfo. {0} ", ex.Message)
                Console.WriteLine(ErrorMessage)
                Throw New Exception(ErrorMessage)
            End Try
            Return Contact
        End Function


        ''' <summary>
        ''' Obtiene la lista de contactos
        ''' </summary>
        ''' <returns></returns>
        Public Function GetContactsList() As List(Of CLS_EmployeeUserInfo)
            ' Passes a fresh instance to FindBy, which adds a filter only for fields that differ
            ' from another fresh instance. When the defaults agree, no filter is added, the query
            ' ends in WHERE (1=1), and the result is every row with a non-null Clave, or Nothing
            ' when the table is empty.
            Return Me.FindBy(New CLS_EmployeeUserInfo)
        End Function

#End Region

#Region "Insert"

        ''' <summary>
        ''' Inserta en la base de datos la informacion de un contacto
        ''' </summary>
        ''' <param name="Contact"></param>
        ''' <returns></returns>
        Public Function Insert(Contact As CLS_EmployeeUserInfo) As Integer
            ' Receives whatever Functions.InsertinBook returns and passes it straight back to the
            ' caller.
            Dim Identity As Integer
            Try
                If (Contact IsNot Nothing) Then

                    ' Each entry pairs a column name, a text value and a FieldType. Numbers and
                    ' flags are converted with CStr so that they fit the same string-valued list.
                    Dim Fields As List(Of Common.DataLayer.CLS_FieldValues) = New List(Of Common.DataLayer.CLS_FieldValues)

                    With Contact

                        ' These column names must stay in step with the names
                        ' GetContactInfo(DataRow) reads, or values saved here will not come back
                        ' on the next read.
                        Fields.Add(New Common.DataLayer.CLS_FieldValues("RFC", .RFC, FieldType.Texto))
                        Fields.Add(New Common.DataLayer.CLS_FieldValues("Numeroempleado", .NumEmpleado, FieldType.Texto))
                        Fields.Add(New Common.DataLayer.CLS_FieldValues("Ciudad", .City, FieldType.Texto))
                        ' ClientId is always written as CStr(.ClientId). A contact whose
                        ' ClaveSupplier was NULL when read is saved with the property's current
                        ' value, not with NULL.
                        Fields.Add(New Common.DataLayer.CLS_FieldValues("ClaveSupplier", CStr(.ClientId), FieldType.Numero))
                        Fields.Add(New Common.DataLayer.CLS_FieldValues("Colonia", .District, FieldType.Texto))
                        Fields.Add(New Common.DataLayer.CLS_FieldValues("Email", .Email, FieldType.Texto))
                        ' Extension is an Integer on the entity but is sent as Texto. For example,
                        ' 0 becomes "0", which GetContactInfo(DataRow) converts back to 0.
                        Fields.Add(New Common.DataLayer.CLS_FieldValues("Extension", CStr(.Extension), FieldType.Texto))
                        Fields.Add(New Common.DataLayer.CLS_FieldValues("fax", .Fax, FieldType.Texto))
                        Fields.Add(New Common.DataLayer.CLS_FieldValues("FaxExtension", .FaxExtension, FieldType.Texto))
                        ' Booleans are written as 1 or 0, the exact values GetContactInfo(DataRow)
                        ' tests for activo and QuienDecide. This keeps both flags stable across a
                        ' read-save cycle.
                        Fields.Add(New Common.DataLayer.CLS_FieldValues("activo", CStr(IIf(.IsActive, 1, 0)), FieldType.Numero))
                        Fields.Add(New Common.DataLayer.CLS_FieldValues("QuienDecide", CStr(IIf(.IsWhoDecides, 1, 0)), FieldType.Numero))
                        Fields.Add(New Common.DataLayer.CLS_FieldValues("Nombre", .Name, FieldType.Texto))
                        Fields.Add(New Common.DataLayer.CLS_FieldValues("Pass", .Password, FieldType.Texto))
                        Fields.Add(New Common.DataLayer.CLS_FieldValues("Puesto", .Position, FieldType.Texto))
                        Fields.Add(New Common.DataLayer.CLS_FieldValues("CP", .PostCode, FieldType.Texto))
                        Fields.Add(New Common.DataLayer.CLS_FieldValues("clavestate", CStr(.StateId), FieldType.Numero))
                        Fields.Add(New Common.DataLayer.CLS_FieldValues("Calle", .Street, FieldType.Texto))
                        Fields.Add(New Common.DataLayer.CLS_FieldValues("Telefono", .Telephone, FieldType.Texto))
                        Fields.Add(New Common.DataLayer.CLS_FieldValues("Telefono2", .Telephone2, FieldType.Texto))
                        Fields.Add(New Common.DataLayer.CLS_FieldValues("UserName", .UserName, FieldType.Texto))
                        Fields.Add(New Common.DataLayer.CLS_FieldValues("ClaveNiveles", .DirectoryCode, FieldType.Texto))
                        Fields.Add(New Common.DataLayer.CLS_FieldValues("Empresa", .Empresa, FieldType.Texto))
                        Fields.Add(New Common.DataLayer.CLS_FieldValues("Notas", .Notas, FieldType.Texto))

                        ' Clave is not in this list, unlike in Update. The third argument is
                        ' passed as Nothing, and the value returned by InsertinBook becomes the
                        ' result.
                        Identity = Functions.InsertinBook(BookName, Fields, Nothing, ConnectionString)

                    End With
                Else
                    ' This is thrown inside the Try, so the caller receives it wrapped with the
                    ' CLS_EndUserEmployeeDAL prefix.
                    Throw New Exception("El parámetro Contact no puede ser nulo")
                End If
            Catch ex As Exception
                ' The prefix here has no method name, unlike the other methods, so messages from
                ' Insert start with just the class name.
                Dim ErrorMessage As String = String.Format("CLS_EndUserEmployeeDAL. {0} ", ex.Message)
                Console.WriteLine(ErrorMessage)
                Throw New Exception(ErrorMessage)
            End Try
            Return Identity
        End Function

#End Region

#Region "Update"

        ''' <summary>
        ''' Actualiza la informacion de un contacto
        ''' </summary>
        ''' <param name="Contact"></param>
        ''' <returns></returns>
        Public Function Update(ByVal Contact As CLS_EmployeeUserInfo) As Integer
            ' Holds the value returned by Functions.UpdateinBook, which is passed back unchanged.
            Dim Identity As Integer
            Try

                ' There is no null check here. A Nothing contact fails when the With block reads
                ' its members, and that error surfaces through the wrapped exception in the Catch
                ' below.
                Dim Fields As List(Of Common.DataLayer.CLS_FieldValues) = New List(Of Common.DataLayer.CLS_FieldValues)

                With Contact
                    ' Update includes Clave in the field list and also passes .Id to UpdateinBook
                    ' to identify the row. Id must therefore hold the key of the row being
                    ' changed, usually one read earlier through GetContactInfo.
                    Fields.Add(New Common.DataLayer.CLS_FieldValues("Clave", CStr(.Id), FieldType.Numero))
                    Fields.Add(New Common.DataLayer.CLS_FieldValues("RFC", .RFC, FieldType.Texto))
                    Fields.Add(New Common.DataLayer.CLS_FieldValues("Numeroempleado", .NumEmpleado, FieldType.Texto))
                    Fields.Add(New Common.DataLayer.CLS_FieldValues("Ciudad", .City, FieldType.Texto))
                    Fields.Add(New Common.DataLayer.CLS_FieldValues("ClaveSupplier", CStr(.ClientId), FieldType.Numero))
                    Fields.Add(New Common.DataLayer.CLS_FieldValues("Colonia", .District, FieldType.Texto))
                    Fields.Add(New Common.DataLayer.CLS_FieldValues("Email", .Email, FieldType.Texto))
                    Fields.Add(New Common.DataLayer.CLS_FieldValues("Extension", CStr(.Extension), FieldType.Texto))
                    Fields.Add(New Common.DataLayer.CLS_FieldValues("fax", .Fax, FieldType.Texto))
                    Fields.Add(New Common.DataLayer.CLS_FieldValues("FaxExtension", .FaxExtension, FieldType.Texto))
                    Fields.Add(New Common.DataLayer.CLS_FieldValues("activo", CStr(IIf(.IsActive, 1, 0)), FieldType.Numero))
                    Fields.Add(New Common.DataLayer.CLS_FieldValues("QuienDecide", CStr(IIf(.IsWhoDecides, 1, 0)), FieldType.Numero))
                    Fields.Add(New Common.DataLayer.CLS_FieldValues("Nombre", .Name, FieldType.Texto))
                    Fields.Add(New Common.DataLayer.CLS_FieldValues("Pass", .Password, FieldType.Texto))
                    Fields.Add(New Common.DataLayer.CLS_FieldValues("Puesto", .Position, FieldType.Texto))
                    Fields.Add(New Common.DataLayer.CLS_FieldValues("CP", .PostCode, FieldType.Texto))
                    Fields.Add(New Common.DataLayer.CLS_FieldValues("clavestate", CStr(.StateId), FieldType.Numero))
                    Fields.Add(New Common.DataLayer.CLS_FieldValues("Calle", .Street, FieldType.Texto))
                    Fields.Add(New Common.DataLayer.CLS_FieldValues("Telefono", .Telephone, FieldType.Texto))
                    Fields.Add(New Common.DataLayer.CLS_FieldValues("Telefono2", .Telephone2, FieldType.Texto))
                    Fields.Add(New Common.DataLayer.CLS_FieldValues("UserName", .UserName, FieldType.Texto))
                    Fields.Add(New Common.DataLayer.CLS_FieldValues("ClaveNiveles", .DirectoryCode, FieldType.Texto))
                    Fields.Add(New Common.DataLayer.CLS_FieldValues("Empresa", .Empresa, FieldType.Texto))
                    Fields.Add(New Common.DataLayer.CLS_FieldValues("Notas", .Notas, FieldType.Texto))

                    ' The argument order matches Insert, with the row key inserted before the
                    ' connection string.
                    Identity = Functions.UpdateinBook(BookName, Fields, Nothing, .Id, ConnectionString)
                End With
            Catch ex As Exception
                ' Messages are prefixed with CLS_EndUserEmployeeDAL::Update, which lets callers
                ' tell update failures apart from read and insert failures.
                Dim ErrorMessage As String = "CLS_EndUserEmployeeDAL::Update. " & ex.Message
                Console.WriteLine(ErrorMessage)
                Throw New Exception(ErrorMessage)
            End Try
            Return Identity
        End Function

#End Region

#Region "Consultas de busqueda avanzada"

        ''' <summary>
        ''' Obtiene la informacion de un contacto en base a los parametros especificados
        ''' </summary>
        ''' <param name="User"></param>
        ''' <returns></returns>
        Public Function FindBy(User As CLS_EmployeeUserInfo) As List(Of CLS_EmployeeUserInfo)
            ' The list is created only when rows come back. With no matching rows the method
            ' returns Nothing, not an empty list, so callers must check for Nothing.
            Dim ContactList As List(Of CLS_EmployeeUserInfo) = Nothing
            Try
                If (User IsNot Nothing) Then

                    ' The table name is looked up once and reused for the single query below.
                    Dim TableName As String = New CLS_MAESTRA() With {.ConnectionString = ConnectionString}.GetHeaderTableName(BookName)

                    ' An empty or Nothing table name means the book is unknown. The method then
                    ' throws "La entidad ... no existe" instead of running the query.
                    If (Not String.IsNullOrEmpty(TableName)) Then
                        Dim Condition As StringBuilder = New StringBuilder()
                        ' EmptyUser is the baseline: a field adds a filter only when its value
                        ' differs from a freshly built instance. As a result, a value equal to the
                        ' default, such as Id 0, can never be searched for.
                        Dim EmptyUser As CLS_EmployeeUserInfo = New CLS_EmployeeUserInfo()

                        With User
                            ' Text fields are compared after ToString().Trim(). If one of these
                            ' properties is Nothing, the .ToString() call throws, and the error is
                            ' reported through the Catch below.
                            If (.RFC.ToString().Trim() <> EmptyUser.RFC.ToString().Trim()) Then
                                ' Every block appends " AND " only when something has already been
                                ' written. Setting RFC and Email therefore builds RFC='X' AND
                                ' Email='Y', with no leading AND.
                                If (Condition.ToString().Trim() <> String.Empty) Then
                                    Condition.Append(" AND ")
                                End If

                                ' Text values pass through ModFunciones.sqlEscape and are wrapped
                                ' in single quotes. The numeric keys further down (ClaveSupplier,
                                ' Clave, clavestate) are written bare.
                                Condition.AppendFormat("{0}='{1}'", "RFC", ModFunciones.sqlEscape(.RFC))
                            End If
                            If (.NumEmpleado.ToString().Trim() <> EmptyUser.NumEmpleado.ToString().Trim()) Then
                                If (Condition.ToString().Trim() <> String.Empty) Then
                                    Condition.Append(" AND ")
                                End If

                                Condition.AppendFormat("{0}='{1}'", "Numeroempleado", ModFunciones.sqlEscape(.NumEmpleado))
                            End If
                            If (.City.ToString().Trim() <> EmptyUser.City.ToString().Trim()) Then
                                If (Condition.ToString().Trim() <> String.Empty) Then
                                    Condition.Append(" AND ")
                                End If

                                Condition.AppendFormat("{0}='{1}'", "Ciudad", ModFunciones.sqlEscape(.City))
                            End If
                            ' ClientId is compared as a number and written without quotes, so
                            ' ClientId 7 adds ClaveSupplier=7.
                            If (.ClientId <> EmptyUser.ClientId) Then
                                If (Condition.ToString().Trim() <> String.Empty) Then
                                    Condition.Append(" AND ")
                                End If

                                Condition.AppendFormat("{0}={1}", "ClaveSupplier", .ClientId)
                            End If
                            If (.District.ToString().Trim() <> EmptyUser.District.ToString().Trim()) Then
                                If (Condition.ToString().Trim() <> String.Empty) Then
                                    Condition.Append(" AND ")
                                End If

                                Condition.AppendFormat("{0}='{1}'", "Colonia", ModFunciones.sqlEscape(.District))
                            End If
                            If (.Email.ToString().Trim() <> EmptyUser.Email.ToString().Trim()) Then
                                If (Condition.ToString().Trim() <> String.Empty) Then
                                    Condition.Append(" AND ")
                                End If

                                Condition.AppendFormat("{0}='{1}'", "Email", ModFunciones.sqlEscape(.Email))
                            End If
                            ' Extension is an Integer on the entity, but here it is compared as
                            ' text and quoted in the SQL, matching how Insert stores it as Texto.
                            ' Extension 120 adds Extension='120'.
                            If (.Extension.ToString().Trim() <> EmptyUser.Extension.ToString().Trim()) Then
                                If (Condition.ToString().Trim() <> String.Empty) Then
                                    Condition.Append(" AND ")
                                End If

                                Condition.AppendFormat("{0}='{1}'", "Extension", ModFunciones.sqlEscape(CStr(.Extension)))
                            End If
                            If (.Fax.ToString().Trim() <> EmptyUser.Fax.ToString().Trim()) Then
                                If (Condition.ToString().Trim() <> String.Empty) Then
                                    Condition.Append(" AND ")
                                End If

                                Condition.AppendFormat("{0}='{1}'", "fax", ModFunciones.sqlEscape(.Fax))
                            End If
                            ' Id becomes a Clave=n filter. Combined with other fields, it narrows
                            ' the result to at most the rows with that key.
                            If (.Id <> EmptyUser.Id) Then
                                If (Condition.ToString().Trim() <> String.Empty) Then
                                    Condition.Append(" AND ")
                                End If

                                Condition.AppendFormat("{0}={1}", "Clave", .Id)
                            End If
                            If (.Name.ToString().Trim() <> EmptyUser.Name.ToString().Trim()) Then
                                If (Condition.ToString().Trim() <> String.Empty) Then
                                    Condition.Append(" AND ")
                                End If

                                Condition.AppendFormat("{0}='{1}'", "Nombre", ModFunciones.sqlEscape(.Name))
                            End If
                            ' A set Password adds an exact Pass match, the same column the
                            ' credential overload of GetContactInfo uses.
                            If (.Password.ToString().Trim() <> EmptyUser.Password.ToString().Trim()) Then
                                If (Condition.ToString().Trim() <> String.Empty) Then
                                    Condition.Append(" AND ")
                                End If

                                Condition.AppendFormat("{0}='{1}'", "Pass", ModFunciones.sqlEscape(.Password))
                            End If
                            If (.Position.ToString().Trim() <> EmptyUser.Position.ToString().Trim()) Then
                                If (Condition.ToString().Trim() <> String.Empty) Then
                                    Condition.Append(" AND ")
                                End If

                                Condition.AppendFormat("{0}='{1}'", "Puesto", ModFunciones.sqlEscape(.Position))
                            End If
                            If (.PostCode.ToString().Trim() <> EmptyUser.PostCode.ToString().Trim()) Then
                                If (Condition.ToString().Trim() <> String.Empty) Then
                                    Condition.Append(" AND ")
                                End If

                                Condition.AppendFormat("{0}='{1}'", "CP", ModFunciones.sqlEscape(.PostCode))
                            End If
                            If (.StateId <> EmptyUser.StateId) Then
                                If (Condition.ToString().Trim() <> String.Empty) Then
                                    Condition.Append(" AND ")
                                End If

                                Condition.AppendFormat("{0}={1}", "clavestate", .StateId)
                            End If
                            If (.Street.ToString().Trim() <> EmptyUser.Street.ToString().Trim().Trim()) Then
                                If (Condition.ToString().Trim() <> String.Empty) Then
                                    Condition.Append(" AND ")
                                End If

                                Condition.AppendFormat("{0}='{1}'", "Calle", ModFunciones.sqlEscape(.Street))
                            End If
                            If (.Telephone.ToString().Trim() <> EmptyUser.Telephone.ToString().Trim().Trim()) Then
                                If (Condition.ToString().Trim() <> String.Empty) Then
                                    Condition.Append(" AND ")
                                End If

                                Condition.AppendFormat("{0}='{1}'", "Telefono", ModFunciones.sqlEscape(.Telephone))
                            End If
                            If (.Telephone2.ToString().Trim() <> EmptyUser.Telephone2.ToString().Trim().Trim()) Then
                                If (Condition.ToString().Trim() <> String.Empty) Then
                                    Condition.Append(" AND ")
                                End If

                                Condition.AppendFormat("{0}='{1}'", "Telefono2", ModFunciones.sqlEscape(.Telephone2))
                            End If
                            ' Whether UserName differs from the baseline is decided ignoring case.
                            ' The SQL test, however, is plain equality with the original casing,
                            ' so case sensitivity in the query depends on the database collation.
                            If (.UserName.Trim().ToLower() <> EmptyUser.UserName.Trim().ToLower()) Then
                                If (Condition.ToString().Trim() <> String.Empty) Then
                                    Condition.Append(" AND ")
                                End If

                                Condition.AppendFormat("{0}='{1}'", "UserName", ModFunciones.sqlEscape(.UserName))
                            End If

                            ' String.Compare with ignoreCase True accepts Nothing on either side
                            ' without throwing. These last three fields therefore tolerate
                            ' Nothing, unlike the ToString() checks above.
                            If (String.Compare(.DirectoryCode, EmptyUser.DirectoryCode, True) <> 0) Then
                                If (Condition.ToString().Trim() <> String.Empty) Then
                                    Condition.Append(" AND ")
                                End If

                                Condition.AppendFormat("{0}='{1}'", "ClaveNiveles", ModFunciones.sqlEscape(.DirectoryCode))
                            End If

                            If (String.Compare(.Empresa, EmptyUser.Empresa, True) <> 0) Then
                                If (Condition.ToString().Trim() <> String.Empty) Then
                                    Condition.Append(" AND ")
                                End If

                                Condition.AppendFormat("{0}='{1}'", "Empresa", ModFunciones.sqlEscape(.Empresa))
                            End If

                            If (String.Compare(.Notas, EmptyUser.Notas, True) <> 0) Then
                                If (Condition.ToString().Trim() <> String.Empty) Then
                                    Condition.Append(" AND ")
                                End If

                                Condition.AppendFormat("{0}='{1}'", "Notas", ModFunciones.sqlEscape(.Notas))
                            End If


                        End With


                        ' Adds " AND " only if at least one filter was written, so that the
                        ' closing term joins cleanly.
                        If (Condition.ToString().Trim() <> String.Empty) Then
                            Condition.Append(" AND ")
                        End If

                        ' Closing the clause with (1=1) keeps the WHERE valid when no field
                        ' differs from the defaults. The query then returns all rows; with filters
                        ' it reads, for example, RFC='X' AND (1=1).
                        Condition.Append("(1=1)")

                        ' The whole condition string is placed after WHERE in a single SELECT *,
                        ' so every column needed by GetContactInfo(DataRow) is present.
                        Dim dt As DataTable = SqlHelper.ExecuteDatatable(String.Format("SELECT * FROM {0} WHERE {1}", TableName, Condition.ToString()), ConnectionString)


                        If (dt IsNot Nothing) Then
                            If (dt.Rows.Count > 0) Then
                                ContactList = New List(Of CLS_EmployeeUserInfo)
                                Dim Row As DataRow

                                ' Each row is mapped through GetContactInfo(DataRow). A mapping
                                ' failure aborts the whole search instead of skipping the row.
                                For Each Row In dt.Rows
                                    ' Rows with a NULL Clave are skipped. The list can therefore
                                    ' be shorter than the row count, and if every row is skipped
                                    ' the result is an empty list rather than Nothing.
                                    If (Not IsDBNull(Row("Clave"))) Then
                                        ContactList.Add(Me.GetContactInfo(Row))
                                    End If
                                Next
                            End If
                        End If
                    Else
                        ' This is thrown inside the Try, so the caller sees it with the FindBy
                        ' prefix added.
                        Throw New Exception(String.Format("La entidad {0} no existe", BookName))
                    End If
                Else
                    ' A Nothing search object is rejected before any table lookup happens.
                    Throw New Exception("El valor del parámetro user no pueda ser nulo")
                End If
            Catch ex As Exception
                Dim ErrorMessage As String = String.Format("CLS_EndUserEmployeeDAL::FindBy. {0} ", ex.Message)
                Console.WriteLine(ErrorMessage)
                Throw New Exception(ErrorMessage)
            End Try
            Return ContactList
        End Function

#End Region

#Region "Consultas de ayuda"

#Region "Consultas de ayuda simples"

        ''' <summary>
        ''' Obtiene la tabla de ayuda
        ''' </summary>
        ''' <returns></returns>
        Public Function GetSimpleHelpTable() As DataTable
            ' Returns every row of the book table as two columns: ID taken from UserName and
            ' Descripcion taken from Nombre. The rows are neither filtered nor ordered.
            Dim dt As DataTable = Nothing
            Try

                ' The table is looked up by BookName, unlike the overload below, which uses a
                ' numeric BookId.
                Dim TableName As String = New CLS_MAESTRA() With {.ConnectionString = ConnectionString}.GetHeaderTableName(BookName)

                If (Not String.IsNullOrEmpty(TableName)) Then

                    dt = SqlHelper.ExecuteDatatable(String.Format("SELECT {0} AS ID, {1} AS Descripcion FROM {2}", "UserName", "Nombre", TableName), ConnectionString)

                Else
                    ' An unknown book yields this message, which reaches the caller with the
                    ' GetSimpleHelpTable prefix added.
                    Throw New Exception(String.Format("La entidad {0} no existe", BookName))
                End If
            Catch ex As Exception
                Dim ErrorMessage As String = String.Format("CLS_EndUserEmployeeDAL::GetSimpleHelpTable. {0} ", ex.Message)
                Console.WriteLine(ErrorMessage)
                Throw New Exception(ErrorMessage)
            End Try
            Return dt
        End Function

        ''' <summary>
        ''' Obtiene la tabla de ayuda en un nivel del árbol directorio
        ''' </summary>
        ''' <param name="DirectoryCode">El path del directorio actual</param>
        ''' <returns>DataTable</returns>
        Public Function GetSimpleHelpTable(DirectoryCode As String, BookId As Integer) As DataTable
            ' Lists the users one level under a directory node by matching a prefix of UserName,
            ' not of ClaveNiveles.
            Dim dt As DataTable = Nothing
            Try
                ' The table comes from BookId. The error text below, however, names the entity by
                ' BookName whichever BookId was given.
                Dim TableName As String = New CLS_MAESTRA() With {.ConnectionString = ConnectionString}.GetHeaderTableName(BookId)
                If (Not String.IsNullOrEmpty(TableName)) Then
                    ' Matches any UserName that starts with the code followed by a dot. For
                    ' example, "01" matches "01.", "01.5" and "01.5.2", but not "015". Only quotes
                    ' are doubled, so a % or _ inside DirectoryCode still acts as a LIKE wildcard.
                    dt = SqlHelper.ExecuteDatatable(String.Format("SELECT UserName AS ID, Nombre AS Descripcion FROM {0} WHERE UserName LIKE '{1}.%'", TableName, Replace(DirectoryCode, "'", "''")), ConnectionString)
                Else
                    Throw New Exception(String.Format("La entidad {0} no existe", BookName))
                End If
            Catch ex As Exception
                Dim ErrorMessage As String = String.Format("CLS_EndUserEmployeeDAL::GetSimpleHelpTable. {0} ", ex.Message)
                Console.WriteLine(ErrorMessage)
                Throw New Exception(ErrorMessage)
            End Try
            Return dt
        End Function


#End Region

#End Region

#Region "Consultas de Reportes"

        ''' <summary>
        ''' Obtiene un reporte
        ''' </summary>
        Public Function GetReport(User As String, Name As String, Company As String) As DataTable
            ' Returns a table of user name, name, company text, state name and country name,
            ' ordered by Nombre. Empty filter arguments are ignored.
            Dim dt As DataTable = Nothing
            Try

                ' One CLS_MAESTRA instance looks up the user, company, supplier and country
                ' tables. The states table is referenced by the literal name STATES instead.
                Dim ManagerDA = New CLS_MAESTRA() With {.ConnectionString = ConnectionString}
                Dim TableName As String = ManagerDA.GetHeaderTableName(BookName)
                Dim CompanyManagerTableName As String = ManagerDA.GetHeaderTableName("c_Company")
                Dim SupplierTableName As String = ManagerDA.GetHeaderTableName("c_Supplier")
                Dim CountryTableName As String = ManagerDA.GetHeaderTableName("c_Country")
                Dim Condition As StringBuilder = New StringBuilder()
                ' In Visual Basic, Nothing compares equal to String.Empty, so a Nothing argument
                ' is skipped just like an empty one. Each filter that is set adds its own " AND
                ' U.column..." term.
                If (User <> String.Empty) Then
                    Condition.AppendFormat(" AND U.{0}='{1}'", "UserName", Replace(User, "'", "''"))
                End If
                ' Nombre is an exact match, with single quotes doubled before embedding.
                If (Name <> String.Empty) Then
                    Condition.AppendFormat(" AND U.{0}='{1}'", "Nombre", Replace(Name, "'", "''"))
                End If
                If (Company <> String.Empty) Then
                    ' Company is a substring match. For example, "Nor" adds
                    ' U.NombreCompaniamanager LIKE '%Nor%', which finds any company text
                    ' containing it.
                    Condition.AppendFormat(" AND U.{0} LIKE '%{1}%'", "NombreCompaniamanager", Replace(Company, "'", "''"))
                End If

                ' The table name is checked for both Nothing and blank before the query is built.
                If (TableName IsNot Nothing AndAlso TableName.Trim() <> String.Empty) Then
                    ' The query is assembled from three String.Format pieces: a SELECT taking the
                    ' state and country names from State.NameField and Country.NameField, a FROM
                    ' whose LEFT JOINs keep users without a company, supplier or state (returning
                    ' NULL there), and WHERE (1=1) followed by the filters and ORDER BY U.Nombre.
                    ' With User "abc", the WHERE becomes (1=1) AND U.UserName='abc'.
                    dt = SqlHelper.ExecuteDatatable(String.Format("SELECT U.{0}, U.{1}, U.{2}, STATES." & State.NameField & " AS Estado, PAISES." & Country.NameField & " AS Pais", "UserName", "Nombre", "NombreCompaniamanager") & String.Format(" FROM {0} U LEFT JOIN {1} M ON M.CVE_MANAG=U.Clavecompaniamanager LEFT JOIN " & SupplierTableName & " S ON S.CVE_SUP=U.{2} LEFT JOIN STATES ON STATES.CVE_STATE=U.clavestate LEFT JOIN " & CountryTableName & " PAISES ON STATES." & State.CountryIdField & "=PAISES.Codigopaises", TableName, CompanyManagerTableName, "ClaveSupplier") & String.Format(" WHERE (1=1){0} ORDER BY U.{1}", Condition.ToString(), "Nombre"), ConnectionString)
                Else
                    ' Logs before throwing, so this message also appears a second time through the
                    ' Catch below.
                    Console.WriteLine("El book no existe")
                    Throw New Exception("El book no existe")
                End If

            Catch ex As Exception
                ' Unlike the other methods, the caught exception is rethrown as the same object
                ' rather than wrapped. Callers receive the original type and message, without the
                ' method prefix.
                Console.WriteLine(String.Format("CLS_EndUserEmployeeDAL::FindBy. {0} ", ex.Message))
                Throw ex
            End Try
            Return dt
        End Function

#End Region

    End Class
End Namespace
