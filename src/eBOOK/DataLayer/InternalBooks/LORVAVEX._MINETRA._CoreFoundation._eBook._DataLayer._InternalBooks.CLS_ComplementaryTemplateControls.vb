' Reads, inserts, updates and searches template control records stored in a header table, with
' field-pair relations stored in a detail table keyed by the same Id. GetEntityObject(Id) reads
' one header row, maps it through GetEntityObject(Row), and attaches the list built by
' GetControlRelations, while FindBy runs the same row mapping over every row that matches a
' filter. Reads take their table names from CLS_MAESTRA using BookName, but Insert and Update take
' them from the first SecBooks row. Every database call uses the ConnectionString property, which
' the constructor fills from the global configuration when one is present.
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.InternalBooks
Imports LORVAVEX.PROCNASA

Namespace eBook.DataLayer.InternalBooks
''' <summary>
''' Interacts with the Supporting book templates controls (CompControls_Sist) book
''' </summary>
''' <remarks>
''' Este módulo proporciona métodos para administrar los datos de controles complementarios de las plantillas de libros previstas (medios impresos) basándonos en el CompControls_Sist libro
''' </remarks>
Public Class CLS_ComplementaryTemplateControls

    ''' <summary>
    ''' Key handed to CLS_MAESTRA to look up the header and detail table names on the read paths;
    ''' Insert and Update do not use it.
    ''' </summary>
    Public Const BookName As String = "CompControls_Sist"

    ''' <summary>
    ''' Gets or sets the cone string used for table information retrive and edition
    ''' </summary>
    Public Property ConnectionString As String

    ''' <summary>
    ''' Class constructor
    ''' </summary>
    Public Sub New()
        ' When the configuration is missing or its connection string is empty, ConnectionString
        ' stays Nothing, and Insert and Update then throw until a caller sets it.
        If [GLOBAL].CONFIG IsNot Nothing AndAlso Not String.IsNullOrEmpty([GLOBAL].CONFIG.SystemConnectionString) Then
            Me.ConnectionString = [GLOBAL].CONFIG.SystemConnectionString
        End If
    End Sub

    ''' <summary>
    ''' Gets complementary control information and return it in a object instance
    ''' </summary>
    ''' <param name="Id">Control record identifier</param>
    Public Function GetEntityObject(Id As Integer) As CLS_ComplementaryTemplateControlInfo
        ' Stays Nothing unless a header row is found, so callers get Nothing both for an unknown
        ' Id and for an unresolved table name.
        Dim objComplementaryControlInfo As CLS_ComplementaryTemplateControlInfo = Nothing

        Try

            ' A new CLS_MAESTRA is built on each call and given this instance's connection string,
            ' so both lookups hit the same database.
            Dim headerTable As String = New CLS_MAESTRA() With {.ConnectionString = Me.ConnectionString}.GetHeaderTableName(BookName)

            If Not String.IsNullOrEmpty(headerTable) Then

                ' The Id is an Integer, so the text appended to the query is only ever digits and
                ' an optional minus sign.
                Dim dtb As DataTable = DataAccess.SqlHelper.ExecuteDatatable("SELECT * FROM " & headerTable.Trim & " WHERE Id = " & Id, Me.ConnectionString)

                ' Only the first row is used; if more rows share the Id, the others are ignored.
                If dtb IsNot Nothing AndAlso dtb.Rows.Count > 0 Then

                    Dim ComplementaryControlInfo As New CLS_ComplementaryTemplateControlInfo

                    ' The row overload does the column-to-property mapping, so both read paths
                    ' fill fields identically.
                    ComplementaryControlInfo = Me.GetEntityObject(dtb.Rows(0))
                    ' Relations come from the detail table using the same Id, and stay Nothing
                    ' when that table has no usable rows.
                    ComplementaryControlInfo.Relations = Me.GetControlRelations(Id)

                    objComplementaryControlInfo = ComplementaryControlInfo

                End If
            End If

        Catch ex As Exception
            ' The message is written to the console before rethrowing, so the exception still
            ' reaches the caller.
            Console.WriteLine("CLS_ComplementaryTemplateControls.GetInfo:" & ex.Message)
            Throw ex
        End Try

        Return objComplementaryControlInfo

    End Function

    ''' <summary>
    ''' Gets complementary control information and return it in a object instance
    ''' </summary>
    Public Function GetEntityObject(Row As DataRow) As CLS_ComplementaryTemplateControlInfo
        ' A Nothing row throws instead of returning Nothing, so FindBy and GetEntityObject(Id)
        ' must only pass rows they already hold.
        If Row IsNot Nothing Then
            Dim objComplementaryControlInfo As New CLS_ComplementaryTemplateControlInfo

            With objComplementaryControlInfo

                ' Each nullable column is copied only when it holds a value; a DBNull leaves the
                ' property at the default of a new instance. A column missing from the row makes
                ' the DataRow indexer throw.
                If Not IsDBNull(Row("Id")) Then
                    .Id = Row("Id")
                End If

                If Not IsDBNull(Row("type")) Then
                    ' The stored integer is cast straight to the enum, so a value with no named
                    ' member is kept as a bare number.
                    .ControlType = CType(Row("type"), CLS_ComplementaryTemplateControlInfo.eTemplateComplementaryControlTypes)
                End If

                ' Name and Caption skip the DBNull check because ToString on DBNull gives an empty
                ' string, so they are never Nothing after mapping.
                .Name = Row("c_nom").ToString.Trim
                .Caption = Row("c_cap").ToString.Trim

                If Not IsDBNull(Row("coordX")) Then
                    .CoordX = Row("coordX")
                End If

                If Not IsDBNull(Row("coordY")) Then
                    .CoordY = Row("coordY")
                End If

                If Not IsDBNull(Row("Plantilla_id")) Then
                    .TemplateId = Row("Plantilla_id")
                End If

                ' The sheets column maps to PageIndex, and sizeY and sizeX map to Height and
                ' Width, the same pairing that Insert, Update and FindBy use.
                If Not IsDBNull(Row("sheets")) Then
                    .PageIndex = Row("sheets")
                End If

                If Not IsDBNull(Row("sizeY")) Then
                    .Height = Row("sizeY")
                End If

                If Not IsDBNull(Row("sizeX")) Then
                    .Width = Row("sizeX")
                End If

                ' SourceType is cast to its enum the same way as the control type above.
                If Not IsDBNull(Row("SourceType")) Then
                    .SourceType = CType(Row("SourceType"), CLS_ComplementaryTemplateControlInfo.eControlSourceTypes)
                End If

                If Not IsDBNull(Row("SourceId")) Then
                    .SourceId = Row("SourceId")
                End If

                If Not IsDBNull(Row("Taborder")) Then
                    .TabIndex = Row("Taborder")
                End If

            End With

            Return objComplementaryControlInfo
        Else
            ' Spanish message meaning empty or invalid row.
            Throw New Exception("Fila vacía o no válida.")
        End If
    End Function

    ''' <summary>
    ''' Gets control relations of a control formulario (complementary)
    ''' </summary>
    Public Function GetControlRelations(Id As Integer) As List(Of CLS_ComplementaryTemplateControlRelationInfo)
        ' Nothing is returned, not an empty list, when the table name is unresolved or no detail
        ' rows exist, so callers must check for Nothing.
        Dim lstControlRelations As List(Of CLS_ComplementaryTemplateControlRelationInfo) = Nothing

        ' This method has no Try block, so any exception from the lookup or the query goes
        ' straight to the caller.
        Dim detailTable As String = New CLS_MAESTRA() With {.ConnectionString = Me.ConnectionString}.GetDetailTableName(BookName)

        If Not String.IsNullOrEmpty(detailTable) Then

            ' Detail rows share the header Id, so filtering on Id returns every relation of one
            ' control.
            Dim dtb As DataTable = DataAccess.SqlHelper.ExecuteDatatable("SELECT * FROM " & detailTable & " WHERE Id = " & Id, Me.ConnectionString)

            If dtb IsNot Nothing AndAlso dtb.Rows.Count > 0 Then
                Dim ComplementaryControlRelations As New List(Of CLS_ComplementaryTemplateControlRelationInfo)

                For Each dr As DataRow In dtb.Rows
                    ' A pair is kept only when both fields are non-blank after trimming; for
                    ' example bookField "Total" with a blank ctlField is dropped.
                    If dr("bookField").ToString.Trim <> String.Empty AndAlso dr("ctlField").ToString.Trim <> String.Empty Then
                        ComplementaryControlRelations.Add(New CLS_ComplementaryTemplateControlRelationInfo(dr("bookField").ToString.Trim, dr("ctlField").ToString.Trim))
                    End If
                Next

                ' Even when every row was dropped by the blank check, an empty list is returned
                ' here rather than Nothing.
                lstControlRelations = ComplementaryControlRelations

            End If
        End If

        Return lstControlRelations

    End Function

    ''' <summary>
    ''' Inserta un control de plantilla complementario en la base de libro
    ''' </summary>
    ''' <param name="ComplementaryControlInfo">Objeto de información del control de plantilla a insertar</param>
    Public Function Insert(ComplementaryControlInfo As CLS_ComplementaryTemplateControlInfo) As Integer
        Try
            ' Both the table lookup and the insert need the connection string, so it is checked
            ' first.
            If Not String.IsNullOrEmpty(Me.ConnectionString) Then
                'Hay que hacer un query para saber el nombre de la tabla de cabecera y detalle del libro
                Dim strQuery As String = "SELECT TOP 1 ctlTableName,ctlDetTableName FROM SecBooks"
                ' The table names come from the first SecBooks row with no filter, so the result
                ' depends on that table's row order.
                Dim dtbBookTableInfo As DataTable = DataAccess.SqlHelper.ExecuteDatatable(strQuery, Me.ConnectionString)
                Dim strHeaderTableName As String = String.Empty
                Dim strDetailTableName As String = String.Empty
                ' The creating user's initials are stored only when a global user with a non-blank
                ' login exists; otherwise uCrea is written as an empty string.
                Dim FcrUsuario As String = String.Empty

                If dtbBookTableInfo IsNot Nothing AndAlso dtbBookTableInfo.Rows.Count > 0 Then
                    strHeaderTableName = dtbBookTableInfo.Rows(0)("ctlTableName").ToString.Trim
                    strDetailTableName = dtbBookTableInfo.Rows(0)("ctlDetTableName").ToString.Trim

                    If [GLOBAL].gUsuario IsNot Nothing AndAlso [GLOBAL].gUsuario.Login.Trim <> String.Empty Then
                        FcrUsuario = [GLOBAL].gUsuario.Iniciales
                    End If

                    ' Both names are required, even when Relations is empty and no detail row
                    ' would be written.
                    If strHeaderTableName.Trim <> String.Empty AndAlso strDetailTableName.Trim <> String.Empty Then

                        With ComplementaryControlInfo

                            strQuery = "BEGIN "
                            ' fCrea comes from the server clock, and enums and coordinates are
                            ' written as integers through CInt. TemplateId, SourceId and TabIndex
                            ' are appended without conversion, so their string form goes directly
                            ' into the SQL text.
                            strQuery &= "INSERT INTO " & strHeaderTableName & "(fCrea,uCrea,c_nom,c_cap,type,coordX,coordY,Plantilla_id,sheets,sizeY,sizeX,SourceType,SourceId,Taborder) " _
                                     & "VALUES(GETDATE(),'" & Funciones.sqlEscape(FcrUsuario) & "','" & Funciones.sqlEscape(.Name) & "','" & Funciones.sqlEscape(.Caption) & "'," _
                                     & CInt(.ControlType) & "," _
                                     & CInt(.CoordX) & "," _
                                     & CInt(.CoordY) & "," _
                                     & .TemplateId & "," _
                                     & CInt(.PageIndex) & "," _
                                     & CInt(.Height) & "," _
                                     & CInt(.Width) & "," _
                                     & CInt(.SourceType) & "," _
                                     & .SourceId & "," _
                                     & .TabIndex & ");"

                            ' When there are no relations, the batch holds only the header insert
                            ' and the final SELECT.
                            If .Relations IsNot Nothing AndAlso .Relations.Count > 0 Then
                                For Each oRelation As CLS_ComplementaryTemplateControlRelationInfo In .Relations

                                    If oRelation IsNot Nothing Then
                                        With oRelation
                                            ' SCOPE_IDENTITY() ties each detail row to the header
                                            ' row just inserted in the same batch, which requires
                                            ' the header Id to be an identity column.
                                            strQuery &= "INSERT INTO " & strDetailTableName & " (Id,fCrea,uCrea,bookField,ctlField) VALUES(SCOPE_IDENTITY(),GETDATE(),'" & Funciones.sqlEscape(FcrUsuario) & "','" & Funciones.sqlEscape(.BookSourceField) & "','" & Funciones.sqlEscape(.TargetPrompt) & "');"
                                        End With
                                    End If

                                Next
                            End If

                            ' The last statement returns the new header identity, and that value
                            ' becomes the result of Insert.
                            strQuery &= "SELECT SCOPE_IDENTITY();"
                            strQuery &= " END;"

                            ' When CHKConnections is Nothing, the batch is wrapped in EXEC with
                            ' every single quote doubled, so the quoted values inside the batch
                            ' still parse.
                            If DataAccess.SqlHelper.CHKConnections Is Nothing Then
                                strQuery = "EXEC ('" & strQuery.Replace("'", "''") & "')"
                            End If

                            ' The scalar returned by the batch, the new Id, is converted to the
                            ' Integer result of the function.
                            Return DataAccess.SqlHelper.ExecuteScalar(strQuery, Me.ConnectionString)

                        End With

                    Else
                        Console.WriteLine("Debe indicar el nombre de la tabla de cabecera y detalle")
                        ' Spanish message meaning table names not specified.
                        Throw New Exception("Nombre de tablas no especificado.")
                    End If

                Else
                    Console.WriteLine("Debe indicar el nombre de la tabla de cabecera y detalle")
                    Throw New Exception("Nombre de tablas no especificado.")
                End If

            Else
                Console.WriteLine("No ha se ha especificado una cadena de conexión")
                ' Spanish message meaning connection string not specified.
                Throw New Exception("Cadena de conexión no especificada.")
            End If

        Catch ex As Exception
            Console.WriteLine("ComplementaryTemplateControl.Insert: " & ex.Message)
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Actualiza en la base de libros uno de los controles de una plantilla
    ''' </summary>
    ''' <param name="ComplementaryControlInfo">Objeto con las caracteristicas para actualizar</param>
    ''' <returns>Devuelve la cantidad de filas afectadas</returns>
    Public Function Update(ComplementaryControlInfo As CLS_ComplementaryTemplateControlInfo) As Integer
        Try

            ' The same preconditions and table lookup as Insert apply here: a connection string
            ' and both table names from the first SecBooks row.
            If Not String.IsNullOrEmpty(Me.ConnectionString) Then

                'Hay que hacer un query para saber el nombre de la tabla de cabecera y detalle del libro
                Dim strQuery As String = "SELECT TOP 1 ctlTableName,ctlDetTableName FROM SecBooks"
                Dim dtbBookTableInfo As DataTable = DataAccess.SqlHelper.ExecuteDatatable(strQuery, Me.ConnectionString)
                Dim strHeaderTableName As String = String.Empty
                Dim strDetailTableName As String = String.Empty
                Dim FcrUsuario As String = String.Empty

                If dtbBookTableInfo IsNot Nothing AndAlso dtbBookTableInfo.Rows.Count > 0 Then
                    strHeaderTableName = dtbBookTableInfo.Rows(0)("ctlTableName").ToString.Trim
                    strDetailTableName = dtbBookTableInfo.Rows(0)("ctlDetTableName").ToString.Trim

                    If [GLOBAL].gUsuario IsNot Nothing AndAlso [GLOBAL].gUsuario.Login.Trim <> String.Empty Then
                        ' fCrea and uCrea are overwritten below with the current date and user, so
                        ' an update replaces the creation stamp.
                        FcrUsuario = [GLOBAL].gUsuario.Iniciales
                    End If

                    ' Both table names are required, because the detail rows are always deleted
                    ' and rewritten.
                    If strHeaderTableName.Trim <> String.Empty AndAlso strDetailTableName.Trim <> String.Empty Then

                        With ComplementaryControlInfo

                            ' The batch opens with a count of header rows that have this Id, so it
                            ' returns a result set before the UPDATE runs.
                            strQuery = "SELECT COUNT(*) FROM " & strHeaderTableName & " WHERE Id = " & Math.Abs(.Id) & ";"
                            ' The WHERE clause uses Math.Abs(Id), but the rewritten detail rows
                            ' use Id as given. With Id = -12 the UPDATE and DELETE target row 12,
                            ' while -12 is written into the new detail rows.
                            strQuery &= "UPDATE " & strHeaderTableName & " SET fCrea=GETDATE(),uCrea='" & Funciones.sqlEscape(FcrUsuario) & "'" _
                                     & ",c_nom='" & Funciones.sqlEscape(.Name) & "',c_cap='" & Funciones.sqlEscape(.Caption) & "',type=" & CInt(.ControlType) & ",coordX=" & CInt(.CoordX) & ",coordY=" & CInt(.CoordY) & ",Plantilla_id=" & .TemplateId & ",sheets=" & CInt(.PageIndex) _
                                     & ",sizeY=" & CInt(.Height) & ",sizeX=" & CInt(.Width) & ",SourceType=" & CInt(.SourceType) & ",Taborder=" & .TabIndex & ",SourceId=" & .SourceId & " WHERE Id = " & Math.Abs(.Id) & " "

                            'Eliminamos la información de detalles y reescribimos
                            strQuery &= "DELETE FROM " & strDetailTableName & " WHERE Id = " & Math.Abs(.Id) & ";"

                            ' The detail rows were deleted above, so when Relations is Nothing or
                            ' empty the control ends up with no relations at all.
                            If .Relations IsNot Nothing AndAlso .Relations.Count > 0 Then
                                For Each oRelation As CLS_ComplementaryTemplateControlRelationInfo In .Relations
                                    If oRelation IsNot Nothing Then
                                        With oRelation
                                            ' Each relation is rewritten in list order, and only
                                            ' the two field names and the audit columns are
                                            ' stored.
                                            strQuery &= "INSERT INTO " & strDetailTableName & " (Id,fCrea,uCrea,bookField,ctlField) VALUES(" & ComplementaryControlInfo.Id & ",GETDATE(),'" & Funciones.sqlEscape(FcrUsuario) & "','" & Funciones.sqlEscape(.BookSourceField) & "','" & Funciones.sqlEscape(.TargetPrompt) & "');"
                                        End With
                                    End If
                                Next
                            End If

                            ' @@ROWCOUNT reports the rows affected by the statement just before
                            ' it, which is the last detail insert, or the DELETE when no relation
                            ' was written.
                            strQuery &= "SELECT @@ROWCOUNT;"


                            ' Same EXEC wrapping as Insert, doubling single quotes, applied when
                            ' CHKConnections is Nothing.
                            If DataAccess.SqlHelper.CHKConnections Is Nothing Then
                                strQuery = "EXEC ('" & strQuery.Replace("'", "''") & "')"
                            End If

                            ' Whatever single value the batch yields is converted to the Integer
                            ' that Update returns.
                            Return DataAccess.SqlHelper.ExecuteScalar(strQuery, Me.ConnectionString)

                        End With

                    Else
                        Console.WriteLine("Debe indicar el nombre de la tabla de cabecera y detalle")
                        Throw New Exception("Nombre de tablas no especificado.")
                    End If
                Else
                    Console.WriteLine("Debe indicar el nombre de la tabla de cabecera y detalle")
                    Throw New Exception("Nombre de tablas no especificado.")
                End If

            Else
                Console.WriteLine("No ha se ha especificado una cadena de conexión")
                Throw New Exception("Cadena de conexión no especificada")
            End If

        Catch ex As Exception
            ' TargetSite names the method where the exception was raised, which may be inside the
            ' data access layer rather than here.
            Console.WriteLine("CLS_ComplementaryTemplateControls.Update: " & ex.TargetSite.Name & " " & ex.Message)
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Busca un template formulario (control complementario) con determinadas especificaciones en la base de libro
    ''' </summary>
    ''' <param name="Control">Control con la información a buscar</param>
    Public Function FindBy(Control As CLS_ComplementaryTemplateControlInfo) As List(Of CLS_ComplementaryTemplateControlInfo)
        ' Filter conditions are built up here and joined with AND; the first condition has no AND
        ' in front of it.
        Dim strFiler As String = String.Empty

        Try
            Dim headerTable As String = New CLS_MAESTRA() With {.ConnectionString = Me.ConnectionString}.GetHeaderTableName(BookName)

            If Not String.IsNullOrEmpty(headerTable) Then

                Dim objComparer As CLS_ComplementaryTemplateControlInfo

                ' A Nothing criteria object throws, while an unresolved table name simply returns
                ' Nothing at the end.
                If Control IsNot Nothing Then
                    ' A new instance serves as the default baseline: each property that differs
                    ' from it becomes a filter condition, so a value equal to its default can
                    ' never be searched for.
                    objComparer = New CLS_ComplementaryTemplateControlInfo
                    With Control
                        ' Each block checks whether the filter is still empty to decide between a
                        ' bare condition and one prefixed with AND.
                        If .ControlType <> objComparer.ControlType Then
                            If strFiler.Trim = String.Empty Then
                                strFiler &= " type = " & CInt(.ControlType)
                            Else
                                strFiler &= " AND type = " & CInt(.ControlType)
                            End If
                        End If

                        If .CoordX <> objComparer.CoordX Then
                            If strFiler.Trim = String.Empty Then
                                strFiler &= " coordX = " & CInt(.CoordX)
                            Else
                                strFiler &= " AND coordX = " & CInt(.CoordX)
                            End If
                        End If

                        If .CoordY <> objComparer.CoordY Then
                            If strFiler.Trim = String.Empty Then
                                strFiler &= " coordY = " & CInt(.CoordY)
                            Else
                                strFiler &= " AND coordY = " & CInt(.CoordY)
                            End If
                        End If

                        ' Id is compared like the other numeric fields, so a non-default Id
                        ' narrows the result to at most that one row.
                        If .Id <> objComparer.Id Then
                            If strFiler.Trim = String.Empty Then
                                strFiler &= " Id= " & .Id
                            Else
                                strFiler &= " AND Id= " & .Id
                            End If
                        End If

                        ' Text fields are compared case-insensitively against the baseline, and a
                        ' differing value becomes a prefix match with LIKE.
                        If String.Compare(.Name, objComparer.Name, True) <> 0 Then
                            If strFiler.Trim = String.Empty Then
                                ' Name is trimmed before matching; Caption below is not, so
                                ' trailing spaces in Caption are part of its pattern.
                                strFiler &= " c_nom LIKE '" & Funciones.sqlEscape(.Name.Trim) & "%'"
                            Else
                                strFiler &= " AND c_nom LIKE '" & Funciones.sqlEscape(.Name.Trim) & "%'"
                            End If
                        End If

                        ' For example, Name "Tot" and TemplateId 5, with every other field at its
                        ' default, yield " c_nom LIKE 'Tot%' AND Plantilla_id = 5".
                        If String.Compare(.Caption, objComparer.Caption, True) <> 0 Then
                            If strFiler.Trim = String.Empty Then
                                strFiler &= " c_cap LIKE '" & Funciones.sqlEscape(.Caption) & "%'"
                            Else
                                strFiler &= " AND c_cap LIKE '" & Funciones.sqlEscape(.Caption) & "%'"
                            End If
                        End If

                        If .PageIndex <> objComparer.PageIndex Then
                            If strFiler.Trim = String.Empty Then
                                strFiler &= " sheets = " & CInt(.PageIndex)
                            Else
                                strFiler &= " AND sheets = " & CInt(.PageIndex)
                            End If
                        End If

                        If .TemplateId <> objComparer.TemplateId Then
                            If strFiler.Trim = String.Empty Then
                                strFiler &= " Plantilla_id = " & .TemplateId
                            Else
                                strFiler &= " AND Plantilla_id = " & .TemplateId
                            End If
                        End If

                        If .Height <> objComparer.Height Then
                            If strFiler.Trim = String.Empty Then
                                strFiler &= " sizeY = " & CInt(.Height)
                            Else
                                strFiler &= " AND sizeY = " & CInt(.Height)
                            End If
                        End If

                        If .Width <> objComparer.Width Then
                            If strFiler.Trim = String.Empty Then
                                strFiler &= " sizeX = " & CInt(.Width)
                            Else
                                strFiler &= " AND sizeX = " & CInt(.Width)
                            End If
                        End If

                        If .SourceType <> objComparer.SourceType Then
                            If strFiler.Trim = String.Empty Then
                                strFiler &= " SourceType = " & CInt(.SourceType)
                            Else
                                strFiler &= " AND SourceType = " & CInt(.SourceType)
                            End If
                        End If

                        If .SourceId <> objComparer.SourceId Then
                            If strFiler.Trim = String.Empty Then
                                strFiler &= " SourceId = " & .SourceId
                            Else
                                strFiler &= " AND SourceId = " & .SourceId
                            End If
                        End If

                        If .TabIndex <> objComparer.TabIndex Then
                            If strFiler.Trim = String.Empty Then
                                strFiler &= " Taborder = " & .TabIndex
                            Else
                                strFiler &= " AND Taborder = " & .TabIndex
                            End If
                        End If

                    End With

                    ' That example becomes " WHERE  c_nom LIKE 'Tot%' AND Plantilla_id = 5 ORDER
                    ' BY Id"; a criteria object left entirely at its defaults returns every row.
                    If strFiler.Trim <> String.Empty Then
                        strFiler = " WHERE " & strFiler & " ORDER BY Id"
                    Else
                        ' With no conditions, every row of the header table is returned, sorted by
                        ' Id.
                        strFiler = " ORDER BY Id"
                    End If

                    ' Only header columns are read, so the returned objects have no Relations
                    ' loaded; call GetControlRelations for each one when relations are needed.
                    Dim dtb As DataTable = DataAccess.SqlHelper.ExecuteDatatable(String.Format("SELECT * FROM {0} {1}", headerTable, strFiler), Me.ConnectionString)

                    If dtb IsNot Nothing AndAlso dtb.Rows.Count > 0 Then
                        Dim lstControls As New List(Of CLS_ComplementaryTemplateControlInfo)
                        For Each dr As DataRow In dtb.Rows
                            ' Rows whose Id is DBNull are skipped, so the list can be shorter than
                            ' the number of rows in the table.
                            If Not IsDBNull(dr("Id")) Then
                                lstControls.Add(Me.GetEntityObject(dr))
                            End If
                        Next

                        Return lstControls
                    End If
                Else
                    ' Spanish message meaning no input control was specified.
                    Throw New Exception("No ha especificado un control de entrada")
                End If
            End If

        Catch ex As Exception
            Console.WriteLine("CLS_ComplementaryTemplateControls.FindBy: " & ex.TargetSite.Name & " " & ex.Message)
            Throw ex
        End Try

        ' Reached when the header table name is unresolved or no row matches, so an empty search
        ' yields Nothing rather than an empty list.
        Return Nothing

    End Function

End Class
End Namespace
