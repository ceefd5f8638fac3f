' Reads and writes product master records in a product table whose physical name is looked up at
' run time through CLS_MAESTRA or Functions.GetHeaderTableName. That name is spliced into SQL
' templates from ModProductSQL and ModMASTERSQL, and the queries run through SqlHelper. Every path
' that yields full products sends its DataRows through the protected GetEntityObject(Row), so the
' column-to-property mapping lives in one place. Insert and Update flatten a CLS_ProductInfo into
' a list of CLS_FieldValues for Functions.InsertinBook and UpdateinBook. The two FindBy overloads
' build query-by-example filters by comparing each searched property with a freshly constructed
' CLS_ProductInfo. The constructor seeds the shared ConnectionString from global configuration,
' and callers may replace it before making calls.
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.EntityObjects.DefaultBooks
Imports System.Text

Namespace eBOOK.DataLayer.DefaultBooks
    Public Class CLS_ProductDAO
        'Declaraciones
        Public Const BookName As String = "eProduct"
        ''' <summary>
        ''' Read by every lookup and command in the class except the transactional FindBy overload
        ''' and CreateIndexProductosNUM_DOCAndClave; assigning it after construction points all
        ''' other methods at a different database.
        ''' </summary>
        Public Property ConnectionString As String

        ''' <summary>
        ''' Copies the system connection string only when the global configuration object exists and
        ''' holds a non-empty value; otherwise ConnectionString stays Nothing and the caller has to
        ''' assign it before using the query methods.
        ''' </summary>
        Public Sub New()
            If PROCNASA.GLOBAL.CONFIG IsNot Nothing AndAlso Not String.IsNullOrEmpty(PROCNASA.GLOBAL.CONFIG.SystemConnectionString) Then
                Me.ConnectionString = PROCNASA.GLOBAL.CONFIG.SystemConnectionString
            End If
        End Sub
        ''' <summary>
        ''' Obtiene la maestra de Producto objeto utilizando un id de conexión que se paso durante la inicialización.
        ''' </summary>
        ''' <param name="Id">Identificador en base de datos del producto.</param>
        ''' <returns>Objeto Producto inicializado en BD.</returns>
        ''' <remarks>
        ''' Pueden causar errores de ejecución si la integridad de la base se encuentra afectada o bien si se llegará exceder el tiempo 
        ''' de espera para la consulta a las tablas. Generalmente ocacionado cuando los datos son demasiados grande o bien cuando el SGBD 
        ''' no cuenta con la capacidad de procesamiento e infraestructura para responder a la petición realizada.
        ''' </remarks>
        Public Overridable Function GetEntityObject(Id As Long) As CLS_ProductInfo
            ' Stays Nothing when no row matches Id, so a missing product yields Nothing rather
            ' than an exception.
            Dim Product As CLS_ProductInfo = Nothing
            ' A fresh CLS_MAESTRA is built on each call and given this DAO's connection string, so
            ' the table-name lookup reaches the same database as the select that follows.
            Dim LocalMAESTRA As New CLS_MAESTRA With {.ConnectionString = Me.ConnectionString}
            Dim HeaderTableName As String = LocalMAESTRA.GetHeaderTableName(ModProduct.TableName)

            ' An empty or Nothing name means the product table could not be resolved, and that
            ' case is raised as an error rather than reported as 'not found'.
            If Not String.IsNullOrEmpty(HeaderTableName) Then
                ' The table name fills placeholder 0 and Id fills placeholder 1; Id is a Long, so
                ' it is formatted directly with no escaping.
                Dim SqlQuery As String = String.Format(ModProductSQL.SelectProduct, HeaderTableName, Id)
                Dim dt As DataTable = LORVAVEX.PROCNASA.DataAccess.SqlHelper.ExecuteDatatable(SqlQuery, Me.ConnectionString)

                If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
                    ' Only the first row is mapped; any further rows returned by the template are
                    ' ignored.
                    Product = Me.GetEntityObject(dt.Rows(0))
                End If
            Else
                Throw New Exception(String.Format(ModMAESTRAStrings.ExceptionObjectIsRequired, ModProduct.TableName))
            End If

            Return Product
        End Function
        ''' <summary>
        ''' Obtiene la maestra de Producto, utilizando la Clave Unica de Producto pasada como argumento.
        ''' </summary>
        ''' <param name="Clave">Manejado como Clave Unica de Producto.</param>
        ''' <returns>Objeto Producto inicializado en BD.</returns>
        Public Overridable Function GetEntityObject(Clave As String) As CLS_ProductInfo
            Dim Product As CLS_ProductInfo = Nothing
            Dim LocalMAESTRA As New CLS_MAESTRA With {.ConnectionString = Me.ConnectionString}
            Dim HeaderTableName As String = LocalMAESTRA.GetHeaderTableName(ModProduct.TableName)

            ' Uses the same table-name guard and the same exception message as the Id overload.
            If Not String.IsNullOrEmpty(HeaderTableName) Then
                ' The key passes through sqlEscape before it is embedded, and the column comes
                ' from ModProduct.Code, so this overload matches on the product code rather than
                ' on the id.
                Dim SqlQuery As String = String.Format(ModProductSQL.SelectByCode, HeaderTableName, ModProduct.Code, PROCNASA.Funciones.sqlEscape(Clave))
                Dim dt As DataTable = LORVAVEX.PROCNASA.DataAccess.SqlHelper.ExecuteDatatable(SqlQuery, Me.ConnectionString)

                If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
                    ' When several rows share the code, the first row the query returns wins; with
                    ' no rows the result stays Nothing.
                    Product = GetEntityObject(dt.Rows(0))
                End If
            Else
                Throw New Exception(String.Format(ModMAESTRAStrings.ExceptionObjectIsRequired, ModProduct.TableName))
            End If

            Return Product
        End Function
        ''' <summary>
        ''' Lee un objeto DataRow para generar un objeto de tipo Product, inicializado con los datos de la maestra de Producto.
        ''' </summary>
        ''' <param name="Row">Instancia de objeto DataRow que contiene datos de maestra de Producto</param>
        ''' <returns>Objeto Producto inicializado con datos de la maestra de Producto</returns>
        Protected Overridable Function GetEntityObject(Row As DataRow) As CLS_ProductInfo
            Dim Product As CLS_ProductInfo = Nothing

            ' Unlike the public overloads, which return Nothing for a missing product, a Nothing
            ' row here raises ExceptionInvalidArg.
            If Row IsNot Nothing Then
                ' Every column below is read by name, and indexing a DataRow by a column its table
                ' lacks throws ArgumentException, so each select template whose rows reach this
                ' method must return all of these columns.
                Product = New CLS_ProductInfo

                With Product
                    ' Nullable columns are guarded with IsDBNull, so a NULL leaves the property at
                    ' whatever default a new CLS_ProductInfo holds; converting DBNull directly
                    ' would throw InvalidCastException.
                    If Not IsDBNull(Row(ModMaster.Id)) Then .Id = Row(ModMaster.Id)
                    If Not IsDBNull(Row(ModProduct.CategoryId)) Then .CategoryId = Row(ModProduct.CategoryId)
                    ' Text columns are not guarded because DBNull.ToString returns an empty
                    ' string, so a NULL arrives as "". Values are also trimmed, so a stored "A1
                    ' " comes back as "A1".
                    .Code = Row(ModProduct.Code).ToString().Trim()
                    .Description = Row(ModProduct.Description).ToString.Trim()
                    If Not IsDBNull(Row(ModProduct.Tax)) Then .Tax = Row(ModProduct.Tax)
                    .Name = Row(ModMaster.Name).ToString.Trim()
                    If Not IsDBNull(Row(ModProduct.Price)) Then .Price = CType(Row(ModProduct.Price), Decimal)
                    If Not IsDBNull(Row(ModProduct.CurrencyId)) Then .CurrencyId = CType(Row(ModProduct.CurrencyId), Integer)
                    .BarCode = Row(ModProduct.Barcode).ToString.Trim()
                    .MeasureUnit = Row(ModProduct.MeasureUnit).ToString.Trim()
                    .AccountNumber = Row(ModProduct.AccountNumber).ToString.Trim()
                    .FactorConversion = Row(ModProduct.FactorConversion).ToString.Trim()
                    .ClaveIngrediente = Row(ModProduct.ClaveIngrediente).ToString.Trim()
                    ' The minimum and maximum prices and IEPS are converted to Double, while Price
                    ' above is converted to Decimal.
                    If Not IsDBNull(Row(ModProduct.PrecioMinimo)) Then .PrecioMinimo = CType(Row(ModProduct.PrecioMinimo), Double)
                    If Not IsDBNull(Row(ModProduct.PrecioMaximo)) Then .PrecioMaximo = CType(Row(ModProduct.PrecioMaximo), Double)
                    If Not IsDBNull(Row(ModProduct.IEPS)) Then .IEPS = CType(Row(ModProduct.IEPS), Double)
                    If Not IsDBNull(Row(ModProduct.AfectaExistencia)) Then .AfectaExistencia = CType(Row(ModProduct.AfectaExistencia), String)
                    .ClaveProdServ = Row(ModProduct.ClaveProdServ).ToString.Trim()
                    .ClaveUnidad = Row(ModProduct.ClaveUnidad).ToString.Trim()
                    .Descuento = Row(ModProduct.Descuento).ToString.Trim()
                    ' This column is addressed by a literal name rather than a ModProduct
                    ' constant, and Insert and Update use the same literal, so renaming the column
                    ' means changing all three places.
                    If Not IsDBNull(Row("valida_cta_contable")) Then .ValidaCtaContable = CType(Row("valida_cta_contable"), Boolean)
                    If Not IsDBNull(Row(ModProduct.CostoFijo)) Then .CostoFijo = CType(Row(ModProduct.CostoFijo), Integer)
                    If Not IsDBNull(Row(ModProduct.CuentaCompaq)) Then .CuentaCompaq = CType(Row(ModProduct.CuentaCompaq), Integer)
                    If Not IsDBNull(Row(ModProduct.Esrecurrente)) Then .Esrecurrente = CType(Row(ModProduct.Esrecurrente), Boolean)
                    If Not IsDBNull(Row(ModProduct.ImpuestoMultid)) Then .impuesto_multid = CType(Row(ModProduct.ImpuestoMultid), Integer)
                    If Not IsDBNull(Row(ModProduct.ObjetoImpuesto)) Then .ObjetoImpuesto = CType(Row(ModProduct.ObjetoImpuesto), String)
                End With
            Else
                Throw New Exception(ModMAESTRAStrings.ExceptionInvalidArg)
            End If

            Return Product
        End Function

        ''' <summary>
        ''' Almacena en base de datos la informacion de el objeto CLS_ProductInfo pasado como argumento.
        ''' </summary>
        ''' <param name="Product">Objeto CLS_ProductInfo con datos a insertar en la maestra de productos.</param>
        ''' <returns>Id del registro insertado.</returns>
        Overridable Function Insert(Product As CLS_ProductInfo) As Integer
            'Variables
            Dim Id As Integer

            ' A Nothing product is rejected with EntityObjectIsRequiered before any database call
            ' is made.
            If Product IsNot Nothing Then
                ' The Id column is left out of this list, unlike in Update, so the new row's id
                ' comes from InsertinBook and is returned as the result.
                Dim LocalFieldValues As New List(Of CLS_FieldValues)

                With Product
                    LocalFieldValues.Add(New CLS_FieldValues(ModProduct.Name, Product.Name, ModEnums.FieldType.Texto))
                    LocalFieldValues.Add(New CLS_FieldValues(ModProduct.Code, Product.Code, ModEnums.FieldType.Clave))
                    ' Numeric and Boolean properties become strings through CStr, which follows
                    ' the current culture: a Price of 12.5 becomes "12.5" or "12,5" depending on
                    ' that culture, and True becomes "True". Each string travels with a FieldType
                    ' tag for InsertinBook to interpret.
                    LocalFieldValues.Add(New CLS_FieldValues(ModProduct.CategoryId, CStr(Product.CategoryId), ModEnums.FieldType.Numero))
                    LocalFieldValues.Add(New CLS_FieldValues(ModProduct.Description, Product.Description, ModEnums.FieldType.Texto))
                    LocalFieldValues.Add(New CLS_FieldValues(ModProduct.Price, CStr(Product.Price), ModEnums.FieldType.Numero))
                    LocalFieldValues.Add(New CLS_FieldValues(ModProduct.Tax, CStr(Product.Tax), ModEnums.FieldType.Numero))
                    LocalFieldValues.Add(New CLS_FieldValues(ModProduct.CurrencyId, CStr(Product.CurrencyId), ModEnums.FieldType.Numero))
                    LocalFieldValues.Add(New CLS_FieldValues(ModProduct.AccountNumber, Product.AccountNumber, ModEnums.FieldType.Texto))
                    LocalFieldValues.Add(New CLS_FieldValues(ModProduct.Barcode, Product.BarCode, ModEnums.FieldType.Texto))
                    LocalFieldValues.Add(New CLS_FieldValues(ModProduct.MeasureUnit, Product.MeasureUnit, ModEnums.FieldType.Texto))
                    LocalFieldValues.Add(New CLS_FieldValues(ModProduct.FactorConversion, Product.FactorConversion, ModEnums.FieldType.Texto))
                    LocalFieldValues.Add(New CLS_FieldValues(ModProduct.ClaveIngrediente, Product.ClaveIngrediente, ModEnums.FieldType.Texto))
                    LocalFieldValues.Add(New CLS_FieldValues(ModProduct.PrecioMinimo, CStr(Product.PrecioMinimo), ModEnums.FieldType.Numero))
                    LocalFieldValues.Add(New CLS_FieldValues(ModProduct.PrecioMaximo, CStr(Product.PrecioMaximo), ModEnums.FieldType.Numero))
                    LocalFieldValues.Add(New CLS_FieldValues(ModProduct.IEPS, CStr(Product.IEPS), ModEnums.FieldType.Numero))
                    LocalFieldValues.Add(New CLS_FieldValues(ModProduct.AfectaExistencia, Product.AfectaExistencia, ModEnums.FieldType.Texto))
                    LocalFieldValues.Add(New CLS_FieldValues(ModProduct.ClaveProdServ, Product.ClaveProdServ, ModEnums.FieldType.Texto))
                    LocalFieldValues.Add(New CLS_FieldValues(ModProduct.ClaveUnidad, Product.ClaveUnidad, ModEnums.FieldType.Texto))
                    LocalFieldValues.Add(New CLS_FieldValues(ModProduct.Descuento, Product.Descuento, ModEnums.FieldType.Texto))
                    LocalFieldValues.Add(New CLS_FieldValues("valida_cta_contable", CStr(Product.ValidaCtaContable), ModEnums.FieldType.SiNo))
                    LocalFieldValues.Add(New CLS_FieldValues(ModProduct.CostoFijo, CStr(Product.CostoFijo), ModEnums.FieldType.Numero))
                    LocalFieldValues.Add(New CLS_FieldValues(ModProduct.CuentaCompaq, CStr(Product.CuentaCompaq), ModEnums.FieldType.Numero))
                    LocalFieldValues.Add(New CLS_FieldValues(ModProduct.Esrecurrente, CStr(Product.Esrecurrente), ModEnums.FieldType.SiNo))
                    LocalFieldValues.Add(New CLS_FieldValues(ModProduct.ImpuestoMultid, CStr(Product.impuesto_multid), ModEnums.FieldType.Numero))
                    ' This field list, the one in Update and the columns read back by
                    ' GetEntityObject(Row) must stay in step, or a saved value will not
                    ' round-trip.
                    LocalFieldValues.Add(New CLS_FieldValues(ModProduct.ObjetoImpuesto, Product.ObjetoImpuesto, ModEnums.FieldType.Texto))

                End With

                ' Nothing is passed as the third argument of InsertinBook, and the integer it
                ' returns is handed back unchanged as the new record's id.
                Id = Functions.InsertinBook(ModProduct.TableName, LocalFieldValues, Nothing, Me.ConnectionString)
            Else
                Throw New Exception(ModProductStrings.EntityObjectIsRequiered)
            End If

            Return Id
        End Function
        ''' <summary>
        ''' Actualiza en base de datos la informacion del objeto CLS_ProductInfo pasado como argumento.
        ''' </summary>
        ''' <param name="Product">Objeto CLS_ProductInfo con datos a actualizar en la maestra de productos.</param>
        ''' <returns>Id del registro actualizado.</returns>
        Overridable Function Update(Product As CLS_ProductInfo) As Integer
            ' Defaults to 0 and is assigned only when UpdateinBook returns, because any failure
            ' leaves the method through the rethrow in the Catch.
            Dim Id As Integer

            ' There is no Nothing check, so a Nothing Product fails on the first property access
            ' inside the Try and is reported through the same catch path as a database failure.
            Try
                Dim LocalFieldValues As New List(Of CLS_FieldValues)

                With Product
                    ' Unlike in Insert, the Id is sent as a field value in addition to being
                    ' passed to UpdateinBook to locate the row.
                    LocalFieldValues.Add(New CLS_FieldValues(ModMaster.Id, CStr(Product.Id), ModEnums.FieldType.Numero))
                    LocalFieldValues.Add(New CLS_FieldValues(ModProduct.Name, Product.Name, ModEnums.FieldType.Texto))
                    LocalFieldValues.Add(New CLS_FieldValues(ModProduct.Code, Product.Code, ModEnums.FieldType.Clave))
                    LocalFieldValues.Add(New CLS_FieldValues(ModProduct.CategoryId, CStr(Product.CategoryId), ModEnums.FieldType.Numero))
                    LocalFieldValues.Add(New CLS_FieldValues(ModProduct.Description, Product.Description, ModEnums.FieldType.Texto))
                    LocalFieldValues.Add(New CLS_FieldValues(ModProduct.Price, CStr(Product.Price), ModEnums.FieldType.Numero))
                    LocalFieldValues.Add(New CLS_FieldValues(ModProduct.Tax, CStr(Product.Tax), ModEnums.FieldType.Numero))
                    LocalFieldValues.Add(New CLS_FieldValues(ModProduct.CurrencyId, CStr(Product.CurrencyId), ModEnums.FieldType.Numero))
                    LocalFieldValues.Add(New CLS_FieldValues(ModProduct.AccountNumber, Product.AccountNumber, ModEnums.FieldType.Texto))
                    LocalFieldValues.Add(New CLS_FieldValues(ModProduct.Barcode, Product.BarCode, ModEnums.FieldType.Texto))
                    LocalFieldValues.Add(New CLS_FieldValues(ModProduct.MeasureUnit, Product.MeasureUnit, ModEnums.FieldType.Texto))
                    LocalFieldValues.Add(New CLS_FieldValues(ModProduct.FactorConversion, Product.FactorConversion, ModEnums.FieldType.Texto))
                    LocalFieldValues.Add(New CLS_FieldValues(ModProduct.ClaveIngrediente, Product.ClaveIngrediente, ModEnums.FieldType.Texto))
                    LocalFieldValues.Add(New CLS_FieldValues(ModProduct.PrecioMinimo, CStr(Product.PrecioMinimo), ModEnums.FieldType.Numero))
                    LocalFieldValues.Add(New CLS_FieldValues(ModProduct.PrecioMaximo, CStr(Product.PrecioMaximo), ModEnums.FieldType.Numero))
                    LocalFieldValues.Add(New CLS_FieldValues(ModProduct.IEPS, CStr(Product.IEPS), ModEnums.FieldType.Numero))
                    LocalFieldValues.Add(New CLS_FieldValues(ModProduct.AfectaExistencia, Product.AfectaExistencia, ModEnums.FieldType.Texto))
                    LocalFieldValues.Add(New CLS_FieldValues(ModProduct.ClaveProdServ, Product.ClaveProdServ, ModEnums.FieldType.Texto))
                    LocalFieldValues.Add(New CLS_FieldValues(ModProduct.ClaveUnidad, Product.ClaveUnidad, ModEnums.FieldType.Texto))
                    LocalFieldValues.Add(New CLS_FieldValues(ModProduct.Descuento, Product.Descuento, ModEnums.FieldType.Texto))
                    LocalFieldValues.Add(New CLS_FieldValues("valida_cta_contable", CStr(Product.ValidaCtaContable), ModEnums.FieldType.SiNo))
                    LocalFieldValues.Add(New CLS_FieldValues(ModProduct.CostoFijo, CStr(Product.CostoFijo), ModEnums.FieldType.Numero))
                    LocalFieldValues.Add(New CLS_FieldValues(ModProduct.CuentaCompaq, CStr(Product.CuentaCompaq), ModEnums.FieldType.Numero))
                    LocalFieldValues.Add(New CLS_FieldValues(ModProduct.Esrecurrente, CStr(Product.Esrecurrente), ModEnums.FieldType.SiNo))
                    LocalFieldValues.Add(New CLS_FieldValues(ModProduct.ImpuestoMultid, CStr(Product.impuesto_multid), ModEnums.FieldType.Numero))
                    LocalFieldValues.Add(New CLS_FieldValues(ModProduct.ObjetoImpuesto, Product.ObjetoImpuesto, ModEnums.FieldType.Texto))
                End With

                ' The fourth argument is Math.Abs(Product.Id), so an Id of -15 is passed as 15,
                ' while the Id field value above is sent as "-15".
                Id = Functions.UpdateinBook(ModProduct.TableName, LocalFieldValues, Nothing, Math.Abs(Product.Id), Me.ConnectionString)

            Catch ex As Exception
                ' Every failure is rewrapped: only the original message is carried into
                ' ExceptionErrorUpdating, and the new exception has no inner exception, so callers
                ' lose the original type and stack trace. The message is also written to the
                ' console first.
                Dim LocalExceptionMessage As String = String.Format(ModProductStrings.ExceptionErrorUpdating, ex.Message)

                Console.WriteLine(LocalExceptionMessage)

                Throw New Exception(LocalExceptionMessage)

            End Try

            Return Id
        End Function
        ''' <summary>
        ''' Obtiene las maestras de tipo producto que cumplen con los valores definidos por el objeto
        ''' pasado como parametro para la busqueda.
        ''' </summary>
        Function FindBy(Product As CLS_ProductInfo) As List(Of CLS_ProductInfo)
            ' Returns Nothing, not an empty list, when Product is Nothing or no row matches, so
            ' callers must check for Nothing before iterating.
            Dim LocalProductList As List(Of CLS_ProductInfo) = Nothing

            If Product IsNot Nothing Then
                ' Unlike the GetEntityObject overloads, this resolves the table name through
                ' Functions.GetHeaderTableName with the connection string rather than through a
                ' CLS_MAESTRA instance.
                Dim LocalHeaderTableName As String = Functions.GetHeaderTableName(ModProduct.TableName, Me.ConnectionString)

                If Not String.IsNullOrEmpty(LocalHeaderTableName) Then
                    ' A new CLS_ProductInfo supplies the 'unset' value of each property, and only
                    ' properties that differ from it become conditions, so a search object with
                    ' only Code = "A1" produces a single code condition. A property deliberately
                    ' set to its default value cannot be searched on.
                    Dim LocalComparer As New CLS_ProductInfo
                    Dim LocalFilters As New StringBuilder

                    With Product
                        If .Id <> LocalComparer.Id Then
                            ' AND is inserted only once the builder already holds text, so the
                            ' first condition never gets a leading operator; every property below
                            ' repeats this pattern.
                            If LocalFilters.ToString.Trim <> String.Empty Then LocalFilters.Append(SqlLiterals.LogicalOperatorAND)
                            LocalFilters.AppendFormat(ModMASTERSQL.FilterById, .Id)
                        End If

                        If .CategoryId <> LocalComparer.CategoryId Then
                            If LocalFilters.ToString.Trim <> String.Empty Then LocalFilters.Append(SqlLiterals.LogicalOperatorAND)
                            LocalFilters.AppendFormat(ModMASTERSQL.FilterByAddressNumber, ModProduct.CategoryId, .CategoryId)
                        End If

                        ' String properties are compared case-insensitively, so a value that
                        ' differs from the default only in letter case adds no condition.
                        ' String.Compare ranks Nothing below every string, so a Nothing value
                        ' still counts as different from an empty-string default.
                        If String.Compare(.Code, LocalComparer.Code, True) <> 0 Then
                            If LocalFilters.ToString.Trim <> String.Empty Then LocalFilters.Append(SqlLiterals.LogicalOperatorAND)
                            ' The column name fills placeholder 0 and the escaped value fills
                            ' placeholder 1 of the FilterByString template.
                            LocalFilters.AppendFormat(ModMASTERSQL.FilterByString, ModProduct.Code, PROCNASA.Funciones.sqlEscape(.Code))
                        End If

                        If .CurrencyId <> LocalComparer.CurrencyId Then
                            If LocalFilters.ToString.Trim <> String.Empty Then LocalFilters.Append(SqlLiterals.LogicalOperatorAND)
                            ' CurrencyId goes through the FilterByString template used for text
                            ' fields, without sqlEscape, whereas the other numeric properties use
                            ' FilterByAddressNumber.
                            LocalFilters.AppendFormat(ModMASTERSQL.FilterByString, ModProduct.CurrencyId, .CurrencyId)
                        End If

                        If String.Compare(.Description, LocalComparer.Description, True) <> 0 Then
                            If LocalFilters.ToString.Trim <> String.Empty Then LocalFilters.Append(SqlLiterals.LogicalOperatorAND)
                            LocalFilters.AppendFormat(ModMASTERSQL.FilterByString, ModProduct.Description, PROCNASA.Funciones.sqlEscape(.Description))
                        End If

                        If String.Compare(.Name, LocalComparer.Name, True) <> 0 Then
                            If LocalFilters.ToString.Trim <> String.Empty Then LocalFilters.Append(SqlLiterals.LogicalOperatorAND)
                            LocalFilters.AppendFormat(ModMASTERSQL.FilterByString, ModProduct.Name, PROCNASA.Funciones.sqlEscape(.Name))
                        End If

                        If .Price <> LocalComparer.Price Then
                            If LocalFilters.ToString.Trim <> String.Empty Then LocalFilters.Append(SqlLiterals.LogicalOperatorAND)
                            LocalFilters.AppendFormat(ModMASTERSQL.FilterByAddressNumber, ModProduct.Price, .Price)
                        End If

                        If .Tax <> LocalComparer.Tax Then
                            If LocalFilters.ToString.Trim <> String.Empty Then LocalFilters.Append(SqlLiterals.LogicalOperatorAND)
                            LocalFilters.AppendFormat(ModMASTERSQL.FilterByAddressNumber, ModProduct.Tax, .Tax)
                        End If

                        If String.Compare(.AccountNumber, LocalComparer.AccountNumber, True) <> 0 Then
                            If LocalFilters.ToString.Trim <> String.Empty Then LocalFilters.Append(SqlLiterals.LogicalOperatorAND)
                            LocalFilters.AppendFormat(ModMASTERSQL.FilterByString, ModProduct.AccountNumber, PROCNASA.Funciones.sqlEscape(.AccountNumber))
                        End If

                        If String.Compare(.BarCode, LocalComparer.BarCode, True) <> 0 Then
                            If LocalFilters.ToString.Trim <> String.Empty Then LocalFilters.Append(SqlLiterals.LogicalOperatorAND)
                            LocalFilters.AppendFormat(ModMASTERSQL.FilterByString, ModProduct.Barcode, PROCNASA.Funciones.sqlEscape(.BarCode))
                        End If

                        If String.Compare(.MeasureUnit, LocalComparer.MeasureUnit, True) <> 0 Then
                            If LocalFilters.ToString.Trim <> String.Empty Then LocalFilters.Append(SqlLiterals.LogicalOperatorAND)
                            LocalFilters.AppendFormat(ModMASTERSQL.FilterByString, ModProduct.MeasureUnit, PROCNASA.Funciones.sqlEscape(.MeasureUnit))
                        End If

                        If String.Compare(.FactorConversion, LocalComparer.FactorConversion, True) <> 0 Then
                            If LocalFilters.ToString.Trim <> String.Empty Then LocalFilters.Append(SqlLiterals.LogicalOperatorAND)
                            LocalFilters.AppendFormat(ModMASTERSQL.FilterByString, ModProduct.FactorConversion, PROCNASA.Funciones.sqlEscape(.FactorConversion))
                        End If

                        If String.Compare(.ClaveIngrediente, LocalComparer.ClaveIngrediente, True) <> 0 Then
                            If LocalFilters.ToString.Trim <> String.Empty Then LocalFilters.Append(SqlLiterals.LogicalOperatorAND)
                            LocalFilters.AppendFormat(ModMASTERSQL.FilterByString, ModProduct.ClaveIngrediente, PROCNASA.Funciones.sqlEscape(.ClaveIngrediente))
                        End If

                        ' These two supplier properties can be filtered on, but
                        ' GetEntityObject(Row) does not copy them back, so the returned objects do
                        ' not carry their values.
                        If String.Compare(.RFCProveedor, LocalComparer.RFCProveedor, True) <> 0 Then
                            If LocalFilters.ToString.Trim <> String.Empty Then LocalFilters.Append(SqlLiterals.LogicalOperatorAND)
                            LocalFilters.AppendFormat(ModMASTERSQL.FilterByString, ModProduct.RFCProveedor, PROCNASA.Funciones.sqlEscape(.RFCProveedor))
                        End If

                        If String.Compare(.RazonSocialProveedor, LocalComparer.RazonSocialProveedor, True) <> 0 Then
                            If LocalFilters.ToString.Trim <> String.Empty Then LocalFilters.Append(SqlLiterals.LogicalOperatorAND)
                            LocalFilters.AppendFormat(ModMASTERSQL.FilterByString, ModProduct.RazonSocialProveedor, PROCNASA.Funciones.sqlEscape(.RazonSocialProveedor))
                        End If

                        If .PrecioMinimo <> LocalComparer.PrecioMinimo Then
                            If LocalFilters.ToString.Trim <> String.Empty Then LocalFilters.Append(SqlLiterals.LogicalOperatorAND)
                            LocalFilters.AppendFormat(ModMASTERSQL.FilterByAddressNumber, ModProduct.PrecioMinimo, .PrecioMinimo)
                        End If

                        If .PrecioMaximo <> LocalComparer.PrecioMaximo Then
                            If LocalFilters.ToString.Trim <> String.Empty Then LocalFilters.Append(SqlLiterals.LogicalOperatorAND)
                            LocalFilters.AppendFormat(ModMASTERSQL.FilterByAddressNumber, ModProduct.PrecioMaximo, .PrecioMaximo)
                        End If

                        If .IEPS <> LocalComparer.IEPS Then
                            If LocalFilters.ToString.Trim <> String.Empty Then LocalFilters.Append(SqlLiterals.LogicalOperatorAND)
                            LocalFilters.AppendFormat(ModMASTERSQL.FilterByAddressNumber, ModProduct.IEPS, .IEPS)
                        End If

                        ' AfectaExistencia and ObjetoImpuesto are compared with the <> operator
                        ' instead of String.Compare. In Visual Basic that operator treats Nothing
                        ' and an empty string as equal, and its case sensitivity follows the
                        ' project's Option Compare setting.
                        If .AfectaExistencia <> LocalComparer.AfectaExistencia Then
                            If LocalFilters.ToString.Trim <> String.Empty Then LocalFilters.Append(SqlLiterals.LogicalOperatorAND)
                            LocalFilters.AppendFormat(ModMASTERSQL.FilterByString, ModProduct.AfectaExistencia, PROCNASA.Funciones.sqlEscape(.AfectaExistencia))
                        End If

                        If .ObjetoImpuesto <> LocalComparer.ObjetoImpuesto Then
                            If LocalFilters.ToString.Trim <> String.Empty Then LocalFilters.Append(SqlLiterals.LogicalOperatorAND)
                            LocalFilters.AppendFormat(ModMASTERSQL.FilterByString, ModProduct.ObjetoImpuesto, PROCNASA.Funciones.sqlEscape(.ObjetoImpuesto))
                        End If

                    End With

                    ' FilterByDummy is always appended, joined by AND when other conditions exist,
                    ' so the filter text handed to SelectByFilters is never empty even when every
                    ' property is at its default.
                    If LocalFilters.ToString.Trim <> String.Empty Then LocalFilters.Append(SqlLiterals.LogicalOperatorAND)
                    LocalFilters.Append(SqlLiterals.FilterByDummy)
                    ' Placeholder 0 takes the table name, placeholder 1 the accumulated filters
                    ' and placeholder 2 ModMaster.Name.
                    Dim SqlQuery As String = String.Format(ModMasterSQL.SelectByFilters, LocalHeaderTableName, LocalFilters, ModMaster.Name)
                    Dim dt As DataTable = LORVAVEX.PROCNASA.DataAccess.SqlHelper.ExecuteDatatable(SqlQuery, Me.ConnectionString)

                    If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
                        LocalProductList = New List(Of CLS_ProductInfo)

                        ' Each row goes through GetEntityObject(Row), so the results are fully
                        ' populated products, unlike the code-only objects from FindByCodes.
                        For Each dr As DataRow In dt.Rows
                            LocalProductList.Add(Me.GetEntityObject(dr))
                        Next
                    End If
                Else
                    ' Reached only when Product is not Nothing, because a Nothing search object
                    ' skips the table lookup altogether.
                    Throw New Exception(ModProductStrings.ExceptionProductTableNameNotFoundFormated)
                End If
            End If

            Return LocalProductList
        End Function

        ''' <summary>
        ''' Applies the same filter rules as the previous overload, but resolves the table name and
        ''' runs the select through the given transaction object, never touching
        ''' Me.ConnectionString. Any change to the filter rules above has to be repeated here.
        ''' </summary>
        Function FindBy(Product As CLS_ProductInfo, Transaction As LORVAVEX.PROCNASA.DataAccess.CLS_SqlCommandWithTransaction) As List(Of CLS_ProductInfo)
            Dim LocalProductList As List(Of CLS_ProductInfo) = Nothing

            If Product IsNot Nothing Then
                ' This CLS_MAESTRA gets no connection string; its lookup goes through the
                ' Transaction overload of GetHeaderTableName instead.
                Dim LocalMaestra As New CLS_MAESTRA
                Dim LocalHeaderTableName As String = LocalMaestra.GetHeaderTableName(ModProduct.TableName, Transaction)

                If Not String.IsNullOrEmpty(LocalHeaderTableName) Then
                    Dim LocalComparer As New CLS_ProductInfo
                    Dim LocalFilters As New StringBuilder

                    With Product
                        If .Id <> LocalComparer.Id Then
                            If LocalFilters.ToString.Trim <> String.Empty Then LocalFilters.Append(SqlLiterals.LogicalOperatorAND)
                            LocalFilters.AppendFormat(ModMASTERSQL.FilterById, .Id)
                        End If

                        If .CategoryId <> LocalComparer.CategoryId Then
                            If LocalFilters.ToString.Trim <> String.Empty Then LocalFilters.Append(SqlLiterals.LogicalOperatorAND)
                            LocalFilters.AppendFormat(ModMASTERSQL.FilterByAddressNumber, ModProduct.CategoryId, .CategoryId)
                        End If

                        If String.Compare(.Code, LocalComparer.Code, True) <> 0 Then
                            If LocalFilters.ToString.Trim <> String.Empty Then LocalFilters.Append(SqlLiterals.LogicalOperatorAND)
                            LocalFilters.AppendFormat(ModMASTERSQL.FilterByString, ModProduct.Code, PROCNASA.Funciones.sqlEscape(.Code))
                        End If

                        If .CurrencyId <> LocalComparer.CurrencyId Then
                            If LocalFilters.ToString.Trim <> String.Empty Then LocalFilters.Append(SqlLiterals.LogicalOperatorAND)
                            LocalFilters.AppendFormat(ModMASTERSQL.FilterByString, ModProduct.CurrencyId, .CurrencyId)
                        End If

                        If String.Compare(.Description, LocalComparer.Description, True) <> 0 Then
                            If LocalFilters.ToString.Trim <> String.Empty Then LocalFilters.Append(SqlLiterals.LogicalOperatorAND)
                            LocalFilters.AppendFormat(ModMASTERSQL.FilterByString, ModProduct.Description, PROCNASA.Funciones.sqlEscape(.Description))
                        End If

                        If String.Compare(.Name, LocalComparer.Name, True) <> 0 Then
                            If LocalFilters.ToString.Trim <> String.Empty Then LocalFilters.Append(SqlLiterals.LogicalOperatorAND)
                            LocalFilters.AppendFormat(ModMASTERSQL.FilterByString, ModProduct.Name, PROCNASA.Funciones.sqlEscape(.Name))
                        End If

                        If .Price <> LocalComparer.Price Then
                            If LocalFilters.ToString.Trim <> String.Empty Then LocalFilters.Append(SqlLiterals.LogicalOperatorAND)
                            LocalFilters.AppendFormat(ModMASTERSQL.FilterByAddressNumber, ModProduct.Price, .Price)
                        End If

                        If .Tax <> LocalComparer.Tax Then
                            If LocalFilters.ToString.Trim <> String.Empty Then LocalFilters.Append(SqlLiterals.LogicalOperatorAND)
                            LocalFilters.AppendFormat(ModMASTERSQL.FilterByAddressNumber, ModProduct.Tax, .Tax)
                        End If

                        If String.Compare(.AccountNumber, LocalComparer.AccountNumber, True) <> 0 Then
                            If LocalFilters.ToString.Trim <> String.Empty Then LocalFilters.Append(SqlLiterals.LogicalOperatorAND)
                            LocalFilters.AppendFormat(ModMASTERSQL.FilterByString, ModProduct.AccountNumber, PROCNASA.Funciones.sqlEscape(.AccountNumber))
                        End If

                        If String.Compare(.BarCode, LocalComparer.BarCode, True) <> 0 Then
                            If LocalFilters.ToString.Trim <> String.Empty Then LocalFilters.Append(SqlLiterals.LogicalOperatorAND)
                            LocalFilters.AppendFormat(ModMASTERSQL.FilterByString, ModProduct.Barcode, PROCNASA.Funciones.sqlEscape(.BarCode))
                        End If

                        If String.Compare(.MeasureUnit, LocalComparer.MeasureUnit, True) <> 0 Then
                            If LocalFilters.ToString.Trim <> String.Empty Then LocalFilters.Append(SqlLiterals.LogicalOperatorAND)
                            LocalFilters.AppendFormat(ModMASTERSQL.FilterByString, ModProduct.MeasureUnit, PROCNASA.Funciones.sqlEscape(.MeasureUnit))
                        End If

                        If String.Compare(.FactorConversion, LocalComparer.FactorConversion, True) <> 0 Then
                            If LocalFilters.ToString.Trim <> String.Empty Then LocalFilters.Append(SqlLiterals.LogicalOperatorAND)
                            LocalFilters.AppendFormat(ModMASTERSQL.FilterByString, ModProduct.FactorConversion, PROCNASA.Funciones.sqlEscape(.FactorConversion))
                        End If

                        If String.Compare(.ClaveIngrediente, LocalComparer.ClaveIngrediente, True) <> 0 Then
                            If LocalFilters.ToString.Trim <> String.Empty Then LocalFilters.Append(SqlLiterals.LogicalOperatorAND)
                            LocalFilters.AppendFormat(ModMASTERSQL.FilterByString, ModProduct.ClaveIngrediente, PROCNASA.Funciones.sqlEscape(.ClaveIngrediente))
                        End If

                        If String.Compare(.RFCProveedor, LocalComparer.RFCProveedor, True) <> 0 Then
                            If LocalFilters.ToString.Trim <> String.Empty Then LocalFilters.Append(SqlLiterals.LogicalOperatorAND)
                            LocalFilters.AppendFormat(ModMASTERSQL.FilterByString, ModProduct.RFCProveedor, PROCNASA.Funciones.sqlEscape(.RFCProveedor))
                        End If

                        If String.Compare(.RazonSocialProveedor, LocalComparer.RazonSocialProveedor, True) <> 0 Then
                            If LocalFilters.ToString.Trim <> String.Empty Then LocalFilters.Append(SqlLiterals.LogicalOperatorAND)
                            LocalFilters.AppendFormat(ModMASTERSQL.FilterByString, ModProduct.RazonSocialProveedor, PROCNASA.Funciones.sqlEscape(.RazonSocialProveedor))
                        End If

                        If .PrecioMinimo <> LocalComparer.PrecioMinimo Then
                            If LocalFilters.ToString.Trim <> String.Empty Then LocalFilters.Append(SqlLiterals.LogicalOperatorAND)
                            LocalFilters.AppendFormat(ModMASTERSQL.FilterByAddressNumber, ModProduct.PrecioMinimo, .PrecioMinimo)
                        End If

                        If .PrecioMaximo <> LocalComparer.PrecioMaximo Then
                            If LocalFilters.ToString.Trim <> String.Empty Then LocalFilters.Append(SqlLiterals.LogicalOperatorAND)
                            LocalFilters.AppendFormat(ModMASTERSQL.FilterByAddressNumber, ModProduct.PrecioMaximo, .PrecioMaximo)
                        End If

                        If .IEPS <> LocalComparer.IEPS Then
                            If LocalFilters.ToString.Trim <> String.Empty Then LocalFilters.Append(SqlLiterals.LogicalOperatorAND)
                            LocalFilters.AppendFormat(ModMASTERSQL.FilterByAddressNumber, ModProduct.IEPS, .IEPS)
                        End If

                        If .AfectaExistencia <> LocalComparer.AfectaExistencia Then
                            If LocalFilters.ToString.Trim <> String.Empty Then LocalFilters.Append(SqlLiterals.LogicalOperatorAND)
                            LocalFilters.AppendFormat(ModMASTERSQL.FilterByString, ModProduct.AfectaExistencia, PROCNASA.Funciones.sqlEscape(.AfectaExistencia))
                        End If

                        If .ObjetoImpuesto <> LocalComparer.ObjetoImpuesto Then
                            If LocalFilters.ToString.Trim <> String.Empty Then LocalFilters.Append(SqlLiterals.LogicalOperatorAND)
                            LocalFilters.AppendFormat(ModMASTERSQL.FilterByString, ModProduct.ObjetoImpuesto, PROCNASA.Funciones.sqlEscape(.ObjetoImpuesto))
                        End If

                    End With

                    If LocalFilters.ToString.Trim <> String.Empty Then LocalFilters.Append(SqlLiterals.LogicalOperatorAND)
                    LocalFilters.Append(SqlLiterals.FilterByDummy)
                    Dim SqlQuery As String = String.Format(ModMasterSQL.SelectByFilters, LocalHeaderTableName, LocalFilters, ModMaster.Name)
                    ' The transaction's ExecuteDatable replaces SqlHelper.ExecuteDatatable, so a
                    ' Nothing Transaction fails with NullReferenceException here at the latest.
                    Dim dt As DataTable = Transaction.ExecuteDatable(SqlQuery)

                    If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
                        LocalProductList = New List(Of CLS_ProductInfo)

                        For Each dr As DataRow In dt.Rows
                            LocalProductList.Add(Me.GetEntityObject(dr))
                        Next
                    End If
                Else
                    Throw New Exception(ModProductStrings.ExceptionProductTableNameNotFoundFormated)
                End If
            End If

            ' Follows the same contract as the other overload: Nothing for a Nothing search object
            ' or when no rows match.
            Return LocalProductList

        End Function
        ''' <summary>
        ''' Obtiene la lista de Productos para ser mostrada como reporte.
        ''' </summary>
        ''' <returns>DataTable con la informacion del reporte</returns>
        Public Function GetReport() As DataTable
            Dim ReportDataTable As DataTable = Nothing
            ' These lookups pass Me.ConnectionString, as FindBy does. Only the product table
            ' name is checked; the category and currency names go into the joins as returned.
            Dim LocalProductTableName As String = Functions.GetHeaderTableName(ModProduct.TableName, Me.ConnectionString)
            Dim LocalCategoryTableName As String = Functions.GetHeaderTableName(ModCategory.TableName, Me.ConnectionString)
            Dim LocalCurrencyTableName As String = Functions.GetHeaderTableName(ModCurrency.TableName, Me.ConnectionString)

            If Not String.IsNullOrEmpty(LocalProductTableName) Then
                ' The SELECT fragment takes ModProduct.UnitPrice, ModMAESTRA.Name and
                ' ModProduct.Code as placeholders 0 to 2.
                Dim SqlQuery As String = String.Format(ModProductSQL.SelectProducto.Select, ModProduct.UnitPrice, ModMAESTRA.Name, ModProduct.Code)
                ' The category and currency table names are concatenated between the template
                ' fragments before String.Format runs, so they are inserted as literal text rather
                ' than as placeholders. The product table name, Name and Code then fill
                ' placeholders 0 to 2 of the combined text.
                SqlQuery += String.Format(ModProductSQL.SelectProducto.FromInnerJoin & LocalCategoryTableName &
                                          ModProductSQL.SelectProducto.InnerJoin & LocalCurrencyTableName &
                                          ModProductSQL.SelectProducto.Where,
                                          LocalProductTableName, ModMAESTRA.Name, ModProduct.Code)
                Dim dtProducts As DataTable = LORVAVEX.PROCNASA.DataAccess.SqlHelper.ExecuteDatatable(SqlQuery, Me.ConnectionString)

                ' An empty result is returned as Nothing rather than as an empty DataTable, so
                ' callers must check for Nothing.
                If dtProducts IsNot Nothing AndAlso dtProducts.Rows.Count > 0 Then
                    ReportDataTable = dtProducts
                End If
            Else
                Throw New Exception(ModProductStrings.ExceptionProductTableNameNotFoundFormated)
            End If

            Return ReportDataTable
        End Function

        ''' <summary>
        ''' Obtiene la lista de Productos para ser mostrada en los asistentes de búsqueda (DropDownList) de la aplicación.
        ''' </summary>
        ''' <returns>DataTable con la informacion del reporte</returns>
        Public Function GetSimpleHelpTable() As DataTable
            Dim ReportDataTable As DataTable = Nothing
            Dim LocalProductTableName As String = Functions.GetHeaderTableName(ModProduct.TableName, Me.ConnectionString)

            If Not String.IsNullOrEmpty(LocalProductTableName) Then
                ' The Code, Name and CategoryId column names fill placeholders 0 to 2, and the
                ' table name fills placeholder 3.
                Dim SqlQuery As String = String.Format(ModProductSQL.SelectSimpleHelp, ModProduct.Code, _
                                                                                        ModProduct.Name, _
                                                                                        ModProduct.CategoryId, _
                                                                                        LocalProductTableName)

                Dim dtProducts As DataTable = LORVAVEX.PROCNASA.DataAccess.SqlHelper.ExecuteDatatable(SqlQuery, Me.ConnectionString)

                ' Unlike GetReport, the DataTable is returned exactly as the helper produced it,
                ' even when it has zero rows.
                ReportDataTable = dtProducts
            Else
                ' Uses the generic MAESTROSERRORStrings message formatted with the logical table
                ' name instead of the ModProductStrings message used by the other methods.
                Throw New Exception(String.Format(MAESTROSERRORStrings.ExceptionbookTableNameNotFoundFormated, ModProduct.TableName))
            End If

            Return ReportDataTable
        End Function
        ''' <summary>
        ''' Obtiene los productos cuyas claves se encuentran en la lista de claves definida.
        ''' </summary>
        Function FindByCodes(CodeList As List(Of String)) As List(Of CLS_ProductInfo)
            ' Starts as an empty list and is returned even when CodeList is Nothing, so this
            ' method never returns Nothing, unlike FindBy.
            Dim LocalProductList As New List(Of CLS_ProductInfo)

            If CodeList IsNot Nothing Then
                Dim LocalHeaderTableName As String = Functions.GetHeaderTableName(ModProduct.TableName, Me.ConnectionString)

                If Not String.IsNullOrEmpty(LocalHeaderTableName) Then
                    Dim LocalComparer As New CLS_ProductInfo
                    Dim LocalFilters As New StringBuilder
                    Dim LocalCadenaCodes As String = String.Empty

                    ' Each code is escaped, wrapped with SearchString and joined to the others
                    ' with the OR literal; for {"A1", "B2"} the text is the wrapped A1, then OR,
                    ' then the wrapped B2.
                    For Each Code As String In CodeList
                        Code = String.Format(ModMASTERSQL.SearchString, PROCNASA.Funciones.sqlEscape(Code))
                        LocalCadenaCodes += If(String.IsNullOrEmpty(LocalCadenaCodes), Code, SqlLiterals.LogicalOperatorOR & Code)
                    Next

                    ' An empty CodeList leaves no code condition, so only the dummy condition
                    ' reaches the query.
                    If Not String.IsNullOrEmpty(LocalCadenaCodes) Then
                        LocalFilters.AppendFormat(ModMASTERSQL.FilterByListOfStringsInc, ModProduct.Code, LocalCadenaCodes)
                    End If

                    If LocalFilters.ToString.Trim <> String.Empty Then LocalFilters.Append(SqlLiterals.LogicalOperatorAND)
                    LocalFilters.Append(SqlLiterals.FilterByDummy)
                    ' Uses ModProductSQL.SelectByFilters rather than the ModMasterSQL template
                    ' that FindBy uses, with ModProduct.Code as placeholder 2.
                    Dim SqlQuery As String = String.Format(ModProductSQL.SelectByFilters, LocalHeaderTableName, LocalFilters, ModProduct.Code)
                    Dim dt As DataTable = LORVAVEX.PROCNASA.DataAccess.SqlHelper.ExecuteDatatable(SqlQuery, Me.ConnectionString)

                    If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
                        For Each dr As DataRow In dt.Rows
                            ' Only Code is filled on each result, and every other property keeps
                            ' its default. CStr on a DBNull code would throw InvalidCastException.
                            LocalProductList.Add(New CLS_ProductInfo With {.Code = CStr(dr(ModProduct.Code))})
                        Next
                    End If
                Else
                    ' Throws ExceptionProductTableNameNotFound, a different message constant from
                    ' the one the FindBy overloads throw.
                    Throw New Exception(ModProductStrings.ExceptionProductTableNameNotFound)
                End If
            End If

            Return LocalProductList

        End Function

        ''' <summary>
        ''' The parameter shadows the ConnectionString property, so Me.ConnectionString is never
        ''' consulted here. Returns True after the index statements run, and False, the Boolean
        ''' default, when the product table name cannot be resolved, because that branch has no
        ''' explicit Return.
        ''' </summary>
        Public Function CreateIndexProductosNUM_DOCAndClave(ByVal ConnectionString As String) As Boolean
            Try
                Dim oMaestra As New CLS_MAESTRA
                oMaestra.ConnectionString = ConnectionString

                ' The table name is looked up through oMaestra, which uses the ConnectionString
                ' argument.
                Dim NameTableProductos = oMaestra.GetHeaderTableName(ModProduct.TableName)
                Dim ProductosEntity As New CLS_ProductInfo
                If String.IsNullOrEmpty(NameTableProductos) = False Then


                    Dim sql As New System.Text.StringBuilder
                    ' Both statements are joined with line breaks and sent as one batch in a
                    ' single ExecuteNonQuery call. The first template takes only the table name;
                    ' the second also takes the id and code column names.
                    sql.AppendLine(String.Format(SqlCreateCodeIndex, NameTableProductos))
                    sql.AppendLine(String.Format(SqlCreateMaestraIdCodeIndex, NameTableProductos, ModMaster.Id.ToString, ModProduct.Code.ToString))
                    PROCNASA.DataAccess.SqlHelper.ExecuteNonQuery(sql.ToString, ConnectionString, 900)
                    Return True
                End If
            Catch ex As Exception
                ' Any failure, including one from the table lookup, is replaced by an exception
                ' carrying only the ExceptionAlTratarDeGuardar message for the product table, and
                ' the original message and stack trace are dropped.
                Throw New Exception(String.Format(ModCodigo_POSTGRESStrings.ExceptionAlTratarDeGuardar, ModProduct.TableName))
            End Try
        End Function

    End Class
End Namespace
