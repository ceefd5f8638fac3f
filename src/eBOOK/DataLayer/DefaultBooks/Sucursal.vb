' Loads, saves and searches branch records held in the table that the book "eSucurOrders" maps to,
' going through the Functions helpers and SQLDisconectedSchema with CONFIG.SystemConnectionString.
' A loaded record passes through the integer-id constructor, which queries the table and hands the
' first row to the row-based loader. The row loader copies columns into properties using the
' shared column-name fields. Insert and Update build a CLS_FieldValues list from those same
' fields. FindBy turns each property that differs from a fresh instance into an equality filter
' and materialises every returned row through the row constructor.
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.DataAccess.SQL
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer
Imports System.Text
Imports System.DateTime
Imports LORVAVEX.PROCNASA.GLOBAL

Namespace eBOOK.DataLayer.DefaultBooks
    Public Class Sucursal

#Region "Constants"
        ''' <summary>
        ''' Holds the same text as the literals passed to the Functions helpers below, but no method
        ''' reads this constant, so changing it alone does not redirect any query or write.
        ''' </summary>
        Public Const BookName As String = "eSucurOrders"
#End Region

#Region "Constructors"
        Public Sub New()
        End Sub
        ''' <summary>
        ''' Runs the id lookup at once, so the constructor throws if the book is unregistered or no
        ''' row has that id. Because GetData is Overridable, a derived override runs before the
        ''' derived constructor body.
        ''' </summary>
        Public Sub New(Id As Integer)
            GetData(Id)
        End Sub

        ''' <summary>
        ''' Fills the instance from an existing row without querying; FindBy uses this for each
        ''' result row.
        ''' </summary>
        Public Sub New(Row As DataRow)
            GetData(Row)
        End Sub

#End Region

#Region "Fields"
        ''' <summary>
        ''' These column names are Shared and writable rather than constants, so reassigning one
        ''' changes the row loader, Insert, Update and FindBy for every instance at once.
        ''' </summary>
        Public Shared StreetField As String = "domical"
        Public Shared DistrictField As String = "colcal"
        Public Shared PostalCodeField As String = "codpos"
        Public Shared EmailField As String = "email"
        Public Shared FaxField As String = "nrfcal"
        Public Shared LocalityField As String = "locali"
        Public Shared CityField As String = "desmun"
        Public Shared OutsideNumField As String = "numext"
        Public Shared InsideNumField As String = "numint"
        Public Shared NameField As String = "nombre"
        Public Shared StateIdField As String = "idestado"
        Public Shared Phone1Field As String = "telcal"
        Public Shared Phone2Field As String = "telcal1"


#End Region

#Region "Properties"
        Public Property Id As Integer
        Public Property RFC As String = String.Empty
        Public Property Nombre As String = String.Empty
        Public Property Calle As String = String.Empty
        ''' <summary>
        ''' A value of zero means "not set" to FindBy, because it matches the default of a fresh
        ''' instance and adds no filter.
        ''' </summary>
        Public Property CP As Integer
        Public Property NoExterior As String = String.Empty
        Public Property NoInterior As String = String.Empty
        Public Property Referencia As String = String.Empty
        Public Property Colonia As String = String.Empty
        Public Property Localidad As String = String.Empty
        Public Property Municipio As String = String.Empty
        Public Property IdEstado As Integer
        Public Property Estado As String = String.Empty
        Public Property Pais As String = String.Empty
        Public Property Telefono As String = String.Empty
        Public Property Telefono2 As String = String.Empty
        Public Property Fax As String = String.Empty
        Public Property Email As String = String.Empty
#End Region


#Region "Methods"
        ''' <summary>
        ''' Resolves the physical table name on every call; an empty or null name, or a result with
        ''' no rows, both end in an exception. Only the first row is used if several share the id.
        ''' </summary>
        Protected Overridable Sub GetData(Id As Integer)
            Try
                Dim TableName As String = Functions.GetHeaderTableName("eSucurOrders")
                If Not String.IsNullOrEmpty(TableName) Then
                    ' The id is an Integer, so formatting it straight into the WHERE clause yields
                    ' only a number, e.g. "SELECT * FROM t WHERE id = 42".
                    Dim Dtb As DataTable = SQLDisconectedSchema.ExecuteDatatable(
                    String.Format("SELECT * FROM {0} WHERE id = {1}", TableName, Id), CONFIG.SystemConnectionString)
                    If Dtb IsNot Nothing AndAlso Dtb.Rows.Count > 0 Then
                        GetData(Dtb.Rows(0))
                    Else
                        Throw New System.Exception("No hay datos a interpretar.")
                    End If
                Else
                    Throw New System.Exception(String.Format("Error de carga, el libro no se encuentra registrado '{0}'.", "eSucurOrders"))
                End If
            Catch ex As Exception
                ' Each method wraps failures the same way: it prefixes its own name, prints the
                ' text, and throws a new plain Exception. Only the message text is kept, so nested
                ' calls stack their prefixes, e.g. "Sucursal.GetData(Id): Sucursal.GetData(Row):
                ' ...".
                Dim AeMessage As String = "Sucursal.GetData(Id): " + ex.Message
                Console.WriteLine(AeMessage)
                Throw New System.Exception(AeMessage)
            End Try
        End Sub

        ''' <summary>
        ''' Every named column must exist in the row's table, or Row.Item throws and the call fails.
        ''' Text columns are trimmed, and DBNull becomes an empty string through ToString.
        ''' </summary>
        Protected Overridable Sub GetData(Row As DataRow)
            Try
                If Row IsNot Nothing Then
                    Calle = Row.Item(StreetField).ToString.Trim
                    Colonia = Row.Item(DistrictField).ToString.Trim
                    ' CInt of the trimmed text throws for an empty or DBNull postal code, so such
                    ' a row cannot be loaded at all. Text such as " 06000 " becomes 6000, which
                    ' drops the leading zero.
                    CP = CInt(Row.Item(PostalCodeField).ToString.Trim)
                    Email = Row.Item(EmailField).ToString.Trim
                    Fax = Row.Item(FaxField).ToString.Trim

                    ' Id and IdEstado keep their previous values when the column is DBNull. On a
                    ' fresh instance that value is zero.
                    If Not IsDBNull(Row.Item("Id")) Then
                        Id = CInt(Row.Item("Id"))
                    End If
                    If Not IsDBNull(Row.Item(StateIdField)) Then
                        IdEstado = CInt(Row.Item(StateIdField))
                    End If
                    If Not IsDBNull(Row.Item(StateIdField)) Then
                        Estado = CStr(Row.Item(StateIdField))
                    End If
                    Localidad = Row.Item(LocalityField).ToString.Trim
                    Municipio = Row.Item(CityField).ToString.Trim
                    NoExterior = Row.Item(OutsideNumField).ToString.Trim
                    NoInterior = Row.Item(InsideNumField).ToString.Trim
                    Nombre = Row.Item(NameField).ToString.Trim
                    Telefono = Row.Item(Phone1Field).ToString.Trim
                    Telefono2 = Row.Item(Phone2Field).ToString.Trim

                Else
                    ' A Nothing row is rejected, so a constructed instance never ends up
                    ' half-filled from a missing row.
                    Throw New System.Exception("No se reconocieron valores.")
                End If
            Catch ex As Exception
                Dim AeMessage As String = "Sucursal.GetData(Row): " + ex.Message
                Console.WriteLine(AeMessage)
                Throw New System.Exception(AeMessage)
            End Try
        End Sub

        ''' <summary>
        ''' Sends thirteen columns, without Id. Numeric properties are passed as text tagged Numero,
        ''' e.g. CP 6000 as "6000". Whatever InsertinBook returns is passed through unchanged.
        ''' </summary>
        Public Function Insert() As Integer
            Dim Response As Integer
            Try
                Dim ParamFields As New List(Of CLS_FieldValues)

                ParamFields.Add(New CLS_FieldValues(StreetField, Calle, ModEnums.FieldType.Texto))
                ParamFields.Add(New CLS_FieldValues(DistrictField, Colonia, ModEnums.FieldType.Texto))
                ' An unset CP is sent as "0", not as an empty value, because the property is an
                ' Integer.
                ParamFields.Add(New CLS_FieldValues(PostalCodeField, CStr(CP), ModEnums.FieldType.Numero))
                ParamFields.Add(New CLS_FieldValues(EmailField, Email, ModEnums.FieldType.Texto))
                ParamFields.Add(New CLS_FieldValues(StateIdField, CStr(IdEstado), ModEnums.FieldType.Numero))
                ParamFields.Add(New CLS_FieldValues(FaxField, Fax, ModEnums.FieldType.Texto))
                ParamFields.Add(New CLS_FieldValues(LocalityField, Localidad, ModEnums.FieldType.Texto))
                ParamFields.Add(New CLS_FieldValues(CityField, Municipio, ModEnums.FieldType.Texto))
                ParamFields.Add(New CLS_FieldValues(OutsideNumField, NoExterior, ModEnums.FieldType.Texto))
                ParamFields.Add(New CLS_FieldValues(InsideNumField, NoInterior, ModEnums.FieldType.Texto))
                ParamFields.Add(New CLS_FieldValues(NameField, Nombre, ModEnums.FieldType.Texto))
                ParamFields.Add(New CLS_FieldValues(Phone1Field, Telefono, ModEnums.FieldType.Texto))
                ParamFields.Add(New CLS_FieldValues(Phone2Field, Telefono2, ModEnums.FieldType.Texto))

                ' The third argument is Nothing here and in Update.
                Response = Functions.InsertinBook("eSucurOrders", ParamFields, Nothing)
            Catch ex As Exception
                Dim AeMessage As String = "Sucursal.Insert: " + ex.Message
                Console.WriteLine(AeMessage)
                Throw New System.Exception(AeMessage)
            End Try
            Return Response
        End Function

        ''' <summary>
        ''' The field list matches Insert's, plus the Id column first. Id is also passed separately
        ''' to UpdateinBook, so Id must be set, usually by loading, before calling this.
        ''' </summary>
        Public Function Update() As Integer
            Dim Response As Integer
            Try
                Dim ParamFields As New List(Of CLS_FieldValues)
                ParamFields.Add(New CLS_FieldValues("Id", CStr(Id), ModEnums.FieldType.Numero))
                ParamFields.Add(New CLS_FieldValues(StreetField, Calle, ModEnums.FieldType.Texto))
                ParamFields.Add(New CLS_FieldValues(DistrictField, Colonia, ModEnums.FieldType.Texto))
                ParamFields.Add(New CLS_FieldValues(PostalCodeField, CStr(CP), ModEnums.FieldType.Numero))
                ParamFields.Add(New CLS_FieldValues(EmailField, Email, ModEnums.FieldType.Texto))
                ParamFields.Add(New CLS_FieldValues(StateIdField, CStr(IdEstado), ModEnums.FieldType.Numero))
                ParamFields.Add(New CLS_FieldValues(FaxField, Fax, ModEnums.FieldType.Texto))
                ParamFields.Add(New CLS_FieldValues(LocalityField, Localidad, ModEnums.FieldType.Texto))
                ParamFields.Add(New CLS_FieldValues(CityField, Municipio, ModEnums.FieldType.Texto))
                ParamFields.Add(New CLS_FieldValues(OutsideNumField, NoExterior, ModEnums.FieldType.Texto))
                ParamFields.Add(New CLS_FieldValues(InsideNumField, NoInterior, ModEnums.FieldType.Texto))
                ParamFields.Add(New CLS_FieldValues(NameField, Nombre, ModEnums.FieldType.Texto))
                ParamFields.Add(New CLS_FieldValues(Phone1Field, Telefono, ModEnums.FieldType.Texto))
                ParamFields.Add(New CLS_FieldValues(Phone2Field, Telefono2, ModEnums.FieldType.Texto))

                ' Passes through whatever UpdateinBook returns.
                Response = Functions.UpdateinBook("eSucurOrders", ParamFields, Nothing, Id)

            Catch ex As Exception
                Dim AeMessage As String = "Sucursal.Update: " + ex.Message
                Console.WriteLine(AeMessage)
                Throw New System.Exception(AeMessage)
            End Try
            Return Response
        End Function


        ''' <summary>
        ''' Uses a Sucursal as a query-by-example. Every property that differs from a new Sucursal
        ''' becomes an AND-ed equality filter. Returns Nothing, not an empty list, when no row
        ''' matches, and throws when the argument is Nothing or the book has no table.
        ''' </summary>
        Public Shared Function FindBy(Sucursal As Sucursal) As List(Of Sucursal)
            Dim Response As List(Of Sucursal) = Nothing
            Try
                If Sucursal IsNot Nothing Then
                    Dim TableName As String = Functions.GetHeaderTableName("eSucurOrders")
                    If Not String.IsNullOrEmpty(TableName) Then

                        Dim Sql As New StringBuilder

                        ' A fresh instance supplies the defaults: empty strings and zeros. A
                        ' property is treated as a criterion only when it differs from that
                        ' default.
                        Dim Empty As New Sucursal
                        With Sucursal
                            ' Case and surrounding spaces are ignored only when deciding whether a
                            ' value is set. The filter itself uses the untrimmed value, with
                            ' single quotes doubled, e.g. O'Hara becomes domical = 'O''Hara'.
                            If .Calle.Trim.ToUpper <> Empty.Calle.Trim.ToUpper Then
                                If Not (Sql.ToString.Trim = String.Empty) Then Sql.Append(" and ")
                                ' The " and " separator is added only once the builder already
                                ' holds a condition, so the first criterion has no leading
                                ' connector.
                                Sql.AppendFormat("{0} = '{1}'", StreetField, .Calle.Replace("'", "''"))
                            End If

                            If .Colonia.Trim.ToUpper <> Empty.Colonia.Trim.ToUpper Then
                                If Not (Sql.ToString.Trim = String.Empty) Then Sql.Append(" and ")
                                Sql.AppendFormat("{0} = '{1}'", DistrictField, .Colonia.Replace("'", "''"))
                            End If
                            ' Numeric criteria are written inside quotes, e.g. CP 6000 gives
                            ' codpos = '6000'.
                            If .CP <> Empty.CP Then
                                If Not (Sql.ToString.Trim = String.Empty) Then Sql.Append(" and ")
                                Sql.AppendFormat("{0} = '{1}'", PostalCodeField, .CP)
                            End If
                            If .Email.Trim.ToUpper <> Empty.Email.Trim.ToUpper Then
                                If Not (Sql.ToString.Trim = String.Empty) Then Sql.Append(" and ")
                                Sql.AppendFormat("{0} = '{1}'", EmailField, .Email.Replace("'", "''"))
                            End If
                            If .Fax.Trim.ToUpper <> Empty.Fax.Trim.ToUpper Then
                                If Not (Sql.ToString.Trim = String.Empty) Then Sql.Append(" and ")
                                Sql.AppendFormat("{0} = '{1}'", FaxField, .Fax.Replace("'", "''"))
                            End If
                            If .IdEstado <> Empty.IdEstado Then
                                If Not (Sql.ToString.Trim = String.Empty) Then Sql.Append(" and ")
                                Sql.AppendFormat("{0} = '{1}'", StateIdField, .IdEstado)
                            End If
                            ' The id criterion is written without quotes.
                            If .Id <> Empty.Id Then
                                If Not (Sql.ToString.Trim = String.Empty) Then Sql.Append(" and ")
                                Sql.AppendFormat("id = {0}", .Id)
                            End If
                            If .Localidad.Trim.ToUpper <> Empty.Localidad.Trim.ToUpper Then
                                If Not (Sql.ToString.Trim = String.Empty) Then Sql.Append(" and ")
                                Sql.AppendFormat("{0} = '{1}'", LocalityField, .Localidad.Replace("'", "''"))
                            End If
                            If .Municipio.Trim.ToUpper <> Empty.Municipio.Trim.ToUpper Then
                                If Not (Sql.ToString.Trim = String.Empty) Then Sql.Append(" and ")
                                Sql.AppendFormat("{0} = '{1}'", CityField, .Municipio.Replace("'", "''"))
                            End If
                            If .NoExterior.Trim.ToUpper <> Empty.NoExterior.Trim.ToUpper Then
                                If Not (Sql.ToString.Trim = String.Empty) Then Sql.Append(" and ")
                                Sql.AppendFormat("{0} = '{1}'", OutsideNumField, .NoExterior.Replace("'", "''"))
                            End If
                            If .NoInterior.Trim.ToUpper <> Empty.NoInterior.Trim.ToUpper Then
                                If Not (Sql.ToString.Trim = String.Empty) Then Sql.Append(" and ")
                                Sql.AppendFormat("{0} = '{1}'", InsideNumField, .NoInterior.Replace("'", "''"))
                            End If
                            If .Nombre.Trim.ToUpper <> Empty.Nombre.Trim.ToUpper Then
                                If Not (Sql.ToString.Trim = String.Empty) Then Sql.Append(" and ")
                                Sql.AppendFormat("{0} = '{1}'", NameField, .Nombre.Replace("'", "''"))
                            End If
                            If .Pais.Trim.ToUpper <> Empty.Pais.Trim.ToUpper Then
                                If Not (Sql.ToString.Trim = String.Empty) Then Sql.Append(" and ")
                                Sql.AppendFormat("{0} = '{1}'", CityField, .Municipio.Replace("'", "''"))
                            End If
                            If .Telefono.Trim.ToUpper <> Empty.Telefono.Trim.ToUpper Then
                                If Not (Sql.ToString.Trim = String.Empty) Then Sql.Append(" and ")
                                Sql.AppendFormat("{0} = '{1}'", Phone1Field, .Telefono.Replace("'", "''"))
                            End If
                            If .Telefono2.Trim.ToUpper <> Empty.Telefono2.Trim.ToUpper Then
                                If Not (Sql.ToString.Trim = String.Empty) Then Sql.Append(" and ")
                                Sql.AppendFormat("{0} = '{1}'", Phone2Field, .Telefono2.Replace("'", "''"))
                            End If
                        End With
                        ' The trailing " 1 = 1 " keeps the WHERE clause valid when no criterion
                        ' was set. That query has no filter and returns every row in the table.
                        ' With Calle "Reforma" and CP 6000 the clause becomes "domical = 'Reforma'
                        ' and codpos = '6000' and  1 = 1 ".
                        If Not (Sql.ToString.Trim = String.Empty) Then Sql.Append(" and ")
                        Sql.Append(" 1 = 1 ")

                        ' Runs against the system connection string and is rebuilt on every call.
                        Dim Dtb As DataTable = SQLDisconectedSchema.ExecuteDatatable(
                 String.Format("SELECT * FROM {0} WHERE {1}", TableName, Sql.ToString),
                                                                               CONFIG.SystemConnectionString)
                        ' With no rows, or a Nothing table, Response stays Nothing.
                        If Dtb IsNot Nothing AndAlso Dtb.Rows.Count > 0 Then
                            Dim ItemsList As New List(Of Sucursal)
                            For Each Row As DataRow In Dtb.Rows
                                ' Rows whose Id is DBNull are skipped. Every other row goes
                                ' through the row constructor, which throws for a row it cannot
                                ' convert, such as a blank postal code. That failure aborts the
                                ' whole search.
                                If Not IsDBNull(Row.Item("Id")) Then
                                    ItemsList.Add(New Sucursal(Row))
                                End If
                            Next
                            Response = ItemsList
                        End If
                    Else
                        Throw New System.Exception(String.Format("Error de carga, el libro no se encuentra registrado '{0}'.", "eSucurOrders"))
                    End If
                Else
                    Throw New System.Exception("No se reconocieron valores a interpretar.")
                End If
            Catch ex As Exception
                Dim AeMessage As String = "Sucursal.FindBy: " + ex.Message
                Console.WriteLine(AeMessage)
                Throw New System.Exception(AeMessage)
            End Try
            ' Returns either Nothing or a list holding at least zero usable rows. Callers must
            ' check for Nothing before enumerating.
            Return Response
        End Function

#End Region
    End Class
End Namespace
