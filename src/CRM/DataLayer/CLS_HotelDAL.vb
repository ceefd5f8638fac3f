' Reads and writes hotel configuration records in the CRM_Hotels book: code, name, description,
' server, port, stats type and administrator email. GetEntityObject turns a header-table row into
' a CLS_HotelInfo. Insert and Update pack the object's properties into CLS_FieldValues lists for
' the eBOOK book functions. FindBy builds a filter from the properties that differ from a new
' CLS_HotelInfo, runs it against the book's header table and maps each row back.
' GetSimpleHelpTable returns just the name column. On failure, each method logs a message prefixed
' with the class and method name to the console and rethrows it as a new exception.
Imports System.Text
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.CRM.EntityObjects
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer

Namespace CRM.DataLayer

    Public Class CLS_HotelDAL

#Region "Campos de la tabla CRM_Hotels"

        ''' <summary>
        ''' Nombre del libro de la tabla CRM_Hotels
        ''' </summary>
        Public Const BookName As String = "CRM_Hotels"

        ''' <summary>
        ''' Nombre del campo que contiene el codigo del hotel
        ''' </summary>
        Public Const CodeField As String = "Code"

        ''' <summary>
        ''' Nombre del campo que contiene el nombre del Hotel
        ''' </summary>
        Public Const NameField As String = "Name"

        ''' <summary>
        ''' Nombre del campo que contiene la descripcion del Hotel
        ''' </summary>
        Public Const DescriptionField As String = "Description"

        ''' <summary>
        ''' Nombre del campo que contiene el servidor en donde se encuentra el Hotel
        ''' </summary>
        Public Const ServerField As String = "Server"

        ''' <summary>
        ''' Nombre del campo que contiene el puerto al cual hace conexión el Hotel
        ''' </summary>
        Public Const PortField As String = "Port"

        ''' <summary>
        ''' Nombre del campo que define el tipo de servidor del hotel
        ''' </summary>
        Public Const StatsTypeField As String = "TypTab"

        ''' <summary>
        ''' Email electronico del administrador del Hotel
        ''' </summary>
        Public Const EmailHotelAdminField As String = "EmailHotelAdmin"


#End Region


