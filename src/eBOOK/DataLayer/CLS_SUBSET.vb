' Reads and writes subset configurations, each made of a header row and a list of process detail
' rows. The table names are not fixed: each call looks them up from the book key BookName through
' CLS_MAESTRA. Lookups by id or code query the header table, map the first row with the DataRow
' overload of GetSubSetConfiguration, and then attach the processes that GetSubsetProcessList
' reads from the detail table. Insert and Update flatten the object into CLS_FieldValues lists,
' one for the header and one per process, and pass them to Functions. Every method relies on the
' ConnectionString property, so it must hold a value before any call.
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.InternalBooks
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer
Namespace eBook.DataLayer
    ''' <summary>
    ''' Holds no cached data besides the connection string. Each method builds its own CLS_MAESTRA
    ''' to resolve the current header or detail table name, so a renamed table is picked up on the
    ''' next call without recreating this object.
    ''' </summary>
    Public Class CLS_Subset
        ''' <summary>
        ''' Nombre del Libro
        ''' </summary>
        Public Const BookName As String = "SubSet_Sist"

        ''' <summary>
        ''' Cadena de Conexión al Sistema
        ''' </summary>
        Private mConnectionString As String

        ''' <summary>
        ''' Cadena de Conexión al Sistema
        ''' </summary>
        Public Property ConnectionString As String
            Get
                ' Returns Nothing when the constructor found no usable system configuration and no
                ' caller has assigned a value since.
                Return mConnectionString
            End Get
            Set(ByVal Value As String)
                ' Every query in the class reads this value when it runs, so changing it redirects
                ' all later calls, including the CLS_MAESTRA lookups.
                mConnectionString = Value
            End Set
        End Property

        ''' <summary>
        ''' Constructor de Clase
        ''' </summary>
        Public Sub New()
            'Verificar la conexión al Sistema 
            If Not PROCNASA.GLOBAL.CONFIG Is Nothing Then
                ' The null test on CONFIG comes first so the property access below never runs on a
                ' missing configuration; an empty string is treated like no configuration and
                ' leaves the connection string unset.
                If Not String.IsNullOrEmpty(PROCNASA.GLOBAL.CONFIG.SystemConnectionString) Then
                    ConnectionString = PROCNASA.GLOBAL.CONFIG.SystemConnectionString
                End If
            End If
        End Sub

        ''' <summary>
        ''' Returns the subset whose Id_Subset equals Id, with its Processes list filled in. It
        ''' returns Nothing when no header row matches and throws when the header table name cannot
        ''' be resolved.
        ''' </summary>
        Public Function GetSubSetConfiguration(ByVal Id As Integer) As CLS_SubsetInfo

            Dim CasoMUDP As CLS_SubsetInfo = Nothing
            ' The table name is resolved on every call, so an empty result here means the book has
            ' no registered header table, which is handled by the Else branch.
            Dim TableName As String = New CLS_MAESTRA With {.ConnectionString = ConnectionString}.GetHeaderTableName(BookName)

            If Not String.IsNullOrEmpty(TableName) Then
                'Ejecutar la consulta para el MUDP 
                Dim FullCaso As DataTable = PROCNASA.DataAccess.SqlHelper.ExecuteDatatable(
                 String.Format("SELECT * FROM [{0}] WHERE Id_Subset = {1}", TableName, Id), ConnectionString
                 )
                'Si trajo resultados 
                If Not FullCaso Is Nothing AndAlso FullCaso.Rows.Count > 0 Then

                    'Crear el MUDP 
                    Dim NewMUDP As CLS_SubsetInfo = GetSubSetConfiguration(FullCaso.Rows(0))

                    ' The nested call uses the Id read back from the row rather than the argument,
                    ' so the processes always belong to the row actually returned.
                    If Not NewMUDP Is Nothing Then
                        'Obtener los Procesos 
                        NewMUDP.Processes = GetSubsetProcessList(NewMUDP.Id)
                    End If

                    'Asignar
                    CasoMUDP = NewMUDP
                End If

            Else
                ' The message is built from the shared DEFAULT_TABLENAME_EMPTY format with the
                ' book key, so callers see the same text as other books that fail to resolve a
                ' table.
                Throw New Exception(String.Format(Common.DEFAULT_TABLENAME_EMPTY, BookName))
            End If

            ' Stays Nothing when the query returned no rows; only the first row is used if several
            ' share the id.
            Return CasoMUDP

        End Function

        ''' <summary>
        ''' Same flow as the Id overload, but it matches on Cod_Subset. A null Code is turned into
        ''' an empty string, and single quotes are doubled so the value stays inside the literal;
        ''' for example O'Brien is sent as 'O''Brien'.
        ''' </summary>
        Public Function GetSubSetConfiguration(ByVal Code As String) As CLS_SubsetInfo

            Dim CasoMUDP As CLS_SubsetInfo = Nothing
            Dim TableName As String = New CLS_MAESTRA With {.ConnectionString = ConnectionString}.GetHeaderTableName(BookName)

            If Not String.IsNullOrEmpty(TableName) Then
                'Ejecutar la consulta para el MUDP 
                Dim FullCaso As DataTable = PROCNASA.DataAccess.SqlHelper.ExecuteDatatable(
                 String.Format("SELECT * FROM [{0}] WHERE Cod_Subset = '{1}'", TableName, If(Code, String.Empty).Replace("'", "''")), ConnectionString
                 )

                'Si trajo resultados 
                If Not FullCaso Is Nothing AndAlso FullCaso.Rows.Count > 0 Then

                    'Crear el MUDP 
                    Dim NewMUDP As CLS_SubsetInfo = GetSubSetConfiguration(FullCaso.Rows(0))

                    ' The DataRow overload never returns Nothing, so this check only matters if
                    ' that mapping changes.
                    If Not NewMUDP Is Nothing Then
                        'Obtener los Procesos 
                        NewMUDP.Processes = GetSubsetProcessList(NewMUDP.Id)
                    End If

                    'Asignar
                    CasoMUDP = NewMUDP
                End If

            Else
                Throw New Exception(String.Format(Common.DEFAULT_TABLENAME_EMPTY, BookName))
            End If

            Return CasoMUDP

        End Function

        ''' <summary>
        ''' Loads every process row of the detail table whose Id_Subset equals SubsetId, mapping
        ''' each row with GetSubsetProcessConfiguration and keeping the table's row order.
        ''' </summary>
        Public Function GetSubsetProcessList(ByVal SubsetId As Integer) As List(Of CLS_SubsetProcessInfo)

            Dim TableName As String = New CLS_MAESTRA With {.ConnectionString = ConnectionString}.GetDetailTableName(BookName)
            If Not String.IsNullOrEmpty(TableName) Then

                'Ejecutar consulta 
                Dim Result As DataTable = PROCNASA.DataAccess.SqlHelper.ExecuteDatatable(
                 String.Format("SELECT * FROM [{0}] WHERE Id_Subset = {1}", TableName, SubsetId), ConnectionString
                 )

                ' Created before the row check, so a subset with no processes yields an empty list
                ' rather than Nothing, and callers can iterate without a null test.
                Dim ListaParametros As New List(Of CLS_SubsetProcessInfo)

                'Si trajo resultados 
                If Not Result Is Nothing AndAlso Result.Rows.Count > 0 Then

                    'Convertir en Caso 
                    For Each fila As DataRow In Result.Rows
                        ListaParametros.Add(GetSubsetProcessConfiguration(fila))
                    Next

                End If

                Return ListaParametros

            Else
                ' Unlike the header lookups, this message is a literal text rather than the shared
                ' format.
                Throw New Exception("Imposible Determinar el Detalle del Libro " & BookName)
            End If

        End Function

        ''' <summary>
        ''' Método que permite Obtener un Resultado a partir De Un Datarow
        ''' </summary>
        ''' <param name="Row">FilaInformacion</param>    
        Public Function GetSubsetProcessConfiguration(ByVal Row As DataRow) As CLS_SubsetProcessInfo

            ' Turns a detail row into a CLS_SubsetProcessInfo. It throws on a null row instead of
            ' returning an empty object, so a caller cannot silently receive blank process data.
            If Row Is Nothing Then Throw New Exception("Imposible Obtener Información. El Datarow al cual se le define la Información es nula")

            'Crear el objeto
            Dim ProcessInfo As New CLS_SubsetProcessInfo

            'Asignar Valores 
            With ProcessInfo
                ' DBNull converts to an empty string through ToString, so a null path or name
                ' becomes empty text instead of failing.
                .FullPath = Row(CLS_SubsetProcessInfo.Columnas.FullPath).ToString.Trim
                .ProcessName = Row(CLS_SubsetProcessInfo.Columnas.ProcessName).ToString.Trim
                ' Parameters is upper-cased but not trimmed, unlike the two text fields above, so
                ' surrounding spaces stored in the column are kept.
                .Parameters = Row(CLS_SubsetProcessInfo.Columnas.Parameters).ToString.ToUpper

                ' AndAlso short-circuits, so the comparison with 1 only runs on non-null values.
                ' Only an exact 1 sets the flag: a stored 2 or -1 leaves UpdateAfterExecution at
                ' the value a new CLS_SubsetProcessInfo holds.
                If Not IsDBNull(Row(CLS_SubsetProcessInfo.Columnas.UpdateAfterExecution)) AndAlso Row(CLS_SubsetProcessInfo.Columnas.UpdateAfterExecution) = 1 Then
                    .UpdateAfterExecution = True
                End If

                ' Visible follows the same rule: the flag is set only when the column holds
                ' exactly 1.
                If Not IsDBNull(Row(CLS_SubsetProcessInfo.Columnas.Visible)) AndAlso Row(CLS_SubsetProcessInfo.Columnas.Visible) = 1 Then
                    .Visible = True
                End If

            End With

            ' The process id is not read from the row, so the returned object carries no link back
            ' to its detail record.
            Return ProcessInfo

        End Function

        ''' <summary>
        ''' Método que permite Obtener un Resultado a partir De Un Datarow
        ''' </summary>
        ''' <param name="Row">FilaInformacion</param>    
        Public Function GetSubSetConfiguration(ByVal Row As DataRow) As CLS_SubsetInfo

            ' Maps one header row into a CLS_SubsetInfo. Processes is not filled here; only the Id
            ' and Code lookups add it, so objects coming from FindBy have no process list attached
            ' by this class.
            If Row Is Nothing Then Throw New Exception("Imposible Obtener Información. El Datarow al cual se le define la Información es nula")

            'Crear el objeto
            Dim ResultInfo As New CLS_SubsetInfo

            'Asignar Valores 
            With ResultInfo
                ' Numeric and enum columns are assigned only when not null, so a null column
                ' leaves the property at the value a new CLS_SubsetInfo holds.
                If Not IsDBNull(Row(CLS_SubsetInfo.Columnas.Id)) Then .Id = CType(Row(CLS_SubsetInfo.Columnas.Id), Integer)
                .Code = Row(CLS_SubsetInfo.Columnas.Code).ToString.Trim
                .Title = Row(CLS_SubsetInfo.Columnas.Title).ToString.Trim

                ' The stored number is cast straight to eSubSetSourceType; a number with no
                ' matching member still converts and is kept as that raw value.
                If Not IsDBNull(Row(CLS_SubsetInfo.Columnas.SourceType)) Then .SourceType = CType(Row(CLS_SubsetInfo.Columnas.SourceType), CLS_SubsetInfo.eSubSetSourceType)
                If Not IsDBNull(Row(CLS_SubsetInfo.Columnas.SourceId)) Then .SourceId = CType(Row(CLS_SubsetInfo.Columnas.SourceId), Integer)
                If Not IsDBNull(Row(CLS_SubsetInfo.Columnas.FilterId)) Then .FilterId = CType(Row(CLS_SubsetInfo.Columnas.FilterId), Integer)

                ' Each of the boolean columns below uses the same rule: the flag becomes True only
                ' when the column is non-null and equals 1, and any other value leaves the
                ' default.
                If Not IsDBNull(Row(CLS_SubsetInfo.Columnas.AllowNew)) AndAlso Row(CLS_SubsetInfo.Columnas.AllowNew) = 1 Then
                    .AllowNew = True
                End If

                If Not IsDBNull(Row(CLS_SubsetInfo.Columnas.AllowEdit)) AndAlso Row(CLS_SubsetInfo.Columnas.AllowEdit) = 1 Then
                    .AllowEdit = True
                End If

                If Not IsDBNull(Row(CLS_SubsetInfo.Columnas.DisplayExcelButton)) AndAlso Row(CLS_SubsetInfo.Columnas.DisplayExcelButton) = 1 Then
                    .DisplayExcelButton = True
                End If

                If Not IsDBNull(Row(CLS_SubsetInfo.Columnas.MultiSelect)) AndAlso Row(CLS_SubsetInfo.Columnas.MultiSelect) = 1 Then
                    .MultiSelect = True
                End If

                If Not IsDBNull(Row(CLS_SubsetInfo.Columnas.EmailTemplate)) Then .EmailTemplate = CType(Row(CLS_SubsetInfo.Columnas.EmailTemplate), Integer)

                If Not IsDBNull(Row(CLS_SubsetInfo.Columnas.DisplayEmailButton)) AndAlso Row(CLS_SubsetInfo.Columnas.DisplayEmailButton) = 1 Then
                    .DisplayEmailButton = True
                End If

                If Not IsDBNull(Row(CLS_SubsetInfo.Columnas.DisplayPreviewButton)) AndAlso Row(CLS_SubsetInfo.Columnas.DisplayPreviewButton) = 1 Then
                    .DisplayPreviewButton = True
                End If

                If Not IsDBNull(Row(CLS_SubsetInfo.Columnas.ReadOnly)) AndAlso Row(CLS_SubsetInfo.Columnas.ReadOnly) = 1 Then
                    .ReadOnly = True
                End If

                If Not IsDBNull(Row(CLS_SubsetInfo.Columnas.AllowDelete)) AndAlso Row(CLS_SubsetInfo.Columnas.AllowDelete) = 1 Then
                    .AllowDelete = True
                End If

                If Not IsDBNull(Row(CLS_SubsetInfo.Columnas.AllowEditOnGrid)) AndAlso Row(CLS_SubsetInfo.Columnas.AllowEditOnGrid) = 1 Then
                    .AllowEditOnGrid = True
                End If

                ' The column names differ from the property names here; CicloFirma fills
                ' IdCicloDeFirmas and PermisoAdm fills PermisoABC. Insert, Update and FindBy rely
                ' on the same pairing.
                If Not IsDBNull(Row(CLS_SubsetInfo.Columnas.CicloFirma)) Then .IdCicloDeFirmas = CType(Row(CLS_SubsetInfo.Columnas.CicloFirma), Integer)
                If Not IsDBNull(Row(CLS_SubsetInfo.Columnas.PermisoAdm)) Then .PermisoABC = CType(Row(CLS_SubsetInfo.Columnas.PermisoAdm), Integer)
                ' GenerateFile is kept as the stored integer. Update writes it back as 0 or 1, so
                ' for example a stored 3 becomes 1 after a round trip through Update.
                If Not IsDBNull(Row(CLS_SubsetInfo.Columnas.GenerateFile)) Then .GenerateFile = CType(Row(CLS_SubsetInfo.Columnas.GenerateFile), Integer)

                'Propiedades Relacionadas con los Detalles 
                If Not IsDBNull(Row(CLS_SubsetInfo.Columnas.DSourceType)) Then .SourceTypeDetail = CType(Row(CLS_SubsetInfo.Columnas.DSourceType), CLS_SubsetInfo.eSubSetSourceType)
                ' The D-prefixed columns describe where the detail rows come from and are mapped
                ' to the properties ending in Detail.
                If Not IsDBNull(Row(CLS_SubsetInfo.Columnas.DSourceId)) Then .SourceIdDetail = CType(Row(CLS_SubsetInfo.Columnas.DSourceId), Integer)
                ' SourceDetail follows the same exactly-1 rule as the other flags.
                If Not IsDBNull(Row(CLS_SubsetInfo.Columnas.DSource)) AndAlso Row(CLS_SubsetInfo.Columnas.DSource) = 1 Then .SourceDetail = True

                ' The two relationship field names are trimmed text, and an empty string stands
                ' for a null column.
                .RelationShipFieldDet = Row(CLS_SubsetInfo.Columnas.RelationShipFieldDet).ToString.Trim
                .RelationShipFieldEnc = Row(CLS_SubsetInfo.Columnas.RelationShipFieldEnc).ToString.Trim
            End With

            ' A new object is always returned, even when every column was null.
            Return ResultInfo

        End Function

        ''' <summary>
        ''' Método que permite Insertar Nueva información en el Libro
        ''' </summary>
        ''' <param name="SubsetInfo">Información de la Nueva Configuración del MUDP</param>
        ''' <remarks>Retorna el Id del Nuevo Registro</remarks>
        Public Function Insert(ByVal SubsetInfo As CLS_SubsetInfo) As Integer

            ' Throws before any field is read, so a null argument never reaches Functions.
            If SubsetInfo Is Nothing Then Throw New Exception(PROCNASA.Common.ERR_NULL_ENTITY)

            'Encabezado 
            Dim OthersValue As New List(Of CLS_FieldValues)
            ' Header fields are listed in a fixed order, with Code marked FieldType.Clave and the
            ' rest as text or numbers converted to strings. Id is not included, so the key of the
            ' new row comes from the insert itself.
            With SubsetInfo
                OthersValue.Add(
                 New CLS_FieldValues(CLS_SubsetInfo.Columnas.Code, .Code, FieldType.Clave)
                )

                OthersValue.Add(
                New CLS_FieldValues(CLS_SubsetInfo.Columnas.Title, .Title, FieldType.Texto)
                )

                ' Enums and integers are sent as strings; CType on an enum yields its numeric
                ' text, so the column stores the number, not the member name.
                OthersValue.Add(
                New CLS_FieldValues(CLS_SubsetInfo.Columnas.SourceType, CType(.SourceType, String), FieldType.Numero)
                )

                OthersValue.Add(
                New CLS_FieldValues(CLS_SubsetInfo.Columnas.SourceId, CType(.SourceId, String), FieldType.Numero)
                )

                OthersValue.Add(
               New CLS_FieldValues(CLS_SubsetInfo.Columnas.FilterId, CType(.FilterId, String), FieldType.Numero)
               )

                ' Booleans are encoded as "1" or "0" because the DataRow overload reads only an
                ' exact 1 as True.
                OthersValue.Add(
                New CLS_FieldValues(CLS_SubsetInfo.Columnas.AllowNew, CType(IIf(.AllowNew, 1, 0), String), FieldType.Numero)
                )

                OthersValue.Add(
               New CLS_FieldValues(CLS_SubsetInfo.Columnas.AllowEdit, CType(IIf(.AllowEdit, 1, 0), String), FieldType.Numero)
               )

                OthersValue.Add(
               New CLS_FieldValues(CLS_SubsetInfo.Columnas.DisplayExcelButton, CType(IIf(.DisplayExcelButton, 1, 0), String), FieldType.Numero)
               )

                OthersValue.Add(
              New CLS_FieldValues(CLS_SubsetInfo.Columnas.MultiSelect, CType(IIf(.MultiSelect, 1, 0), String), FieldType.Numero)
              )

                OthersValue.Add(
               New CLS_FieldValues(CLS_SubsetInfo.Columnas.DisplayEmailButton, CType(IIf(.DisplayEmailButton, 1, 0), String), FieldType.Numero)
            )

                OthersValue.Add(
           New CLS_FieldValues(CLS_SubsetInfo.Columnas.EmailTemplate, CType(.EmailTemplate, String), FieldType.Numero)
           )

                OthersValue.Add(
               New CLS_FieldValues(CLS_SubsetInfo.Columnas.DisplayPreviewButton, CType(IIf(.DisplayPreviewButton, 1, 0), String), FieldType.Numero)
               )
                OthersValue.Add(
              New CLS_FieldValues(CLS_SubsetInfo.Columnas.ReadOnly, CType(IIf(.ReadOnly, 1, 0), String), FieldType.Numero)
              )

                OthersValue.Add(
               New CLS_FieldValues(CLS_SubsetInfo.Columnas.AllowDelete, CType(IIf(.AllowDelete, 1, 0), String), FieldType.Numero)
              )

                OthersValue.Add(
                   New CLS_FieldValues(CLS_SubsetInfo.Columnas.AllowEditOnGrid, CType(IIf(.AllowEditOnGrid, 1, 0), String), FieldType.Numero)
                )

                OthersValue.Add(
                  New CLS_FieldValues(CLS_SubsetInfo.Columnas.CicloFirma, CType(.IdCicloDeFirmas, String), FieldType.Numero)
               )

                OthersValue.Add(
                 New CLS_FieldValues(CLS_SubsetInfo.Columnas.PermisoAdm, CType(.PermisoABC, String), FieldType.Numero)
              )

                ' Insert writes GenerateFile as the raw integer, while Update collapses any
                ' nonzero value to 1.
                OthersValue.Add(
                 New CLS_FieldValues(CLS_SubsetInfo.Columnas.GenerateFile, CType(.GenerateFile, String), FieldType.Numero)
              )

                'Detalle 
                OthersValue.Add(
               New CLS_FieldValues(CLS_SubsetInfo.Columnas.DSourceType, CType(.SourceTypeDetail, String), FieldType.Numero)
               )

                OthersValue.Add(
               New CLS_FieldValues(CLS_SubsetInfo.Columnas.DSourceId, CType(.SourceIdDetail, String), FieldType.Numero)
            )

                OthersValue.Add(
                  New CLS_FieldValues(CLS_SubsetInfo.Columnas.DSource, CType(IIf(.SourceDetail, 1, 0), String), FieldType.Numero)
               )

                OthersValue.Add(
                  New CLS_FieldValues(CLS_SubsetInfo.Columnas.RelationShipFieldDet, .RelationShipFieldDet, FieldType.Texto)
               )

                OthersValue.Add(
                    New CLS_FieldValues(CLS_SubsetInfo.Columnas.RelationShipFieldEnc, .RelationShipFieldEnc, FieldType.Texto)
                )

                'Detalle 
                Dim DETAILS As New List(Of List(Of CLS_FieldValues))
                ' With no processes, DETAILS stays an empty list rather than Nothing, so Functions
                ' always receives a list.
                If Not .Processes Is Nothing AndAlso .Processes.Count > 0 Then

                    ' Each process gets its own field list with the same five columns in the same
                    ' order, so every detail row is built the same way.
                    Dim NewDetail As List(Of CLS_FieldValues)
                    For Each dtl As CLS_SubsetProcessInfo In .Processes

                        ' A fresh list per iteration is needed; reusing one instance would make
                        ' every entry in DETAILS point to the same fields.
                        NewDetail = New List(Of CLS_FieldValues)
                        NewDetail.Add(
                         New CLS_FieldValues(CLS_SubsetProcessInfo.Columnas.ProcessName, dtl.ProcessName, FieldType.Texto)
                        )

                        NewDetail.Add(
                         New CLS_FieldValues(CLS_SubsetProcessInfo.Columnas.FullPath, dtl.FullPath, FieldType.Texto)
                        )

                        NewDetail.Add(
                         New CLS_FieldValues(CLS_SubsetProcessInfo.Columnas.Parameters, dtl.Parameters, FieldType.Texto)
                        )

                        ' The two process flags use the same "1" and "0" encoding that
                        ' GetSubsetProcessConfiguration reads back.
                        NewDetail.Add(
                         New CLS_FieldValues(CLS_SubsetProcessInfo.Columnas.UpdateAfterExecution, CType(IIf(dtl.UpdateAfterExecution, 1, 0), String), FieldType.Numero)
                        )

                        NewDetail.Add(
                         New CLS_FieldValues(CLS_SubsetProcessInfo.Columnas.Visible, CType(IIf(dtl.Visible, 1, 0), String), FieldType.Numero)
                        )

                        ' The position of each list in DETAILS follows the order of Processes.
                        DETAILS.Add(NewDetail)
                    Next
                End If

                'Retornar el resultado
                Return Functions.InsertinBook(BookName, OthersValue, DETAILS, ConnectionString)
            End With

        End Function

        ''' <summary>
        ''' Método que permite Actualizar Información en el Libro
        ''' </summary>
        ''' <param name="SubsetInfo">Información del MUDP que se Requiere Actualizar</param>
        ''' <remarks>Retorna el Id del Registro</remarks>
        Public Function Update(ByVal SubsetInfo As CLS_SubsetInfo) As Integer

            ' Builds the same header and detail lists as Insert and passes them with the record id
            ' to Functions.UpdateinBook.
            If SubsetInfo Is Nothing Then Throw New Exception(PROCNASA.Common.ERR_NULL_ENTITY)

            ' The header fields and their order match Insert except for GenerateFile, so the two
            ' methods must be changed together.
            Dim OthersValue As New List(Of CLS_FieldValues)
            With SubsetInfo
                'Encabezado 
                OthersValue.Add(
                 New CLS_FieldValues(CLS_SubsetInfo.Columnas.Code, .Code, FieldType.Clave)
                )

                OthersValue.Add(
                New CLS_FieldValues(CLS_SubsetInfo.Columnas.Title, .Title, FieldType.Texto)
                )

                OthersValue.Add(
                New CLS_FieldValues(CLS_SubsetInfo.Columnas.SourceType, CType(.SourceType, String), FieldType.Numero)
                )

                OthersValue.Add(
                New CLS_FieldValues(CLS_SubsetInfo.Columnas.SourceId, CType(.SourceId, String), FieldType.Numero)
                )

                OthersValue.Add(
               New CLS_FieldValues(CLS_SubsetInfo.Columnas.FilterId, CType(.FilterId, String), FieldType.Numero)
               )

                OthersValue.Add(
                New CLS_FieldValues(CLS_SubsetInfo.Columnas.AllowNew, CType(IIf(.AllowNew, 1, 0), String), FieldType.Numero)
                )

                OthersValue.Add(
               New CLS_FieldValues(CLS_SubsetInfo.Columnas.AllowEdit, CType(IIf(.AllowEdit, 1, 0), String), FieldType.Numero)
               )

                OthersValue.Add(
               New CLS_FieldValues(CLS_SubsetInfo.Columnas.DisplayExcelButton, CType(IIf(.DisplayExcelButton, 1, 0), String), FieldType.Numero)
               )

                OthersValue.Add(
              New CLS_FieldValues(CLS_SubsetInfo.Columnas.MultiSelect, CType(IIf(.MultiSelect, 1, 0), String), FieldType.Numero)
              )

                OthersValue.Add(
               New CLS_FieldValues(CLS_SubsetInfo.Columnas.DisplayEmailButton, CType(IIf(.DisplayEmailButton, 1, 0), String), FieldType.Numero)
               )

                OthersValue.Add(
               New CLS_FieldValues(CLS_SubsetInfo.Columnas.EmailTemplate, CType(.EmailTemplate, String), FieldType.Numero)
               )

                OthersValue.Add(
               New CLS_FieldValues(CLS_SubsetInfo.Columnas.DisplayPreviewButton, CType(IIf(.DisplayPreviewButton, 1, 0), String), FieldType.Numero)
               )
                OthersValue.Add(
              New CLS_FieldValues(CLS_SubsetInfo.Columnas.ReadOnly, CType(IIf(.ReadOnly, 1, 0), String), FieldType.Numero)
              )

                OthersValue.Add(
               New CLS_FieldValues(CLS_SubsetInfo.Columnas.AllowDelete, CType(IIf(.AllowDelete, 1, 0), String), FieldType.Numero)
              )

                OthersValue.Add(
                       New CLS_FieldValues(CLS_SubsetInfo.Columnas.AllowEditOnGrid, CType(IIf(.AllowEditOnGrid, 1, 0), String), FieldType.Numero)
                       )

                OthersValue.Add(
                   New CLS_FieldValues(CLS_SubsetInfo.Columnas.CicloFirma, CType(.IdCicloDeFirmas, String), FieldType.Numero)
                )

                OthersValue.Add(
                 New CLS_FieldValues(CLS_SubsetInfo.Columnas.PermisoAdm, CType(.PermisoABC, String), FieldType.Numero)
              )


                ' Any nonzero GenerateFile is written as 1 and zero as 0; for example 5 becomes 1.
                OthersValue.Add(
                 New CLS_FieldValues(CLS_SubsetInfo.Columnas.GenerateFile, CType(IIf(.GenerateFile <> 0, 1, 0), String), FieldType.Numero)
              )

                'Detalle 
                OthersValue.Add(
                   New CLS_FieldValues(CLS_SubsetInfo.Columnas.DSourceType, CType(.SourceTypeDetail, String), FieldType.Numero)
                )

                OthersValue.Add(
                New CLS_FieldValues(CLS_SubsetInfo.Columnas.DSourceId, CType(.SourceIdDetail, String), FieldType.Numero)
                )

                OthersValue.Add(
                      New CLS_FieldValues(CLS_SubsetInfo.Columnas.DSource, CType(IIf(.SourceDetail, 1, 0), String), FieldType.Numero)
                )

                OthersValue.Add(
                    New CLS_FieldValues(CLS_SubsetInfo.Columnas.RelationShipFieldDet, .RelationShipFieldDet, FieldType.Texto)
                )

                OthersValue.Add(
                    New CLS_FieldValues(CLS_SubsetInfo.Columnas.RelationShipFieldEnc, .RelationShipFieldEnc, FieldType.Texto)
                )

            End With

            'Detalle 
            Dim DETAILS As New List(Of List(Of CLS_FieldValues))
            ' Processes are read outside the With block, and an empty or missing list is sent as
            ' an empty DETAILS list.
            If Not SubsetInfo.Processes Is Nothing AndAlso SubsetInfo.Processes.Count > 0 Then

                Dim NewDetail As List(Of CLS_FieldValues)
                For Each dtl As CLS_SubsetProcessInfo In SubsetInfo.Processes

                    NewDetail = New List(Of CLS_FieldValues)
                    NewDetail.Add(
                     New CLS_FieldValues(CLS_SubsetProcessInfo.Columnas.ProcessName, dtl.ProcessName, FieldType.Texto)
                    )

                    NewDetail.Add(
                     New CLS_FieldValues(CLS_SubsetProcessInfo.Columnas.FullPath, dtl.FullPath, FieldType.Texto)
                    )

                    NewDetail.Add(
                     New CLS_FieldValues(CLS_SubsetProcessInfo.Columnas.Parameters, dtl.Parameters, FieldType.Texto)
                    )

                    NewDetail.Add(
                     New CLS_FieldValues(CLS_SubsetProcessInfo.Columnas.UpdateAfterExecution, CType(IIf(dtl.UpdateAfterExecution, 1, 0), String), FieldType.Numero)
                    )

                    NewDetail.Add(
                     New CLS_FieldValues(CLS_SubsetProcessInfo.Columnas.Visible, CType(IIf(dtl.Visible, 1, 0), String), FieldType.Numero)
                    )

                    ' Detail rows are passed as a full list rather than as changes, and no process
                    ' id is included. How existing detail rows are treated is decided inside
                    ' UpdateinBook.
                    DETAILS.Add(NewDetail)
                Next
            End If

            'Retornar el resultado
            Return Functions.UpdateinBook(BookName, OthersValue, DETAILS, Math.Abs(SubsetInfo.Id), ConnectionString)

        End Function

        ''' <summary>
        ''' Método que permite Eliminar Información de la Tabla
        ''' </summary>
        ''' <param name="ConfigurationID">Identificador Único del MUDP.</param><remarks>Retorna 0 en caso de no encontrar el registro, -1 en caso de Error, >1 en caso de Eliminar la Entidad</remarks>
        Public Function Delete(ByVal ConfigurationID As Integer) As Integer

            ' Left at 0 when the header table name cannot be resolved, so 0 means either no table
            ' or no matching row.
            Dim Result As Integer
            Dim TableName As String = New CLS_MAESTRA With {.ConnectionString = ConnectionString}.GetHeaderTableName(BookName)

            If Not String.IsNullOrEmpty(TableName) Then
                ' Marks the row as erased by setting the Common.ERASED column to 1 instead of
                ' removing it. The trailing SELECT @@ROWCOUNT returns the number of rows changed,
                ' which ExecuteScalar passes back as the result; for example one matching id gives
                ' 1.
                Result = CInt(PROCNASA.DataAccess.SqlHelper.ExecuteScalar(
                 String.Format("UPDATE [{0}] SET {1} = 1 WHERE Id_Subset = {2}; SELECT @@ROWCOUNT", TableName, Common.ERASED, ConfigurationID), ConnectionString)
                 )
            End If

            Return Result

        End Function

        ''' <summary>
        ''' Función que retorna una Lista de Resultados de un Caso a Partir de un Filtro
        ''' </summary>
        ''' <param name="SubSet">Subset de Configuración con base en la cual se obtendrá la lista de Resultados</param>
        Public Function FindBy(ByVal SubSet As CLS_SubsetInfo) As List(Of CLS_SubsetInfo)

            ' Builds a query-by-example filter: each field of SubSet that differs from a freshly
            ' constructed CLS_SubsetInfo becomes an equality condition, and matching header rows
            ' are mapped to objects.
            Try

                ' Resolved before the null check, so a null argument still costs one table lookup
                ' before the exception.
                Dim TableName As String = New CLS_MAESTRA With {.ConnectionString = ConnectionString}.GetHeaderTableName(BookName)

                ' A null SubSet and an unresolved table both throw, and the Catch below logs and
                ' rethrows them.
                If Not SubSet Is Nothing Then

                    If Not String.IsNullOrEmpty(TableName) Then
                        'Variables 
                        Dim Filtro As String

                        'Crear el Comnparativo
                        Dim Comparativo As New CLS_SubsetInfo
                        '*******************************************************************************************************
                        '** Crear el Where 
                        '*******************************************************************************************************
                        Filtro = "WHERE 1 = 1"
                        ' Because a field is filtered only when it differs from the new object's
                        ' value, a search can never target that default value itself. An object
                        ' left at defaults matches every row.
                        With SubSet

                            'Por Plantilla de Correo 
                            If .EmailTemplate <> Comparativo.EmailTemplate Then
                                ' For example, with EmailTemplate 4 and FilterId 9 set and every
                                ' other field at its default, the filter grows to WHERE 1 = 1 And
                                ' [EmailTemplate] = 4 And [FilterId] = 9, using the real column
                                ' names. The leading 1 = 1 lets every condition start with And.
                                Filtro = Filtro & String.Format(" And [{0}] = {1}", CLS_SubsetInfo.Columnas.EmailTemplate, CType(.EmailTemplate, String))
                            End If

                            'Por Filtro 
                            If .FilterId <> Comparativo.FilterId Then
                                ' The connector is an enum value formatted into the text, which
                                ' prints its member name And.
                                Filtro = Filtro & String.Format(" {0} [{1}] = {2}", ModEnums.SqlConector.[And], CLS_SubsetInfo.Columnas.FilterId, CType(.FilterId, String))
                            End If

                            'Por Id 
                            If .Id <> Comparativo.Id Then
                                Filtro = Filtro & String.Format(" {0} [{1}] = {2}", ModEnums.SqlConector.[And], CLS_SubsetInfo.Columnas.Id, CType(.Id, String))
                            End If

                            'Por IdSource 
                            If .SourceId <> Comparativo.SourceId Then
                                Filtro = Filtro & String.Format(" {0} [{1}] = {2}", ModEnums.SqlConector.And, CLS_SubsetInfo.Columnas.SourceId, CType(.SourceId, String))
                            End If

                            'Por TipoSource 
                            If .SourceType <> Comparativo.SourceType Then
                                Filtro = Filtro & String.Format(" {0} [{1}] = {2}", ModEnums.SqlConector.And, CLS_SubsetInfo.Columnas.SourceType, CType(.SourceType, String))
                            End If

                            'Por Titulo
                            If String.Compare(.Title, Comparativo.Title, True) <> 0 Then
                                ' The Title and Code comparisons ignore case, so a value that
                                ' differs from the default only in case adds no condition. The
                                ' quotes are doubled as in the Code lookup.
                                Filtro = Filtro & String.Format(" {0} [{1}] = '{2}'", ModEnums.SqlConector.And, CLS_SubsetInfo.Columnas.Title, If(.Title, String.Empty).Replace("'", "''"))
                            End If

                            'Por Nombre
                            If String.Compare(.Code, Comparativo.Code, True) <> 0 Then
                                Filtro = Filtro & String.Format(" {0} [{1}] = '{2}'", ModEnums.SqlConector.And, CLS_SubsetInfo.Columnas.Code, If(.Code, String.Empty).Replace("'", "''"))
                            End If

                            'Verificar Por Ciclo de Firmas
                            If .IdCicloDeFirmas <> Comparativo.IdCicloDeFirmas Then
                                ' The signature-cycle and permission values are formatted directly
                                ' as integers, matching the CicloFirma and PermisoAdm columns
                                ' mapped earlier.
                                Filtro = Filtro & String.Format(" {0} [{1}] = {2}", ModEnums.SqlConector.And, CLS_SubsetInfo.Columnas.CicloFirma, .IdCicloDeFirmas)
                            End If

                            'Permisos ABC 
                            If .PermisoABC <> Comparativo.PermisoABC Then
                                Filtro = Filtro & String.Format(" {0} [{1}] = {2}", ModEnums.SqlConector.And, CLS_SubsetInfo.Columnas.PermisoAdm, .PermisoABC)
                            End If

                            ' This compares the raw integer, so a filter for GenerateFile 2 only
                            ' matches rows storing 2, not rows that Update normalized to 1.
                            If .GenerateFile <> Comparativo.GenerateFile Then
                                Filtro = Filtro & String.Format(" {0} [{1}] = {2}", ModEnums.SqlConector.And, CLS_SubsetInfo.Columnas.GenerateFile, .GenerateFile)
                            End If

                        End With

                        'Asignar el Filtro 
                        Filtro = String.Format("{0}", Filtro)

                        'Ejecutar la consulta segun sea el caso
                        Dim Resultados As DataTable = PROCNASA.DataAccess.SqlHelper.ExecuteDatatable(
                            String.Format("SELECT * FROM [{0}] {1}", TableName, Filtro), ConnectionString
                         )

                        'Inicializar el resultado 
                        Dim ResultadoLista As New List(Of CLS_SubsetInfo)

                        'Verificar si hay resultados 
                        If Not Resultados Is Nothing AndAlso Resultados.Rows.Count > 0 Then

                            'Convertir en Caso 
                            For Each fila As DataRow In Resultados.Rows
                                ' Rows with a null Id are skipped, so the list can hold fewer
                                ' items than the query returned.
                                If Not IsDBNull(fila(CLS_SubsetInfo.Columnas.Id)) Then
                                    ResultadoLista.Add(GetSubSetConfiguration(fila))
                                End If
                            Next

                            ' The return happens only inside this branch. When the query finds no
                            ' rows, execution leaves the If and the function ends with Nothing
                            ' rather than an empty list.
                            Return ResultadoLista

                        End If

                    Else
                        ' The messages here differ from the shared format used by the Id and Code
                        ' lookups.
                        Throw New Exception(String.Format("Imposible Determinar el Encabezado del Libro {0}", BookName))
                    End If

                Else
                    Throw New Exception(PROCNASA.Common.ERR_NULL_ENTITY)
                End If


            Catch ex As Exception
                ' The failure is written to the console with the ERR_NULL_QUERY prefix before
                ' being thrown again, so callers still receive the exception.
                Console.WriteLine(String.Format("{0}{1}", PROCNASA.Common.ERR_NULL_QUERY, ex.Message))
                Throw ex
            End Try

        End Function

        ''' <summary>
        ''' Returns only the id, name and title columns of every header row for lists where the full
        ''' configuration is not needed. It returns Nothing when the table name cannot be resolved,
        ''' rather than throwing like the lookups.
        ''' </summary>
        Public Function GetSimpleHelpTable() As DataTable

            Dim Result As DataTable = Nothing
            Dim TableName As String = New CLS_MAESTRA With {.ConnectionString = ConnectionString}.GetHeaderTableName(BookName)

            If Not String.IsNullOrEmpty(TableName) Then

                ' No WHERE clause is applied, so rows marked erased by Delete are included as
                ' well.
                Result = PROCNASA.DataAccess.SqlHelper.ExecuteDatatable(
                 String.Format("SELECT Id_Subset, Nam_Subset, Tit_Subset FROM [{0}]", TableName), ConnectionString
                 )

            End If

            Return Result

        End Function

        Public Function DeleteProcess(ByVal ProcessId As Integer) As Integer

            Dim Result As Integer
            ' The detail table name is used here, unlike Delete, which works on the header table.
            Dim TableName As String = New CLS_MAESTRA With {.ConnectionString = ConnectionString}.GetDetailTableName(BookName)

            If Not String.IsNullOrEmpty(TableName) Then
                Result = CInt(PROCNASA.DataAccess.SqlHelper.ExecuteScalar(
                 String.Format("DELETE FROM [{0}]  WHERE Id_Subset_Proceso = {1}; SELECT @@ROWCOUNT", TableName, ProcessId), ConnectionString)
                 )
            End If

            ' Stays 0 when the detail table name is empty, the same result as when no row matches.
            Return Result

        End Function

        ''' <summary>
        ''' Retorna un DataTable con la informacion simple de las configuraciones multiples Disponibles     
        ''' </summary>
        Public Function GetSimpleHelpTableActualizarProyectobyBiblioteca() As DataTable

            ' Stays Nothing when the header table name cannot be resolved; no exception is raised.
            Dim Result As DataTable = Nothing
            Dim TableName As String = New CLS_MAESTRA With {.ConnectionString = ConnectionString}.GetHeaderTableName(BookName)

            If Not String.IsNullOrEmpty(TableName) Then

                ' Returns id, name and title only for rows whose Par_Fte_Libro_Det is 1, sorted
                ' ascending by Ord_Libro. These column names are used as written and differ from
                ' those in the other header queries.
                Result = PROCNASA.DataAccess.SqlHelper.ExecuteDatatable(
                 String.Format("SELECT  Id_Libro,Nam_Libro ,Tit_Libro  FROM [{0}] WHERE (Par_Fte_Libro_Det = 1) ORDER BY Ord_Libro ASC", TableName), ConnectionString
                         )

            End If


            ' Callers must check for Nothing, since both an unresolved table and a failed lookup
            ' leave Result unset.
            Return Result

        End Function
    End Class
End Namespace