#Region "Métodos de la clase"
        ''' <summary>
        ''' Returns Nothing for a Nothing row. Text columns go through ToString.Trim, so a DBNull
        ''' yields an empty string, while Id and Port are skipped on DBNull and keep the
        ''' constructor's value. StatType is skipped when the column's trimmed text is empty, which
        ''' covers both DBNull and blank text; otherwise the raw column value is assigned.
        ''' </summary>
        Public Shared Function GetEntityObject(ByVal Row As System.Data.DataRow) As CLS_HotelInfo
            Dim Hotel As CLS_HotelInfo = Nothing
            Try
                If Row IsNot Nothing Then
                    Hotel = New CLS_HotelInfo
                    With Hotel
                        .Code = Row(CodeField).ToString.Trim 'Código del hotel
                        .Description = Row(DescriptionField).ToString.Trim 'Descripción del hotel
                        If Not IsDBNull(Row(eBOOK.DataLayer.Functions.GetFrozenFieldName)) Then
                            .Id = Row(eBOOK.DataLayer.Functions.GetFrozenFieldName)  'Id del hotel
                        End If
                        .Name = Row(NameField).ToString.Trim 'Nombre del Hotel
                        If Not IsDBNull(Row(PortField)) Then
                            .Port = Row(PortField) 'Puerto al cual hace conexión el hotel
                        End If
                        If Not String.IsNullOrEmpty(Row(StatsTypeField).ToString.Trim) Then
                            .StatType = Row(StatsTypeField) 'Tipo de servidor de Hotel
                        End If
                        .Server = Row(ServerField).ToString.Trim 'El servidor en donde se encuentra el Hotel
                        .EmailHotelAdministrator = Row(EmailHotelAdminField).ToString.Trim 'Email electrónico del administrador del Hotel
                    End With
                End If
            Catch ex As Exception
                Dim ErrDesc As String = String.Format("CLS_HotelDAL.GetEntityObject -> {0}", ex.Message)
                Console.WriteLine(ErrDesc)
                Throw New Exception(ErrDesc)
            End Try
            Return Hotel
        End Function

        ''' <summary>
        ''' Code is sent as a Clave field, Port as Numero and every other property as Texto. Id is
        ''' not sent, and the integer from InsertinBook is returned unchanged.
        ''' </summary>
        Public Shared Function Insert(ByVal HotelConfig As CLS_HotelInfo) As Integer
            Try
                If HotelConfig IsNot Nothing Then
                    Dim FieldList As New List(Of CLS_FieldValues)
                    With HotelConfig
                        FieldList.Add(New CLS_FieldValues(CodeField, .Code, ModEnums.FieldType.Clave))
                        FieldList.Add(New CLS_FieldValues(NameField, .Name, ModEnums.FieldType.Texto))
                        FieldList.Add(New CLS_FieldValues(DescriptionField, .Description, ModEnums.FieldType.Texto))
                        FieldList.Add(New CLS_FieldValues(ServerField, .Server, ModEnums.FieldType.Texto))
                        FieldList.Add(New CLS_FieldValues(PortField, .Port, ModEnums.FieldType.Numero))
                        FieldList.Add(New CLS_FieldValues(StatsTypeField, .StatType, ModEnums.FieldType.Texto))
                        FieldList.Add(New CLS_FieldValues(EmailHotelAdminField, .EmailHotelAdministrator, ModEnums.FieldType.Texto))
                    End With
                    Return eBOOK.DataLayer.Functions.InsertinBook(BookName, FieldList)
                Else
                    ' This is thrown inside the Try, so the catch wraps it once more and the
                    ' message ends up with the Insert prefix twice.
                    Throw New Exception("CLS_HotelDAL.Insert -> El objeto donde se guardara la información es nulo.")
                End If
            Catch ex As Exception
                Dim ErrDesc As String = String.Format("CLS_HotelDAL.Insert -> {0}", ex.Message)
                Console.WriteLine(ErrDesc)
                Throw New Exception(ErrDesc)
            End Try
        End Function

        ''' <summary>
        ''' Rejects a Nothing object and also an Id of zero, so the object needs the frozen-field Id
        ''' that GetEntityObject reads. The field list repeats the Insert fields with the frozen
        ''' field and Id placed first, and Id is passed again as the record key argument of
        ''' UpdateinBook.
        ''' </summary>
        Public Shared Function Update(ByVal HotelConfig As CLS_HotelInfo) As Integer
            Try
                If HotelConfig IsNot Nothing AndAlso HotelConfig.Id <> 0 Then
                    Dim FieldList As New List(Of CLS_FieldValues)
                    With HotelConfig
                        FieldList.Add(New CLS_FieldValues(eBOOK.DataLayer.Functions.GetFrozenFieldName, .Id, ModEnums.FieldType.Numero))
                        FieldList.Add(New CLS_FieldValues(CodeField, .Code, ModEnums.FieldType.Clave))
                        FieldList.Add(New CLS_FieldValues(NameField, .Name, ModEnums.FieldType.Texto))
                        FieldList.Add(New CLS_FieldValues(DescriptionField, .Description, ModEnums.FieldType.Texto))
                        FieldList.Add(New CLS_FieldValues(ServerField, .Server, ModEnums.FieldType.Texto))
                        FieldList.Add(New CLS_FieldValues(PortField, .Port, ModEnums.FieldType.Numero))
                        FieldList.Add(New CLS_FieldValues(StatsTypeField, .StatType, ModEnums.FieldType.Texto))
                        FieldList.Add(New CLS_FieldValues(EmailHotelAdminField, .EmailHotelAdministrator, ModEnums.FieldType.Texto))
                    End With
                    Return eBOOK.DataLayer.Functions.UpdateinBook(BookName, FieldList, , HotelConfig.Id)
                Else
                    Throw New Exception("CLS_HotelDAL.Insert -> El objeto donde se guardara la información es nulo.")
                End If
            Catch ex As Exception
                Dim ErrDesc As String = String.Format("CLS_HotelDAL.Update -> {0}", ex.Message)
                Console.WriteLine(ErrDesc)
                Throw New Exception(ErrDesc)
            End Try
        End Function

        ''' <summary>
        ''' Works as query-by-example over all eight properties. Each property that differs from its
        ''' value on a new CLS_HotelInfo adds an equality condition; the conditions are joined by
        ''' ConstSiguienteElemento and closed with CondDefault. For example, a set Code and Port
        ''' 8080 with the rest at their defaults give the Code condition, the separator, the Port
        ''' condition, the separator and CondDefault. A property set to its default value cannot be
        ''' searched on. Returns Nothing rather than an empty list when no row matches.
        ''' </summary>
        Public Overloads Shared Function FindBy(ByVal HotelConfig As CLS_HotelInfo) As List(Of CLS_HotelInfo)
            Dim RetList As List(Of CLS_HotelInfo) = Nothing
            Try
                If HotelConfig IsNot Nothing Then
                    Dim SearchObj As CLS_HotelInfo = Nothing
                    Dim WhereStr As StringBuilder = Nothing
                    SearchObj = New CLS_HotelInfo
                    WhereStr = New StringBuilder()
                    Dim SQLStr As String
                    'Preparacion del filtro
                    With HotelConfig

                        If .Code <> SearchObj.Code Then
                            If Not String.IsNullOrEmpty(WhereStr.ToString.Trim) Then WhereStr.Append(ConstSiguienteElemento)
                            WhereStr.Append(String.Format(ConstCampoIgual, CodeField, PROCNASA.Funciones.sqlEscape(.Code)))
                        End If

                        If .Description <> SearchObj.Description Then
                            If Not String.IsNullOrEmpty(WhereStr.ToString.Trim) Then WhereStr.Append(ConstSiguienteElemento)
                            WhereStr.Append(String.Format(ConstCampoIgual, DescriptionField, PROCNASA.Funciones.sqlEscape(.Description)))
                        End If

                        ' Id is formatted in directly without sqlEscape, while the text properties
                        ' around it are escaped.
                        If .Id <> SearchObj.Id Then
                            If Not String.IsNullOrEmpty(WhereStr.ToString.Trim) Then WhereStr.Append(ConstSiguienteElemento)
                            WhereStr.Append(String.Format(ConstCampoIgual, eBOOK.DataLayer.Functions.GetFrozenFieldName, .Id))
                        End If
                        If .Name <> SearchObj.Name Then
                            If Not String.IsNullOrEmpty(WhereStr.ToString.Trim) Then WhereStr.Append(ConstSiguienteElemento)
                            WhereStr.Append(String.Format(ConstCampoIgual, NameField, PROCNASA.Funciones.sqlEscape(.Name)))
                        End If
                        ' Port and StatType are converted with CStr and escaped, then formatted
                        ' with the same ConstCampoIgual template as the text fields.
                        If .Port <> SearchObj.Port Then
                            If Not String.IsNullOrEmpty(WhereStr.ToString.Trim) Then WhereStr.Append(ConstSiguienteElemento)
                            WhereStr.Append(String.Format(ConstCampoIgual, PortField, PROCNASA.Funciones.sqlEscape(CStr(.Port))))
                        End If
                        If .StatType <> SearchObj.StatType Then
                            If Not String.IsNullOrEmpty(WhereStr.ToString.Trim) Then WhereStr.Append(ConstSiguienteElemento)
                            WhereStr.Append(String.Format(ConstCampoIgual, StatsTypeField, PROCNASA.Funciones.sqlEscape(CStr(.StatType))))
                        End If
                        ' Server and EmailHotelAdministrator are compared after Trim and ToUpper,
                        ' so a value that differs from the default only in case or surrounding
                        ' spaces adds no condition. When the value does differ, the untrimmed
                        ' original is escaped into the filter. If either property is Nothing on
                        ' the search object or on the new object, Trim raises and the catch below
                        ' rewraps that error.
                        If .Server.Trim.ToUpper <> SearchObj.Server.Trim.ToUpper Then
                            If Not String.IsNullOrEmpty(WhereStr.ToString.Trim) Then WhereStr.Append(ConstSiguienteElemento)
                            WhereStr.Append(String.Format(ConstCampoIgual, ServerField, PROCNASA.Funciones.sqlEscape(.Server)))
                        End If
                        If .EmailHotelAdministrator.Trim.ToUpper <> SearchObj.EmailHotelAdministrator.Trim.ToUpper Then
                            If Not String.IsNullOrEmpty(WhereStr.ToString.Trim) Then WhereStr.Append(ConstSiguienteElemento)
                            WhereStr.Append(String.Format(ConstCampoIgual, EmailHotelAdminField, PROCNASA.Funciones.sqlEscape(.EmailHotelAdministrator)))
                        End If
                    End With
                    ' CondDefault is always the last condition, so the filter is never empty. The
                    ' separator is added before it only when earlier conditions exist.
                    If Not String.IsNullOrEmpty(WhereStr.ToString) Then WhereStr.Append(ConstSiguienteElemento)
                    WhereStr.Append(CondDefault)
                    'Ejecucion de la consulta
                    SQLStr = String.Format(ConstSqlSelect, eBOOK.DataLayer.Functions.GetHeaderTableName(BookName), WhereStr.ToString)
                    Dim dt As Data.DataTable = DataAccess.SQL.SQLDisconectedSchema.ExecuteDatatable(SQLStr, PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
                    If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
                        RetList = New List(Of CLS_HotelInfo)
                        For Each Row As System.Data.DataRow In dt.Rows
                            ' Every row goes through GetEntityObject, so its DBNull and
                            ' empty-StatType rules apply to each result.
                            RetList.Add(GetEntityObject(Row))
                        Next
                    End If
                Else
                    Throw New Exception("CLS_HotelDAL.FindBy -> El objeto que se utilizara para la búsqueda está nulo.")
                End If
            Catch ex As Exception
                Dim ErrDesc As String = String.Format("CLS_HotelDAL.FindBy -> {0}", ex.Message)
                Console.WriteLine(ErrDesc)
                Throw New Exception(ErrDesc)
            End Try
            Return RetList
        End Function

        ''' <summary>
        ''' Returns only the Name column for every row of the book's header table, using the system
        ''' connection string and applying neither CondDefault nor any other filter. Throws when
        ''' GetHeaderTableName gives an empty or Nothing name, and that message is then wrapped with
        ''' this method's prefix.
        ''' </summary>
        Public Shared Function GetSimpleHelpTable() As System.Data.DataTable
            Dim dt As System.Data.DataTable = Nothing
            Try
                Dim HeaderName As String = eBOOK.DataLayer.Functions.GetHeaderTableName(DataLayer.CLS_HotelDAL.BookName)

                If Not String.IsNullOrEmpty(HeaderName) Then
                    dt = DataAccess.SQL.SQLDisconectedSchema.ExecuteDatatable(String.Format("SELECT {0} FROM {1}", DataLayer.CLS_HotelDAL.NameField, HeaderName), PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
                Else
                    Throw New Exception(String.Format("No es posible obtener el nombre del encabezado del libro {0}", DataLayer.CLS_HotelDAL.BookName))
                End If
            Catch ex As Exception
                Dim ErrDesc As String = String.Format("CLS_HotelDAL.GetSimpleHelpTable -> {0}", ex.Message)
                Console.WriteLine(ErrDesc)
                Throw New Exception(ErrDesc)
            End Try
            Return dt
        End Function

#End Region


    End Class

End Namespace
