' Reads and writes client records of the eClient book and builds client search and report tables
' from them. Each call resolves the book's physical table name through CLS_MAESTRA, composes SQL
' text with String.Format and runs it through SqlHelper, SQLDisconectedSchema or a caller's
' transaction. Every lookup that returns client objects funnels rows through the DataRow overload
' of GetClient, while Insert, Update and UpdateObservacion turn properties into CLS_FieldValues
' lists for InsertinBook or UpdateinBook. ConnectionString is the only instance state and is used
' by every instance method except the FindBy overload that takes a transaction. Most failures are
' logged to the console and rethrown as a plain Exception carrying only the original message.
Imports System.Windows.Forms
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.EntityObjects.DefaultBooks
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.DataAccess
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.DataAccess.SQL
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.DefaultBooks
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.PROCNASA

Namespace eBOOK.DataLayer.DefaultBooks

    ''' <summary>
    ''' Holds no cached table names or open connections: each method resolves the table again and
    ''' runs its own statements, so an instance can be kept and reused, and a change to
    ''' ConnectionString takes effect on the next call.
    ''' </summary>
    Public Class CLS_ClientDAL

        ''' <summary>
        ''' Book name handed to GetHeaderTableName, InsertinBook and UpdateinBook and shown in the
        ''' not-found messages; as a Const it is implicitly shared, which is what lets the Shared
        ''' method cxc_ObtenClientesSinCuenta use it without an instance.
        ''' </summary>
        Public Const BookName As String = "eClient"

        ''' <summary>
        ''' Stays Nothing when the global configuration has no system connection string; callers in
        ''' that situation must assign it themselves before calling any instance method other than
        ''' the transactional FindBy.
        ''' </summary>
        Public Property ConnectionString As String

        Public Sub New()
            ' Both checks are needed: the global configuration object itself may be Nothing, and
            ' reading SystemConnectionString from it would then throw inside the constructor
            ' instead of simply leaving the property unset.
            If LORVAVEX.PROCNASA.GLOBAL.CONFIG IsNot Nothing AndAlso Not String.IsNullOrEmpty(LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString) Then
                ConnectionString = LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString
            End If
        End Sub


        ''' <summary>
        ''' Looks up one client by its ID column and maps the first row returned. A missing row
        ''' becomes an exception, while a missing template only shows a message box and returns
        ''' Nothing, so callers must handle both outcomes. For Id = 42 the statement reads SELECT *
        ''' FROM &lt;header table&gt; WHERE ID = 42; the Long is formatted as plain digits, so no
        ''' quoting is involved.
        ''' </summary>
        Public Function GetClient(ByVal Id As Long) As CLS_ClientInfo
            Dim ClientInfo As CLS_ClientInfo = Nothing
            Try
                ' A fresh CLS_MAESTRA is given this instance's connection string so the template
                ' lookup goes to the same database as the query that follows.
                Dim HeaderTableName As String = New CLS_MAESTRA() With {.ConnectionString = ConnectionString}.GetHeaderTableName(BookName)
                If Not String.IsNullOrEmpty(HeaderTableName) Then
                    Dim Table As Data.DataTable = SqlHelper.ExecuteDatatable(String.Format("SELECT * FROM {0} WHERE ID = {1}", HeaderTableName, Id), ConnectionString)
                    ' The Nothing check covers a helper that returns no table at all; only Rows(0)
                    ' is used, so if several rows shared the same ID the rest would be ignored.
                    If Table IsNot Nothing AndAlso Table.Rows.Count > 0 Then
                        ClientInfo = GetClient(Table.Rows(0))
                    Else
                        ' Thrown inside the Try, so it is caught below and reaches the caller
                        ' wrapped: the message becomes the generic error prefix followed by this
                        ' text.
                        Throw New Exception("No se encontro el Cliente.")
                    End If
                Else
                    ' A dialog is raised from the data layer and no exception follows; ClientInfo
                    ' is still Nothing at the Return, and this branch is the only way this method
                    ' returns Nothing.
                    MessageBox.Show(String.Format("No se encontró la plantilla {0}.", BookName))
                End If
            Catch ex As Exception
                ' The new Exception keeps only the message text; the original exception is not
                ' attached as InnerException, so its type and stack trace do not reach callers.
                Dim msg As String = String.Format("Ocurrio un error al obtener un Cliente. Error:{0}", ex.Message)
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try
            Return ClientInfo
        End Function


        ''' <summary>
        ''' Returns every client row, including inactive ones, ordered by ID from highest to lowest.
        ''' Unlike the single-record lookups it never rethrows: failures are only written to the
        ''' console and the list, possibly empty or partly filled, is returned anyway, so an empty
        ''' result does not prove the table is empty.
        ''' </summary>
        Public Function GetClients() As List(Of CLS_ClientInfo)
            Dim Clients As New List(Of CLS_ClientInfo)
            Try
                Dim HeaderTableName As String = New CLS_MAESTRA() With {.ConnectionString = ConnectionString}.GetHeaderTableName(BookName)
                If Not String.IsNullOrEmpty(HeaderTableName) Then
                    Dim Table As Data.DataTable = SqlHelper.ExecuteDatatable(String.Format("SELECT * FROM {0} ORDER BY ID DESC", HeaderTableName), ConnectionString)
                    If Table IsNot Nothing AndAlso Table.Rows.Count > 0 Then
                        ' Each row goes through GetClient(Row); if one row fails to map, the
                        ' exception leaves the loop and is caught below, so the list keeps only
                        ' the rows mapped before it.
                        For Each Row As Data.DataRow In Table.Rows
                            Clients.Add(GetClient(Row))
                        Next
                    End If
                Else
                    MessageBox.Show(String.Format("No se encontró la plantilla {0}.", BookName))
                End If
            Catch ex As Exception
                Console.WriteLine(String.Format("Ocurrio un error al obtener los Clientes. Error:{0}", ex.Message))
            End Try
            Return Clients
        End Function

        ''' <summary>
        ''' Finds a client by RFC, comparing against the column after trimming and upper-casing it.
        ''' The argument only goes through sqlEscape, not Trim or ToUpper, so passing it already
        ''' trimmed and in upper case is what makes the match independent of the column's collation;
        ''' a stored ' abc1 ' then matches the argument 'ABC1'. Not found throws, and a missing
        ''' template returns Nothing after a message box.
        ''' </summary>
        Public Function GetClient(ByVal RFC As String) As CLS_ClientInfo
            Dim ClientInfo As CLS_ClientInfo = Nothing
            Try
                Dim HeaderTableName As String = New CLS_MAESTRA() With {.ConnectionString = ConnectionString}.GetHeaderTableName(BookName)
                If Not String.IsNullOrEmpty(HeaderTableName) Then
                    ' The ModEnums.eCliente members are formatted straight into the SQL text as
                    ' column names, the same members the DataRow mapper uses as column indexes, so
                    ' a change to one of them moves both the query and the mapping.
                    Dim Table As Data.DataTable = SqlHelper.ExecuteDatatable(String.Format("SELECT * FROM {0} WHERE UPPER(RTRIM(LTRIM({1}))) = '{2}'", HeaderTableName, ModEnums.eCliente.RFC, ModFunciones.sqlEscape(RFC)), ConnectionString)
                    If Table IsNot Nothing AndAlso Table.Rows.Count > 0 Then
                        ClientInfo = GetClient(Table.Rows(0))
                    Else
                        Throw New Exception("No se encontro el Cliente.")
                    End If
                Else
                    MessageBox.Show(String.Format("No se encontró la plantilla {0}.", BookName))
                End If
            Catch ex As Exception
                Dim msg As String = String.Format("Ocurrio un error al obtener un Cliente. Error:{0}", ex.Message)
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try
            Return ClientInfo
        End Function

        ''' <summary>
        ''' Converts one header-table row into a CLS_ClientInfo and is the single mapper behind
        ''' every object lookup here. Every column it indexes must be present in the row, otherwise
        ''' the DataRow indexer throws; the callers therefore select all columns. Text columns are
        ''' read through ToString.Trim, which turns DBNull into an empty string, while the others
        ''' are guarded by IsDBNull so a null leaves the property at the value a new CLS_ClientInfo
        ''' starts with.
        ''' </summary>
        Public Function GetClient(ByVal Row As Data.DataRow) As CLS_ClientInfo
            Dim ClientInfo As CLS_ClientInfo = Nothing
            Try
                If Row IsNot Nothing Then
                    Dim oInfo As New CLS_ClientInfo
                    With oInfo
                        ' Leading and trailing spaces stored in these columns are stripped here,
                        ' so an object loaded and then saved through Update writes the trimmed
                        ' values back.
                        .Calle = Row(ModEnums.eCliente.Calle).ToString.Trim
                        .Clave = Row(ModEnums.eCliente.Clave).ToString.Trim

                        ' Non-text values are assigned as the raw column object and converted,
                        ' where the property type requires it, by Visual Basic's implicit
                        ' conversion; a value that cannot convert throws and is reported through
                        ' the Catch at the end.
                        If Not IsDBNull(Row(ModEnums.eCliente.CodigoPostal)) Then
                            .CodigoPostal = Row(ModEnums.eCliente.CodigoPostal)
                        End If
                        .Colonia = Row(ModEnums.eCliente.Colonia).ToString.Trim
                        If Not IsDBNull(Row(ModEnums.eCliente.ComercialId)) Then
                            .CoreBusinessId = Row(ModEnums.eCliente.ComercialId)
                        End If

                        .Email = Row(ModEnums.eCliente.Email).ToString.Trim
                        .Estado = Row(ModEnums.eCliente.Estado).ToString.Trim
                        If Not IsDBNull(Row(ModEnums.eCliente.EjecutivoId)) Then
                            .ExecutiveId = Row(ModEnums.eCliente.EjecutivoId)
                        End If
                        If Not IsDBNull(Row(ModEnums.eCliente.EmpresaPadre)) Then
                            .EmpresaPadre = Row(ModEnums.eCliente.EmpresaPadre)
                        End If
                        ' Id is guarded like the other numeric columns, so a DBNull Id leaves the
                        ' default; FindBy skips such rows before they reach this mapper, but
                        ' GetClient and GetClients do not.
                        If Not IsDBNull(Row(ModEnums.eCliente.Id)) Then
                            .Id = Row(ModEnums.eCliente.Id)
                        End If
                        If Not IsDBNull(Row(ModEnums.eCliente.IdEstado)) Then
                            .IdEstado = Row(ModEnums.eCliente.IdEstado)
                        End If
                        ' Only a value equal to 1 sets IsActive; 0, 2 or DBNull all leave it as a
                        ' new CLS_ClientInfo has it. Insert and Update write the flag back as 1 or
                        ' 0.
                        If Not IsDBNull(Row(ModEnums.eCliente.IsActive)) AndAlso Row(ModEnums.eCliente.IsActive) = 1 Then
                            .IsActive = True
                        End If
                        .Localidad = Row(ModEnums.eCliente.Localidad).ToString.Trim
                        If Not IsDBNull(Row(ModEnums.eCliente.MarketSegmentId)) Then
                            .MarketSegmentId = Row(ModEnums.eCliente.MarketSegmentId)
                        End If
                        .Municipio = Row(ModEnums.eCliente.Municipio).ToString.Trim
                        .NoExterior = Row(ModEnums.eCliente.NoExterior).ToString.Trim
                        .NoInterior = Row(ModEnums.eCliente.NoInterior).ToString.Trim
                        .NombreComercial = Row(ModEnums.eCliente.NombreComercial).ToString.Trim
                        .Pais = Row(ModEnums.eCliente.Pais).ToString.Trim
                        .RazonSocial = Row(ModEnums.eCliente.RazonSocial).ToString.Trim
                        .Referencia = Row(ModEnums.eCliente.Referencia).ToString.Trim
                        .RFC = Row(ModEnums.eCliente.RFC).ToString.Trim
                        If Not IsDBNull(Row(ModEnums.eCliente.RFCType)) Then
                            .RFCType = Row(ModEnums.eCliente.RFCType)
                        End If
                        If Not IsDBNull(Row(ModEnums.eCliente.Status)) Then
                            .StatusId = Row(ModEnums.eCliente.Status)
                        End If
                        .Web = Row(ModEnums.eCliente.Web).ToString.Trim
                        ' Unlike the plain ToString.Trim columns, a DBNull here leaves
                        ' Observaciones at its default instead of an empty string.
                        If Not IsDBNull(Row(ModEnums.eCliente.Observaciones)) Then
                            .Observaciones = Row(ModEnums.eCliente.Observaciones).ToString.Trim
                        End If
                        ' Both DBNull and a value that is blank after trimming are skipped, so a
                        ' stored '   ' leaves DiasCredito at its default rather than being passed
                        ' to the conversion.
                        If Not IsDBNull(Row(ModEnums.eCliente.DiasCredito)) AndAlso Not String.IsNullOrEmpty(Row(ModEnums.eCliente.DiasCredito).ToString.Trim) Then
                            .DiasCredito = Row(ModEnums.eCliente.DiasCredito)
                        End If
                        If Not IsDBNull(Row(ModEnums.eCliente.Telefono)) Then
                            .Telefono = Row(ModEnums.eCliente.Telefono)
                        End If

                        If Not IsDBNull(Row(ModEnums.eCliente.FaxGral)) Then
                            .Fax = Row(ModEnums.eCliente.FaxGral)
                        End If

                        If Not IsDBNull(Row(ModEnums.eCliente.PaisId)) Then
                            .IdPais = Row(ModEnums.eCliente.PaisId)
                        End If
                        If Not IsDBNull(Row(ModEnums.eCliente.Telefono2)) Then
                            .Telefono2 = Row(ModEnums.eCliente.Telefono2)
                        End If
                        If Not IsDBNull(Row(ModEnums.eCliente.ControInterno)) Then
                            .ControlInterno = Row(ModEnums.eCliente.ControInterno)
                        End If

                        If Not IsDBNull(Row(ModEnums.eCliente.DescripcionDepartamento)) Then
                            .DescDepartamento = Row(ModEnums.eCliente.DescripcionDepartamento)
                        End If

                        If Not IsDBNull(Row(ModEnums.eCliente.Departamento)) Then
                            .Departamento = Row(ModEnums.eCliente.Departamento)
                        End If

                        If Not IsDBNull(Row(ModEnums.eCliente.DescripcionDeCuentaContable)) Then
                            .DescCtaContable = Row(ModEnums.eCliente.DescripcionDeCuentaContable)
                        End If

                        ' Column and property names diverge in this block (CLAVE_CLTE_EN_UNL to
                        ' ClaveCliente, CLAVE_PROV_EN_UNL to ClaveProveedor, CuentaContable to
                        ' CveCtaContable); Insert and Update use the same pairs, so a rename has
                        ' to follow all three lists.
                        If Not IsDBNull(Row(ModEnums.eCliente.CLAVE_CLTE_EN_UNL)) Then
                            .ClaveCliente = Row(ModEnums.eCliente.CLAVE_CLTE_EN_UNL)
                        End If
                        If Not IsDBNull(Row(ModEnums.eCliente.CLAVE_PROV_EN_UNL)) Then
                            .ClaveProveedor = Row(ModEnums.eCliente.CLAVE_PROV_EN_UNL)
                        End If

                        If Not IsDBNull(Row(ModEnums.eCliente.CuentaContable)) Then
                            .CveCtaContable = Row(ModEnums.eCliente.CuentaContable)
                        End If

                        If Not IsDBNull(Row(ModEnums.eCliente.FORMA_PAGO)) Then
                            .cxpFormaPago = Row(ModEnums.eCliente.FORMA_PAGO)
                        End If

                        'INFORMACIÓN BANCARIA
                        If Not IsDBNull(Row(ModEnums.eCliente.CUENTA_DEST_SAT)) Then
                            .CtaDestSAT = Row(ModEnums.eCliente.CUENTA_DEST_SAT)
                        End If
                        If Not IsDBNull(Row(ModEnums.eCliente.BANCO_DEST_NAL_SAT)) Then
                            .BancoDestNalSAT = Row(ModEnums.eCliente.BANCO_DEST_NAL_SAT)
                        End If
                        If Not IsDBNull(Row(ModEnums.eCliente.BANCO_DEST_EXT_SAT)) Then
                            .BancoDestExtranjeroSAT = Row(ModEnums.eCliente.BANCO_DEST_EXT_SAT)
                        End If
                        ' NumCtaPago is read with ToString.Trim instead of an IsDBNull guard, so
                        ' it becomes an empty string when the column is DBNull, unlike the
                        ' neighbouring bank fields.
                        .NumCtaPago = Row(ModEnums.eCliente.NUM_CTA_PAGO).ToString.Trim

                        If Not IsDBNull(Row(ModEnums.eCliente.VALIDA_CTA_CONTA)) Then
                            .ValidaCtaContable = Row(ModEnums.eCliente.VALIDA_CTA_CONTA)
                        End If
                        If Not IsDBNull(Row(ModEnums.eCliente.Grupo)) Then
                            .Grupo = Row(ModEnums.eCliente.Grupo)
                        End If
                        If Not IsDBNull(Row(ModEnums.eCliente.CveFlujoPagosClientes)) Then
                            .CveFlujoPagosClientes = Row(ModEnums.eCliente.CveFlujoPagosClientes)
                        End If
                        If Not IsDBNull(Row(ModEnums.eCliente.CveFlujoPagosProv)) Then
                            .CveFlujoPagosProv = Row(ModEnums.eCliente.CveFlujoPagosProv)
                        End If
                        If Not IsDBNull(Row(ModEnums.eCliente.ValInterna)) Then
                            .ValInterna = Row(ModEnums.eCliente.ValInterna)
                        End If
                        If Not IsDBNull(Row(ModEnums.eCliente.CveEjecutivo)) Then
                            .CveEjecutivo = Row(ModEnums.eCliente.CveEjecutivo)
                        End If
                        If Not IsDBNull(Row(ModEnums.eCliente.RegimenFiscalReceptor)) Then
                            .RegimenFiscalReceptor = Row(ModEnums.eCliente.RegimenFiscalReceptor)
                        End If
                    End With
                    ' The object is assigned only after every column has mapped, so a failure
                    ' partway through never returns a half-filled client.
                    ClientInfo = oInfo
                Else
                    ' A Nothing row is turned into an exception that the Catch wraps at once, so
                    ' the caller sees the generic prefix followed by this text.
                    Throw New Exception("El registro esta vacio.")
                End If
            Catch ex As Exception
                Dim msg As String = String.Format("Ocurrio un error al obtener los datos de un Cliente. Error:{0}.", ex.Message)
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try
            Return ClientInfo
        End Function

        ''' <summary>
        ''' Writes a new client by listing every mapped property with its column and a
        ''' ModEnums.FieldType tag, then handing the list to InsertinBook along with the book name
        ''' rather than a resolved table name. Id is not in the list, so any Id set on the object is
        ''' not sent; whatever InsertinBook returns is returned unchanged. A Nothing client or a
        ''' failing insert surfaces as a wrapped exception.
        ''' </summary>
        Public Function Insert(ByVal Client As CLS_ClientInfo) As Integer
            Dim ClientId As Integer
            Try
                If Client IsNot Nothing Then
                    Dim FieldsList As New List(Of LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.CLS_FieldValues)
                    With Client
                        ' The column/property pairs and their tags must stay in step with Update
                        ' and with the DataRow mapper; a column missing from this list is read by
                        ' GetClient but never written by this method.
                        FieldsList.Add(New Common.DataLayer.CLS_FieldValues(ModEnums.eCliente.Calle, .Calle, ModEnums.FieldType.Texto))
                        FieldsList.Add(New Common.DataLayer.CLS_FieldValues(ModEnums.eCliente.Clave, .Clave, ModEnums.FieldType.Texto))
                        FieldsList.Add(New Common.DataLayer.CLS_FieldValues(ModEnums.eCliente.CodigoPostal, .CodigoPostal, ModEnums.FieldType.Numero))
                        FieldsList.Add(New Common.DataLayer.CLS_FieldValues(ModEnums.eCliente.Colonia, .Colonia, ModEnums.FieldType.Texto))
                        FieldsList.Add(New Common.DataLayer.CLS_FieldValues(ModEnums.eCliente.ComercialId, .CoreBusinessId, ModEnums.FieldType.Numero))
                        FieldsList.Add(New Common.DataLayer.CLS_FieldValues(ModEnums.eCliente.Email, .Email, ModEnums.FieldType.Texto))
                        FieldsList.Add(New Common.DataLayer.CLS_FieldValues(ModEnums.eCliente.Estado, .Estado, ModEnums.FieldType.Texto))
                        FieldsList.Add(New Common.DataLayer.CLS_FieldValues(ModEnums.eCliente.EjecutivoId, .ExecutiveId, ModEnums.FieldType.Numero))
                        FieldsList.Add(New Common.DataLayer.CLS_FieldValues(ModEnums.eCliente.EmpresaPadre, .EmpresaPadre, ModEnums.FieldType.Numero))
                        ' IsActive is stored as 1 or 0, the form the mapper tests for when reading
                        ' it back. IIf returns Object and evaluates both branches, which does no
                        ' harm here because both are constants.
                        FieldsList.Add(New Common.DataLayer.CLS_FieldValues(ModEnums.eCliente.IsActive, IIf(.IsActive = True, 1, 0), ModEnums.FieldType.Numero))
                        FieldsList.Add(New Common.DataLayer.CLS_FieldValues(ModEnums.eCliente.Localidad, .Localidad, ModEnums.FieldType.Texto))
                        FieldsList.Add(New Common.DataLayer.CLS_FieldValues(ModEnums.eCliente.MarketSegmentId, .MarketSegmentId, ModEnums.FieldType.Numero))
                        FieldsList.Add(New Common.DataLayer.CLS_FieldValues(ModEnums.eCliente.Municipio, .Municipio, ModEnums.FieldType.Texto))
                        FieldsList.Add(New Common.DataLayer.CLS_FieldValues(ModEnums.eCliente.NoExterior, .NoExterior, ModEnums.FieldType.Texto))
                        FieldsList.Add(New Common.DataLayer.CLS_FieldValues(ModEnums.eCliente.NoInterior, .NoInterior, ModEnums.FieldType.Texto))
                        FieldsList.Add(New Common.DataLayer.CLS_FieldValues(ModEnums.eCliente.NombreComercial, .NombreComercial, ModEnums.FieldType.Texto))
                        FieldsList.Add(New Common.DataLayer.CLS_FieldValues(ModEnums.eCliente.Pais, .Pais, ModEnums.FieldType.Texto))
                        FieldsList.Add(New Common.DataLayer.CLS_FieldValues(ModEnums.eCliente.RazonSocial, .RazonSocial, ModEnums.FieldType.Texto))
                        FieldsList.Add(New Common.DataLayer.CLS_FieldValues(ModEnums.eCliente.Referencia, .Referencia, ModEnums.FieldType.Texto))
                        FieldsList.Add(New Common.DataLayer.CLS_FieldValues(ModEnums.eCliente.RFC, .RFC, ModEnums.FieldType.Texto))
                        FieldsList.Add(New Common.DataLayer.CLS_FieldValues(ModEnums.eCliente.RFCType, .RFCType, ModEnums.FieldType.Numero))
                        FieldsList.Add(New Common.DataLayer.CLS_FieldValues(ModEnums.eCliente.Status, .StatusId, ModEnums.FieldType.Numero))
                        FieldsList.Add(New Common.DataLayer.CLS_FieldValues(ModEnums.eCliente.Web, .Web, ModEnums.FieldType.Texto))
                        FieldsList.Add(New Common.DataLayer.CLS_FieldValues(ModEnums.eCliente.Observaciones, .Observaciones, ModEnums.FieldType.Texto))
                        FieldsList.Add(New Common.DataLayer.CLS_FieldValues(ModEnums.eCliente.IdEstado, .IdEstado, ModEnums.FieldType.Numero))
                        FieldsList.Add(New Common.DataLayer.CLS_FieldValues(ModEnums.eCliente.DiasCredito, .DiasCredito, ModEnums.FieldType.Numero))
                        FieldsList.Add(New Common.DataLayer.CLS_FieldValues(ModEnums.eCliente.Telefono, .Telefono, ModEnums.FieldType.Texto))
                        FieldsList.Add(New Common.DataLayer.CLS_FieldValues(ModEnums.eCliente.FaxGral, .Fax, ModEnums.FieldType.Texto))
                        FieldsList.Add(New Common.DataLayer.CLS_FieldValues(ModEnums.eCliente.PaisId, .IdPais, ModEnums.FieldType.Numero))
                        FieldsList.Add(New Common.DataLayer.CLS_FieldValues(ModEnums.eCliente.Telefono2, .Telefono2, ModEnums.FieldType.Texto))
                        ' Besides Texto and Numero, some columns carry the Clave or SiNo tag; the
                        ' tag travels with the value inside CLS_FieldValues, so changing it
                        ' changes what InsertinBook receives for that column.
                        FieldsList.Add(New Common.DataLayer.CLS_FieldValues(ModEnums.eCliente.ControInterno, .ControlInterno, ModEnums.FieldType.Clave))
                        FieldsList.Add(New Common.DataLayer.CLS_FieldValues(ModEnums.eCliente.DescripcionDepartamento, .DescDepartamento, ModEnums.FieldType.Texto))
                        FieldsList.Add(New Common.DataLayer.CLS_FieldValues(ModEnums.eCliente.Departamento, .Departamento, ModEnums.FieldType.Texto))
                        FieldsList.Add(New Common.DataLayer.CLS_FieldValues(ModEnums.eCliente.DescripcionDeCuentaContable, .DescCtaContable, ModEnums.FieldType.Texto))
                        FieldsList.Add(New Common.DataLayer.CLS_FieldValues(ModEnums.eCliente.CLAVE_CLTE_EN_UNL, .ClaveCliente, ModEnums.FieldType.Texto))
                        FieldsList.Add(New Common.DataLayer.CLS_FieldValues(ModEnums.eCliente.CLAVE_PROV_EN_UNL, .ClaveProveedor, ModEnums.FieldType.Texto))
                        FieldsList.Add(New Common.DataLayer.CLS_FieldValues(ModEnums.eCliente.CuentaContable, .CveCtaContable, ModEnums.FieldType.Clave))
                        FieldsList.Add(New Common.DataLayer.CLS_FieldValues(ModEnums.eCliente.FORMA_PAGO, .cxpFormaPago, ModEnums.FieldType.Clave))
                        'Datos del SAT
                        FieldsList.Add(New Common.DataLayer.CLS_FieldValues(ModEnums.eCliente.CUENTA_DEST_SAT, .CtaDestSAT, ModEnums.FieldType.Texto))
                        FieldsList.Add(New Common.DataLayer.CLS_FieldValues(ModEnums.eCliente.BANCO_DEST_NAL_SAT, .BancoDestNalSAT, ModEnums.FieldType.Texto))
                        FieldsList.Add(New Common.DataLayer.CLS_FieldValues(ModEnums.eCliente.BANCO_DEST_EXT_SAT, .BancoDestExtranjeroSAT, ModEnums.FieldType.Texto))
                        FieldsList.Add(New Common.DataLayer.CLS_FieldValues(ModEnums.eCliente.NUM_CTA_PAGO, .NumCtaPago, ModEnums.FieldType.Clave))
                        FieldsList.Add(New Common.DataLayer.CLS_FieldValues(ModEnums.eCliente.VALIDA_CTA_CONTA, .ValidaCtaContable, ModEnums.FieldType.SiNo))
                        FieldsList.Add(New Common.DataLayer.CLS_FieldValues(ModEnums.eCliente.Grupo, .Grupo, ModEnums.FieldType.Texto))
                        FieldsList.Add(New Common.DataLayer.CLS_FieldValues(ModEnums.eCliente.CveFlujoPagosClientes, .CveFlujoPagosClientes, ModEnums.FieldType.SiNo))
                        FieldsList.Add(New Common.DataLayer.CLS_FieldValues(ModEnums.eCliente.CveFlujoPagosProv, .CveFlujoPagosProv, ModEnums.FieldType.SiNo))
                        FieldsList.Add(New Common.DataLayer.CLS_FieldValues(ModEnums.eCliente.ValInterna, .ValInterna, ModEnums.FieldType.Texto))
                        FieldsList.Add(New Common.DataLayer.CLS_FieldValues(ModEnums.eCliente.CveEjecutivo, .CveEjecutivo, ModEnums.FieldType.Texto))
                        FieldsList.Add(New Common.DataLayer.CLS_FieldValues(ModEnums.eCliente.RegimenFiscalReceptor, .RegimenFiscalReceptor, ModEnums.FieldType.Texto))
                    End With
                    ' The same Nothing argument is passed in Update and UpdateObservacion; the
                    ' connection string is handed over explicitly, so the write goes to the same
                    ' database this instance reads.
                    ClientId = InsertinBook(BookName, FieldsList, Nothing, ConnectionString)
                Else
                    Throw New Exception("El Cliente esta vacio.")
                End If
            Catch ex As Exception
                Dim msg As String = String.Format("Ocurrio un error al crear un Cliente. Error:{0}", ex.Message)
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try
            Return ClientId
        End Function

        ''' <summary>
        ''' Rewrites an existing client identified by its Id. The list carries Id first and then
        ''' every other mapped property, not only the changed ones, so an object that was not loaded
        ''' through GetClient sends its defaults for every field it never set. The Id is also passed
        ''' separately to UpdateinBook, whose return value is handed back unchanged.
        ''' </summary>
        Public Function Update(ByVal Client As CLS_ClientInfo) As Integer
            Dim ClientId As Integer
            Try
                If Client IsNot Nothing Then
                    ' The outer With supplies .Id to the UpdateinBook call after the inner With
                    ' has ended; both blocks refer to the same Client object.
                    With Client
                        Dim FieldsList As New List(Of LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.CLS_FieldValues)
                        With Client
                            ' Id appears in this list but not in Insert's list, which otherwise
                            ' holds the same pairs in the same order.
                            FieldsList.Add(New Common.DataLayer.CLS_FieldValues(ModEnums.eCliente.Id, .Id, ModEnums.FieldType.Numero))
                            FieldsList.Add(New Common.DataLayer.CLS_FieldValues(ModEnums.eCliente.Calle, .Calle, ModEnums.FieldType.Texto))
                            FieldsList.Add(New Common.DataLayer.CLS_FieldValues(ModEnums.eCliente.Clave, .Clave, ModEnums.FieldType.Texto))
                            FieldsList.Add(New Common.DataLayer.CLS_FieldValues(ModEnums.eCliente.CodigoPostal, .CodigoPostal, ModEnums.FieldType.Numero))
                            FieldsList.Add(New Common.DataLayer.CLS_FieldValues(ModEnums.eCliente.Colonia, .Colonia, ModEnums.FieldType.Texto))
                            FieldsList.Add(New Common.DataLayer.CLS_FieldValues(ModEnums.eCliente.ComercialId, .CoreBusinessId, ModEnums.FieldType.Numero))
                            FieldsList.Add(New Common.DataLayer.CLS_FieldValues(ModEnums.eCliente.Email, .Email, ModEnums.FieldType.Texto))
                            FieldsList.Add(New Common.DataLayer.CLS_FieldValues(ModEnums.eCliente.Estado, .Estado, ModEnums.FieldType.Texto))
                            FieldsList.Add(New Common.DataLayer.CLS_FieldValues(ModEnums.eCliente.EjecutivoId, .ExecutiveId, ModEnums.FieldType.Numero))
                            FieldsList.Add(New Common.DataLayer.CLS_FieldValues(ModEnums.eCliente.EmpresaPadre, .EmpresaPadre, ModEnums.FieldType.Numero))
                            FieldsList.Add(New Common.DataLayer.CLS_FieldValues(ModEnums.eCliente.IsActive, IIf(.IsActive = True, 1, 0), ModEnums.FieldType.Numero))
                            FieldsList.Add(New Common.DataLayer.CLS_FieldValues(ModEnums.eCliente.Localidad, .Localidad, ModEnums.FieldType.Texto))
                            FieldsList.Add(New Common.DataLayer.CLS_FieldValues(ModEnums.eCliente.MarketSegmentId, .MarketSegmentId, ModEnums.FieldType.Numero))
                            FieldsList.Add(New Common.DataLayer.CLS_FieldValues(ModEnums.eCliente.Municipio, .Municipio, ModEnums.FieldType.Texto))
                            FieldsList.Add(New Common.DataLayer.CLS_FieldValues(ModEnums.eCliente.NoExterior, .NoExterior, ModEnums.FieldType.Texto))
                            FieldsList.Add(New Common.DataLayer.CLS_FieldValues(ModEnums.eCliente.NoInterior, .NoInterior, ModEnums.FieldType.Texto))
                            FieldsList.Add(New Common.DataLayer.CLS_FieldValues(ModEnums.eCliente.NombreComercial, .NombreComercial, ModEnums.FieldType.Texto))
                            FieldsList.Add(New Common.DataLayer.CLS_FieldValues(ModEnums.eCliente.Pais, .Pais, ModEnums.FieldType.Texto))
                            FieldsList.Add(New Common.DataLayer.CLS_FieldValues(ModEnums.eCliente.RazonSocial, .RazonSocial, ModEnums.FieldType.Texto))
                            FieldsList.Add(New Common.DataLayer.CLS_FieldValues(ModEnums.eCliente.Referencia, .Referencia, ModEnums.FieldType.Texto))
                            FieldsList.Add(New Common.DataLayer.CLS_FieldValues(ModEnums.eCliente.RFC, .RFC, ModEnums.FieldType.Texto))
                            FieldsList.Add(New Common.DataLayer.CLS_FieldValues(ModEnums.eCliente.RFCType, .RFCType, ModEnums.FieldType.Numero))
                            FieldsList.Add(New Common.DataLayer.CLS_FieldValues(ModEnums.eCliente.Status, .StatusId, ModEnums.FieldType.Numero))
                            FieldsList.Add(New Common.DataLayer.CLS_FieldValues(ModEnums.eCliente.Web, .Web, ModEnums.FieldType.Texto))
                            FieldsList.Add(New Common.DataLayer.CLS_FieldValues(ModEnums.eCliente.Observaciones, .Observaciones, ModEnums.FieldType.Texto))
                            FieldsList.Add(New Common.DataLayer.CLS_FieldValues(ModEnums.eCliente.IdEstado, .IdEstado, ModEnums.FieldType.Numero))
                            FieldsList.Add(New Common.DataLayer.CLS_FieldValues(ModEnums.eCliente.DiasCredito, .DiasCredito, ModEnums.FieldType.Numero))
                            FieldsList.Add(New Common.DataLayer.CLS_FieldValues(ModEnums.eCliente.Telefono, .Telefono, ModEnums.FieldType.Texto))
                            FieldsList.Add(New Common.DataLayer.CLS_FieldValues(ModEnums.eCliente.FaxGral, .Fax, ModEnums.FieldType.Texto))
                            FieldsList.Add(New Common.DataLayer.CLS_FieldValues(ModEnums.eCliente.PaisId, .IdPais, ModEnums.FieldType.Numero))
                            FieldsList.Add(New Common.DataLayer.CLS_FieldValues(ModEnums.eCliente.Telefono2, .Telefono2, ModEnums.FieldType.Texto))
                            FieldsList.Add(New Common.DataLayer.CLS_FieldValues(ModEnums.eCliente.ControInterno, .ControlInterno, ModEnums.FieldType.Clave))
                            FieldsList.Add(New Common.DataLayer.CLS_FieldValues(ModEnums.eCliente.DescripcionDepartamento, .DescDepartamento, ModEnums.FieldType.Texto))
                            FieldsList.Add(New Common.DataLayer.CLS_FieldValues(ModEnums.eCliente.Departamento, .Departamento, ModEnums.FieldType.Texto))
                            FieldsList.Add(New Common.DataLayer.CLS_FieldValues(ModEnums.eCliente.DescripcionDeCuentaContable, .DescCtaContable, ModEnums.FieldType.Texto))
                            FieldsList.Add(New Common.DataLayer.CLS_FieldValues(ModEnums.eCliente.CLAVE_CLTE_EN_UNL, .ClaveCliente, ModEnums.FieldType.Texto))
                            FieldsList.Add(New Common.DataLayer.CLS_FieldValues(ModEnums.eCliente.CLAVE_PROV_EN_UNL, .ClaveProveedor, ModEnums.FieldType.Texto))
                            FieldsList.Add(New Common.DataLayer.CLS_FieldValues(ModEnums.eCliente.CuentaContable, .CveCtaContable, ModEnums.FieldType.Clave))
                            FieldsList.Add(New Common.DataLayer.CLS_FieldValues(ModEnums.eCliente.FORMA_PAGO, .cxpFormaPago, ModEnums.FieldType.Clave))
                            'Datos del SAT
                            FieldsList.Add(New Common.DataLayer.CLS_FieldValues(ModEnums.eCliente.CUENTA_DEST_SAT, .CtaDestSAT, ModEnums.FieldType.Texto))
                            FieldsList.Add(New Common.DataLayer.CLS_FieldValues(ModEnums.eCliente.BANCO_DEST_NAL_SAT, .BancoDestNalSAT, ModEnums.FieldType.Texto))
                            FieldsList.Add(New Common.DataLayer.CLS_FieldValues(ModEnums.eCliente.BANCO_DEST_EXT_SAT, .BancoDestExtranjeroSAT, ModEnums.FieldType.Texto))
                            FieldsList.Add(New Common.DataLayer.CLS_FieldValues(ModEnums.eCliente.NUM_CTA_PAGO, .NumCtaPago, ModEnums.FieldType.Clave))
                            FieldsList.Add(New Common.DataLayer.CLS_FieldValues(ModEnums.eCliente.VALIDA_CTA_CONTA, .ValidaCtaContable, ModEnums.FieldType.SiNo))
                            FieldsList.Add(New Common.DataLayer.CLS_FieldValues(ModEnums.eCliente.Grupo, .Grupo, ModEnums.FieldType.Texto))
                            FieldsList.Add(New Common.DataLayer.CLS_FieldValues(ModEnums.eCliente.CveFlujoPagosClientes, .CveFlujoPagosClientes, ModEnums.FieldType.SiNo))
                            FieldsList.Add(New Common.DataLayer.CLS_FieldValues(ModEnums.eCliente.CveFlujoPagosProv, .CveFlujoPagosProv, ModEnums.FieldType.SiNo))
                            FieldsList.Add(New Common.DataLayer.CLS_FieldValues(ModEnums.eCliente.ValInterna, .ValInterna, ModEnums.FieldType.Texto))
                            FieldsList.Add(New Common.DataLayer.CLS_FieldValues(ModEnums.eCliente.CveEjecutivo, .CveEjecutivo, ModEnums.FieldType.Texto))
                            FieldsList.Add(New Common.DataLayer.CLS_FieldValues(ModEnums.eCliente.RegimenFiscalReceptor, .RegimenFiscalReceptor, ModEnums.FieldType.Texto))
                        End With
                        ' Book name and key are passed apart from the field list; the key comes
                        ' from the same Client, so changing .Id before the call redirects the
                        ' update to another record.
                        ClientId = UpdateinBook(BookName, FieldsList, Nothing, .Id, ConnectionString)
                    End With
                Else
                    Throw New Exception("El Cliente esta vacio.")
                End If
            Catch ex As Exception
                Dim msg As String = String.Format("Ocurrio un error al modificar un Cliente. Error:{0}", ex.Message)
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try
            Return ClientId
        End Function

        ''' <summary>
        ''' Updates only the Observaciones column of the client with the given id. Errors are
        ''' written to the console and not rethrown, so on failure the method returns 0, the initial
        ''' value of ClientId, and callers must test the result to detect it.
        ''' </summary>
        Public Function UpdateObservacion(ByVal id As Integer, ByVal observ As String) As Integer
            Dim ClientId As Integer
            Try

                Dim FieldsList As New List(Of LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.CLS_FieldValues)
                FieldsList.Add(New Common.DataLayer.CLS_FieldValues(ModEnums.eCliente.Observaciones, observ, ModEnums.FieldType.Texto))
                ClientId = UpdateinBook(BookName, FieldsList, Nothing, id, ConnectionString)

            Catch ex As Exception
                Dim msg As String = String.Format("Ocurrio un error al modificar un Cliente. Error:{0}", ex.Message)
                Console.WriteLine(msg)
            End Try
            Return ClientId
        End Function

        ''' <summary>
        ''' Query-by-example search: each property of Client that differs from the value a new
        ''' CLS_ClientInfo starts with becomes one condition, the conditions are joined with AND and
        ''' IsActive = 1 is always added. For a Client whose only non-default values are RazonSocial
        ''' 'NORTE' and StatusId 3 the WHERE reads (&lt;RazonSocial column&gt; LIKE '%NORTE%') AND
        ''' (&lt;Status column&gt; = 3) AND IsActive = 1. No match returns Nothing, not an empty
        ''' list.
        ''' </summary>
        Public Function FindBy(ByVal Client As CLS_ClientInfo) As List(Of CLS_ClientInfo)
            Dim Clients As List(Of CLS_ClientInfo) = Nothing
            Try
                If Client IsNot Nothing Then
                    Dim HeaderTableName As String = New CLS_MAESTRA() With {.ConnectionString = ConnectionString}.GetHeaderTableName(BookName)
                    If Not String.IsNullOrEmpty(HeaderTableName) Then
                        Dim sbConditions As New Text.StringBuilder
                        ' oInfo only provides defaults to compare against. Client's CveEjecutivo
                        ' and RegimenFiscalReceptor are null-checked; every other string property
                        ' compared here, on both objects, is trimmed directly and must not be
                        ' Nothing, or the search fails with a wrapped NullReferenceException.
                        Dim oInfo As New CLS_ClientInfo
                        With Client
                            ' Trim and ToUpper only decide whether the filter is active; the LIKE
                            ' uses the value as given, so '  sur' against a default of '' searches
                            ' for '  sur' with its leading spaces.
                            If Not .Calle.Trim.ToUpper = oInfo.Calle.Trim.ToUpper Then
                                ' The separator is added only when the builder already holds a
                                ' condition, so the first condition has no leading AND; every
                                ' block below repeats this pattern.
                                If Not sbConditions.ToString.Trim = String.Empty Then sbConditions.Append(" AND ")
                                sbConditions.AppendFormat("({0} LIKE '%{1}%')", ModEnums.eCliente.Calle, ModFunciones.sqlEscape(.Calle))
                            End If
                            If Not .Clave.Trim.ToUpper = oInfo.Clave.Trim.ToUpper Then
                                If Not sbConditions.ToString.Trim = String.Empty Then sbConditions.Append(" AND ")
                                sbConditions.AppendFormat("({0} LIKE '%{1}%')", ModEnums.eCliente.Clave, ModFunciones.sqlEscape(.Clave))
                            End If
                            ' The postal code is matched as a substring, so 640 also matches 16400
                            ' and 64000.
                            If Not .CodigoPostal = oInfo.CodigoPostal Then
                                If Not sbConditions.ToString.Trim = String.Empty Then sbConditions.Append(" AND ")
                                sbConditions.AppendFormat("({0} LIKE '%{1}%')", ModEnums.eCliente.CodigoPostal, ModFunciones.sqlEscape(.CodigoPostal))
                            End If
                            If Not .Colonia.Trim.ToUpper = oInfo.Colonia.Trim.ToUpper Then
                                If Not sbConditions.ToString.Trim = String.Empty Then sbConditions.Append(" AND ")
                                sbConditions.AppendFormat("({0} LIKE '%{1}%')", ModEnums.eCliente.Colonia, ModFunciones.sqlEscape(.Colonia))
                            End If
                            If Not .EmpresaPadre = oInfo.EmpresaPadre Then
                                If Not sbConditions.ToString.Trim = String.Empty Then sbConditions.Append(" AND ")
                                ' EmpresaPadre, RFCType and StatusId are the equality filters and
                                ' are formatted without quotes.
                                sbConditions.AppendFormat("({0} = {1})", ModEnums.eCliente.EmpresaPadre, .EmpresaPadre)
                            End If
                            If Not .Estado.Trim.ToUpper = oInfo.Estado.Trim.ToUpper Then
                                If Not sbConditions.ToString.Trim = String.Empty Then sbConditions.Append(" AND ")
                                sbConditions.AppendFormat("({0} LIKE '%{1}%')", ModEnums.eCliente.Estado, ModFunciones.sqlEscape(.Estado))
                            End If
                            If Not .Id = oInfo.Id Then
                                If Not sbConditions.ToString.Trim = String.Empty Then sbConditions.Append(" AND ")
                                ' This block writes the literal column name Id instead of an
                                ' eCliente member.
                                sbConditions.AppendFormat("(Id = {0})", .Id)
                            End If
                            If Not .IdEstado = oInfo.IdEstado Then
                                If Not sbConditions.ToString.Trim = String.Empty Then sbConditions.Append(" AND ")
                                ' IdEstado is matched with LIKE like the text fields, so a value
                                ' of 1 also matches 10, 11 or 21; CoreBusinessId, ExecutiveId and
                                ' MarketSegmentId below are matched the same way.
                                sbConditions.AppendFormat("({0} LIKE '%{1}%')", ModEnums.eCliente.IdEstado, .IdEstado)
                            End If
                            If Not .Localidad.Trim.ToUpper = oInfo.Localidad.Trim.ToUpper Then
                                If Not sbConditions.ToString.Trim = String.Empty Then sbConditions.Append(" AND ")
                                sbConditions.AppendFormat("({0} LIKE '%{1}%')", ModEnums.eCliente.Localidad, ModFunciones.sqlEscape(.Localidad))
                            End If
                            If Not .Municipio.Trim.ToUpper = oInfo.Municipio.Trim.ToUpper Then
                                If Not sbConditions.ToString.Trim = String.Empty Then sbConditions.Append(" AND ")
                                sbConditions.AppendFormat("({0} LIKE '%{1}%')", ModEnums.eCliente.Municipio, ModFunciones.sqlEscape(.Municipio))
                            End If
                            If Not .NoExterior.Trim.ToUpper = oInfo.NoExterior.Trim.ToUpper Then
                                If Not sbConditions.ToString.Trim = String.Empty Then sbConditions.Append(" AND ")
                                sbConditions.AppendFormat("({0} LIKE '%{1}%')", ModEnums.eCliente.NoExterior, ModFunciones.sqlEscape(.NoExterior))
                            End If
                            If Not .NoInterior.Trim.ToUpper = oInfo.NoInterior.Trim.ToUpper Then
                                If Not sbConditions.ToString.Trim = String.Empty Then sbConditions.Append(" AND ")
                                sbConditions.AppendFormat("({0} LIKE '%{1}%')", ModEnums.eCliente.NoInterior, ModFunciones.sqlEscape(.NoInterior))
                            End If
                            If Not .NombreComercial.Trim.ToUpper = oInfo.NombreComercial.Trim.ToUpper Then
                                If Not sbConditions.ToString.Trim = String.Empty Then sbConditions.Append(" AND ")
                                sbConditions.AppendFormat("({0} LIKE '%{1}%')", ModEnums.eCliente.NombreComercial, ModFunciones.sqlEscape(.NombreComercial))
                            End If
                            If Not .Pais.Trim.ToUpper = oInfo.Pais.Trim.ToUpper Then
                                If Not sbConditions.ToString.Trim = String.Empty Then sbConditions.Append(" AND ")
                                sbConditions.AppendFormat("({0} LIKE '%{1}%')", ModEnums.eCliente.Pais, ModFunciones.sqlEscape(.Pais))
                            End If

                            If Not .RazonSocial.Trim.ToUpper = oInfo.RazonSocial.Trim.ToUpper Then
                                If Not sbConditions.ToString.Trim = String.Empty Then sbConditions.Append(" AND ")
                                sbConditions.AppendFormat("({0} LIKE '%{1}%')", ModEnums.eCliente.RazonSocial, ModFunciones.sqlEscape(.RazonSocial))
                            End If
                            If Not .Referencia.Trim.ToUpper = oInfo.Referencia.Trim.ToUpper Then
                                If Not sbConditions.ToString.Trim = String.Empty Then sbConditions.Append(" AND ")
                                sbConditions.AppendFormat("({0} LIKE '%{1}%')", ModEnums.eCliente.Referencia, ModFunciones.sqlEscape(.Referencia))
                            End If
                            ' RFC is matched as a substring here, unlike the exact comparison in
                            ' GetClient(RFC), so a partial RFC returns every active client
                            ' containing it.
                            If Not .RFC.Trim.ToUpper = oInfo.RFC.Trim.ToUpper Then
                                If Not sbConditions.ToString.Trim = String.Empty Then sbConditions.Append(" AND ")
                                sbConditions.AppendFormat("({0} LIKE '%{1}%')", ModEnums.eCliente.RFC, ModFunciones.sqlEscape(.RFC))
                            End If
                            If Not .RFCType = oInfo.RFCType Then
                                If Not sbConditions.ToString.Trim = String.Empty Then sbConditions.Append(" AND ")
                                sbConditions.AppendFormat("({0} = {1})", ModEnums.eCliente.RFCType, .RFCType)
                            End If
                            If Not .StatusId = oInfo.StatusId Then
                                If Not sbConditions.ToString.Trim = String.Empty Then sbConditions.Append(" AND ")
                                sbConditions.AppendFormat("({0} = {1})", ModEnums.eCliente.Status, .StatusId)
                            End If
                            If Not .Web.Trim.ToUpper = oInfo.Web.Trim.ToUpper Then
                                If Not sbConditions.ToString.Trim = String.Empty Then sbConditions.Append(" AND ")
                                sbConditions.AppendFormat("({0} LIKE '%{1}%')", ModEnums.eCliente.Web, ModFunciones.sqlEscape(.Web))
                            End If
                            If Not .CoreBusinessId = oInfo.CoreBusinessId Then
                                If Not sbConditions.ToString.Trim = String.Empty Then sbConditions.Append(" AND ")
                                sbConditions.AppendFormat("({0} LIKE '%{1}%')", ModEnums.eCliente.ComercialId, .CoreBusinessId)
                            End If
                            If Not .ExecutiveId = oInfo.ExecutiveId Then
                                If Not sbConditions.ToString.Trim = String.Empty Then sbConditions.Append(" AND ")
                                sbConditions.AppendFormat("({0} LIKE '%{1}%')", ModEnums.eCliente.EjecutivoId, .ExecutiveId)
                            End If
                            If Not .MarketSegmentId = oInfo.MarketSegmentId Then
                                If Not sbConditions.ToString.Trim = String.Empty Then sbConditions.Append(" AND ")
                                sbConditions.AppendFormat("({0} LIKE '%{1}%')", ModEnums.eCliente.MarketSegmentId, .MarketSegmentId)
                            End If
                            If Not .Email.Trim.ToUpper = oInfo.Email.Trim.ToUpper Then
                                If Not sbConditions.ToString.Trim = String.Empty Then sbConditions.Append(" AND ")
                                sbConditions.AppendFormat("({0} LIKE '%{1}%')", ModEnums.eCliente.Email, ModFunciones.sqlEscape(.Email))
                            End If
                            If Not .CveCtaContable.Trim.ToUpper = oInfo.CveCtaContable.Trim.ToUpper Then
                                If Not sbConditions.ToString.Trim = String.Empty Then sbConditions.Append(" AND ")
                                sbConditions.AppendFormat("({0} LIKE '%{1}%')", ModEnums.eCliente.CuentaContable, ModFunciones.sqlEscape(.CveCtaContable))
                            End If


                            ' Only the Client side is null-checked; oInfo's value is still
                            ' trimmed, so a new CLS_ClientInfo must start with a non-Nothing
                            ' string for this property.
                            If Not .CveEjecutivo Is Nothing AndAlso Not .CveEjecutivo.Trim.ToUpper = oInfo.CveEjecutivo.Trim.ToUpper Then
                                If Not sbConditions.ToString.Trim = String.Empty Then sbConditions.Append(" AND ")
                                sbConditions.AppendFormat("({0} LIKE '%{1}%')", ModEnums.eCliente.CveEjecutivo, ModFunciones.sqlEscape(.CveEjecutivo))
                            End If

                            If Not .RegimenFiscalReceptor Is Nothing AndAlso Not .RegimenFiscalReceptor.Trim.ToUpper = oInfo.RegimenFiscalReceptor.Trim.ToUpper Then
                                If Not sbConditions.ToString.Trim = String.Empty Then sbConditions.Append(" AND ")
                                sbConditions.AppendFormat("({0} LIKE '%{1}%')", ModEnums.eCliente.RegimenFiscalReceptor, ModFunciones.sqlEscape(.RegimenFiscalReceptor))
                            End If
                        End With
                        ' IsActive = 1 is always appended, so inactive clients are never returned,
                        ' and an object left entirely at its defaults returns every active client.
                        If Not sbConditions.ToString.Trim = String.Empty Then sbConditions.Append(" AND ")
                        sbConditions.Append("IsActive = 1")
                        ' The CLIENTE alias is attached to the table; the conditions use bare
                        ' column names, which resolve against it because it is the only table in
                        ' the query. No ORDER BY is given here.
                        Dim Table As Data.DataTable = SqlHelper.ExecuteDatatable(String.Format("SELECT * FROM {0} CLIENTE WHERE {1}", HeaderTableName, sbConditions.ToString), ConnectionString)
                        If Table IsNot Nothing AndAlso Table.Rows.Count > 0 Then
                            Dim List As New List(Of CLS_ClientInfo)
                            For Each Row As Data.DataRow In Table.Rows
                                ' Rows whose Id is DBNull are skipped, so the list can hold fewer
                                ' entries than the table has rows.
                                If Not IsDBNull(Row(ModEnums.eCliente.Id)) Then
                                    List.Add(GetClient(Row))
                                End If
                            Next
                            ' Clients is assigned only when at least one row came back; otherwise
                            ' Nothing is returned.
                            Clients = List
                        End If
                    Else
                        ' Unlike GetClient, a missing template throws here instead of showing a
                        ' message box.
                        Throw New Exception(String.Format("No se encontró la plantilla {0}.", BookName))
                    End If
                Else
                    Throw New Exception("No se proporcionaron los datos para la búsqueda.")
                End If
            Catch ex As Exception
                Dim msg As String = String.Format("Ocurrio un error al buscar por Cliente. Error:{0}", ex.Message)
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try
            Return Clients
        End Function

        ''' <summary>
        ''' Same query-by-example search as the other FindBy, but both the template lookup and the
        ''' query run through the caller's CLS_SqlCommandWithTransaction instead of
        ''' ConnectionString, and results are ordered by NombreComercial. Transaction must not be
        ''' Nothing. The condition blocks are copies of the first overload, so a filter added or
        ''' changed in one must be repeated in the other.
        ''' </summary>
        Public Function FindBy(ByVal Client As CLS_ClientInfo, ByVal Transaction As CLS_SqlCommandWithTransaction) As List(Of CLS_ClientInfo)
            Dim Clients As List(Of CLS_ClientInfo) = Nothing
            Try
                If Client IsNot Nothing Then
                    Dim oManager As New CLS_MAESTRA
                    ' This CLS_MAESTRA gets no ConnectionString; the table name is resolved
                    ' through the GetHeaderTableName overload that takes the transaction.
                    Dim HeaderTableName As String = oManager.GetHeaderTableName(BookName, Transaction)
                    If Not String.IsNullOrEmpty(HeaderTableName) Then
                        Dim sbConditions As New Text.StringBuilder
                        Dim oInfo As New CLS_ClientInfo
                        With Client
                            If Not .Calle.Trim.ToUpper = oInfo.Calle.Trim.ToUpper Then
                                If Not sbConditions.ToString.Trim = String.Empty Then sbConditions.Append(" AND ")
                                sbConditions.AppendFormat("({0} LIKE '%{1}%')", ModEnums.eCliente.Calle, ModFunciones.sqlEscape(.Calle))
                            End If
                            If Not .Clave.Trim.ToUpper = oInfo.Clave.Trim.ToUpper Then
                                If Not sbConditions.ToString.Trim = String.Empty Then sbConditions.Append(" AND ")
                                sbConditions.AppendFormat("({0} LIKE '%{1}%')", ModEnums.eCliente.Clave, ModFunciones.sqlEscape(.Clave))
                            End If
                            If Not .CodigoPostal = oInfo.CodigoPostal Then
                                If Not sbConditions.ToString.Trim = String.Empty Then sbConditions.Append(" AND ")
                                sbConditions.AppendFormat("({0} LIKE '%{1}%')", ModEnums.eCliente.CodigoPostal, ModFunciones.sqlEscape(.CodigoPostal))
                            End If
                            If Not .Colonia.Trim.ToUpper = oInfo.Colonia.Trim.ToUpper Then
                                If Not sbConditions.ToString.Trim = String.Empty Then sbConditions.Append(" AND ")
                                sbConditions.AppendFormat("({0} LIKE '%{1}%')", ModEnums.eCliente.Colonia, ModFunciones.sqlEscape(.Colonia))
                            End If
                            If Not .EmpresaPadre = oInfo.EmpresaPadre Then
                                If Not sbConditions.ToString.Trim = String.Empty Then sbConditions.Append(" AND ")
                                sbConditions.AppendFormat("({0} = {1})", ModEnums.eCliente.EmpresaPadre, .EmpresaPadre)
                            End If
                            If Not .Estado.Trim.ToUpper = oInfo.Estado.Trim.ToUpper Then
                                If Not sbConditions.ToString.Trim = String.Empty Then sbConditions.Append(" AND ")
                                sbConditions.AppendFormat("({0} LIKE '%{1}%')", ModEnums.eCliente.Estado, ModFunciones.sqlEscape(.Estado))
                            End If
                            If Not .Id = oInfo.Id Then
                                If Not sbConditions.ToString.Trim = String.Empty Then sbConditions.Append(" AND ")
                                sbConditions.AppendFormat("(Id = {0})", .Id)
                            End If
                            If Not .IdEstado = oInfo.IdEstado Then
                                If Not sbConditions.ToString.Trim = String.Empty Then sbConditions.Append(" AND ")
                                sbConditions.AppendFormat("({0} LIKE '%{1}%')", ModEnums.eCliente.IdEstado, .IdEstado)
                            End If
                            If Not .Localidad.Trim.ToUpper = oInfo.Localidad.Trim.ToUpper Then
                                If Not sbConditions.ToString.Trim = String.Empty Then sbConditions.Append(" AND ")
                                sbConditions.AppendFormat("({0} LIKE '%{1}%')", ModEnums.eCliente.Localidad, ModFunciones.sqlEscape(.Localidad))
                            End If
                            If Not .Municipio.Trim.ToUpper = oInfo.Municipio.Trim.ToUpper Then
                                If Not sbConditions.ToString.Trim = String.Empty Then sbConditions.Append(" AND ")
                                sbConditions.AppendFormat("({0} LIKE '%{1}%')", ModEnums.eCliente.Municipio, ModFunciones.sqlEscape(.Municipio))
                            End If
                            If Not .NoExterior.Trim.ToUpper = oInfo.NoExterior.Trim.ToUpper Then
                                If Not sbConditions.ToString.Trim = String.Empty Then sbConditions.Append(" AND ")
                                sbConditions.AppendFormat("({0} LIKE '%{1}%')", ModEnums.eCliente.NoExterior, ModFunciones.sqlEscape(.NoExterior))
                            End If
                            If Not .NoInterior.Trim.ToUpper = oInfo.NoInterior.Trim.ToUpper Then
                                If Not sbConditions.ToString.Trim = String.Empty Then sbConditions.Append(" AND ")
                                sbConditions.AppendFormat("({0} LIKE '%{1}%')", ModEnums.eCliente.NoInterior, ModFunciones.sqlEscape(.NoInterior))
                            End If
                            If Not .NombreComercial.Trim.ToUpper = oInfo.NombreComercial.Trim.ToUpper Then
                                If Not sbConditions.ToString.Trim = String.Empty Then sbConditions.Append(" AND ")
                                sbConditions.AppendFormat("({0} LIKE '%{1}%')", ModEnums.eCliente.NombreComercial, ModFunciones.sqlEscape(.NombreComercial))
                            End If
                            If Not .Pais.Trim.ToUpper = oInfo.Pais.Trim.ToUpper Then
                                If Not sbConditions.ToString.Trim = String.Empty Then sbConditions.Append(" AND ")
                                sbConditions.AppendFormat("({0} LIKE '%{1}%')", ModEnums.eCliente.Pais, ModFunciones.sqlEscape(.Pais))
                            End If

                            If Not .RazonSocial.Trim.ToUpper = oInfo.RazonSocial.Trim.ToUpper Then
                                If Not sbConditions.ToString.Trim = String.Empty Then sbConditions.Append(" AND ")
                                sbConditions.AppendFormat("({0} LIKE '%{1}%')", ModEnums.eCliente.RazonSocial, ModFunciones.sqlEscape(.RazonSocial))
                            End If
                            If Not .Referencia.Trim.ToUpper = oInfo.Referencia.Trim.ToUpper Then
                                If Not sbConditions.ToString.Trim = String.Empty Then sbConditions.Append(" AND ")
                                sbConditions.AppendFormat("({0} LIKE '%{1}%')", ModEnums.eCliente.Referencia, ModFunciones.sqlEscape(.Referencia))
                            End If
                            If Not .RFC.Trim.ToUpper = oInfo.RFC.Trim.ToUpper Then
                                If Not sbConditions.ToString.Trim = String.Empty Then sbConditions.Append(" AND ")
                                sbConditions.AppendFormat("({0} LIKE '%{1}%')", ModEnums.eCliente.RFC, ModFunciones.sqlEscape(.RFC))
                            End If
                            If Not .RFCType = oInfo.RFCType Then
                                If Not sbConditions.ToString.Trim = String.Empty Then sbConditions.Append(" AND ")
                                sbConditions.AppendFormat("({0} = {1})", ModEnums.eCliente.RFCType, .RFCType)
                            End If
                            If Not .StatusId = oInfo.StatusId Then
                                If Not sbConditions.ToString.Trim = String.Empty Then sbConditions.Append(" AND ")
                                sbConditions.AppendFormat("({0} = {1})", ModEnums.eCliente.Status, .StatusId)
                            End If
                            If Not .Web.Trim.ToUpper = oInfo.Web.Trim.ToUpper Then
                                If Not sbConditions.ToString.Trim = String.Empty Then sbConditions.Append(" AND ")
                                sbConditions.AppendFormat("({0} LIKE '%{1}%')", ModEnums.eCliente.Web, ModFunciones.sqlEscape(.Web))
                            End If
                            If Not .CoreBusinessId = oInfo.CoreBusinessId Then
                                If Not sbConditions.ToString.Trim = String.Empty Then sbConditions.Append(" AND ")
                                sbConditions.AppendFormat("({0} LIKE '%{1}%')", ModEnums.eCliente.ComercialId, .CoreBusinessId)
                            End If
                            If Not .ExecutiveId = oInfo.ExecutiveId Then
                                If Not sbConditions.ToString.Trim = String.Empty Then sbConditions.Append(" AND ")
                                sbConditions.AppendFormat("({0} LIKE '%{1}%')", ModEnums.eCliente.EjecutivoId, .ExecutiveId)
                            End If
                            If Not .MarketSegmentId = oInfo.MarketSegmentId Then
                                If Not sbConditions.ToString.Trim = String.Empty Then sbConditions.Append(" AND ")
                                sbConditions.AppendFormat("({0} LIKE '%{1}%')", ModEnums.eCliente.MarketSegmentId, .MarketSegmentId)
                            End If
                            If Not .Email.Trim.ToUpper = oInfo.Email.Trim.ToUpper Then
                                If Not sbConditions.ToString.Trim = String.Empty Then sbConditions.Append(" AND ")
                                sbConditions.AppendFormat("({0} LIKE '%{1}%')", ModEnums.eCliente.Email, ModFunciones.sqlEscape(.Email))
                            End If
                            If Not .CveCtaContable.Trim.ToUpper = oInfo.CveCtaContable.Trim.ToUpper Then
                                If Not sbConditions.ToString.Trim = String.Empty Then sbConditions.Append(" AND ")
                                sbConditions.AppendFormat("({0} LIKE '%{1}%')", ModEnums.eCliente.CuentaContable, ModFunciones.sqlEscape(.CveCtaContable))
                            End If

                            If Not .CveEjecutivo Is Nothing AndAlso Not .CveEjecutivo.Trim.ToUpper = oInfo.CveEjecutivo.Trim.ToUpper Then
                                If Not sbConditions.ToString.Trim = String.Empty Then sbConditions.Append(" AND ")
                                sbConditions.AppendFormat("({0} LIKE '%{1}%')", ModEnums.eCliente.CveEjecutivo, ModFunciones.sqlEscape(.CveEjecutivo))
                            End If

                            If Not .RegimenFiscalReceptor Is Nothing AndAlso Not .RegimenFiscalReceptor.Trim.ToUpper = oInfo.RegimenFiscalReceptor.Trim.ToUpper Then
                                If Not sbConditions.ToString.Trim = String.Empty Then sbConditions.Append(" AND ")
                                sbConditions.AppendFormat("({0} LIKE '%{1}%')", ModEnums.eCliente.RegimenFiscalReceptor, ModFunciones.sqlEscape(.RegimenFiscalReceptor))
                            End If
                        End With
                        If Not sbConditions.ToString.Trim = String.Empty Then sbConditions.Append(" AND ")
                        sbConditions.Append("IsActive = 1")
                        ' Ordered by NombreComercial; the first overload leaves the order to the
                        ' database.
                        Dim sql As String = String.Format("SELECT * FROM {0} CLIENTE WHERE {1} ORDER BY {2}", HeaderTableName, sbConditions.ToString, ModEnums.eCliente.NombreComercial)
                        Dim Table As Data.DataTable = Transaction.ExecuteDatable(sql)
                        If Table IsNot Nothing AndAlso Table.Rows.Count > 0 Then
                            Dim List As New List(Of CLS_ClientInfo)
                            For Each Row As Data.DataRow In Table.Rows
                                If Not IsDBNull(Row(ModEnums.eCliente.Id)) Then
                                    List.Add(GetClient(Row))
                                End If
                            Next
                            Clients = List
                        End If
                    Else
                        Throw New Exception(String.Format("No se encontró la plantilla {0}.", BookName))
                    End If
                Else
                    Throw New Exception("No se proporcionaron los datos para la búsqueda.")
                End If
            Catch ex As Exception
                Dim msg As String = String.Format("Ocurrio un error al buscar por Cliente. Error:{0}", ex.Message)
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try
            Return Clients
        End Function

        ''' <summary>
        ''' Returns a three-column lookup table (Id, RFC, NombreComercial) of active clients ordered
        ''' by Id ascending, executed through SQLDisconectedSchema rather than SqlHelper. A missing
        ''' template throws.
        ''' </summary>
        Public Function GetSimpleHelpTable() As Data.DataTable
            Dim Table As Data.DataTable = Nothing
            Try
                Dim HeaderTableName As String = New CLS_MAESTRA() With {.ConnectionString = ConnectionString}.GetHeaderTableName(BookName)
                If Not String.IsNullOrEmpty(HeaderTableName) Then
                    Dim sb As New Text.StringBuilder
                    sb.Append(String.Format("SELECT {0}, {1}, ", ModEnums.eCliente.Id, ModEnums.eCliente.RFC))
                    sb.Append(String.Format("{0} FROM {1} ", ModEnums.eCliente.NombreComercial, HeaderTableName))
                    ' The placeholders are used in the order {1} then {0}: the IsActive column
                    ' lands in WHERE and Id in ORDER BY.
                    sb.Append(String.Format("WHERE {1} = 1 ORDER BY {0} ASC", ModEnums.eCliente.Id, ModEnums.eCliente.IsActive))
                    Table = SQLDisconectedSchema.ExecuteDatatable(sb.ToString, ConnectionString)
                Else
                    Throw New Exception(String.Format("No se encontró la plantilla {0}.", BookName))
                End If
            Catch ex As Exception
                Dim msg As String = String.Format("Ocurrio un error al obtener el SimpleHelpTable de los Clientes. Error:{0}", ex.Message)
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try
            Return Table
        End Function

        ''' <summary>
        ''' Returns the client row whose RFC equals the argument, despite the parameter name, with
        ''' no IsActive filter and no trimming or upper-casing of either side. The physical tables
        ''' are named directly instead of being resolved through CLS_MAESTRA, so this query does not
        ''' follow the template that BookName resolves to. The LEFT JOINs keep clients with no
        ''' matching state, Pais or comercial row, leaving NULL in ESTADO_NOM, PAIS_NOM, Descripcion
        ''' and Nombre_Comercial.
        ''' </summary>
        Public Function GetClientsByClave(clave As String) As Data.DataTable
            Dim Table As Data.DataTable = Nothing
            Try
                ' The derived table CLIENTE lists the header columns explicitly, including the
                ' join keys Cxc_Pais_Id and Cxc_ComercialId, which the outer SELECT uses but does
                ' not return. The result has its own column set and aliases and is handed back as
                ' a DataTable, not mapped through GetClient(Row).
                Dim strSQL As String = "" +
                "SELECT CLIENTE.CODIGO_POSTAL, " +
                "CLIENTE.DESCRIPCION_DEPARTAMENTO, " +
                "CLIENTE.DESCRIPCION_DE_CUENTA_CONTABLE, " +
                "CLIENTE.CLAVE_CLTE_EN_UNL, " +
                "CLIENTE.CLAVE_PROV_EN_UNL, " +
                "CLIENTE.Cxp_CD_CUENTA_destino_SAT, " +
                "CLIENTE.Cxp_BANCO_de_destino_servnac_SAT, " +
                "CLIENTE.cxp_banco_extranjero_destino_SAT, " +
                "CLIENTE.Cxp_num_cuenta_pagos_SAT, " +
                "CLIENTE.ValidaCtaContable, " +
                "CLIENTE.Grupo, " +
                "CLIENTE.ValInterna, " +
                "CLIENTE.CLAVE_EJECUTIVO, " +
                "CLIENTE.Regimen_Fiscal_Receptor, " +
                "CLIENTE.CVE_FLUJO_PAGOS_CLIENTES, " +
                "CLIENTE.CVE_FLUJO_PAGOS_PROVEEDORES, " +
                "CLIENTE.Fax_gral, " +
                "CLIENTE.Telefono2, " +
                "P.Descripcion, " +
                "C.Nombre_Comercial, " +
                "CLIENTE.Control_Interno, " +
                "CLIENTE.Telefono, " +
                "CLIENTE.CLIENTE_ID, " +
                "CLIENTE.ESTADO, " +
                "CLIENTE.CALLE, " +
                "CLIENTE.CLAVE, " +
                "CLIENTE.COLONIA, " +
                "ST.Estado AS ESTADO_NOM, " +
                "CLIENTE.LOCALIDAD, " +
                "CLIENTE.MUNICIPIO, " +
                "CLIENTE.NO_EXTERIOR, " +
                "CLIENTE.NO_INTERIOR, " +
                "CLIENTE.NOMBRE_COMERCIAL, " +
                "CLIENTE.PAIS, " +
                "CLIENTE.RAZON_SOCIAL, " +
                "CLIENTE.REFERENCIA, " +
                "CLIENTE.RFC, " +
                "CLIENTE.EMAIL, " +
                "CLIENTE.IdEstado, " +
                "CLIENTE.Status, " +
                "CLIENTE.ComercialId, " +
                "CLIENTE.EjecutivoId, " +
                "P.PaisNom AS PAIS_NOM, " +
                "CLIENTE.DiasCredito, " +
                "CLIENTE.MarketSegmentId, " +
                "CLIENTE.RFCType " +
                "FROM( " +
                "SELECT  Codigo_Postal, " +
                "       Descripcion_Departamento, " +
                "       Descripcion_de_Cuenta_Contable, " +
                "       Clave_Clte_en_UNL, " +
                "       Clave_Prov_en_UNL, " +
                "       Cxp_CD_CUENTA_destino_SAT, " +
                "       Cxp_BANCO_de_destino_servnac_SAT, " +
                "       cxp_banco_extranjero_destino_SAT, " +
                "       Cxp_num_cuenta_pagos_SAT, " +
                "       ValidaCtaContable, " +
                "       Grupo, " +
                "       ValInterna, " +
                "       CLAVE_EJECUTIVO, " +
                "       Regimen_Fiscal_Receptor, " +
                "       CVE_FLUJO_PAGOS_CLIENTES, " +
                "       CVE_FLUJO_PAGOS_PROVEEDORES, " +
                "       Fax_gral, " +
                "       Telefono2, " +
                "       Cxc_Pais_Id, " +
                "       Cxc_ComercialId, " +
                "       Control_Interno, " +
                "       Telefono, " +
                "       CLIENTE_ID, " +
                "       ESTADO, " +
                "       CALLE, " +
                "       CLAVE, " +
                "       COLONIA, " +
                "       LOCALIDAD, " +
                "       MUNICIPIO, " +
                "       NO_EXTERIOR, " +
                "       NO_INTERIOR, " +
                "       NOMBRE_COMERCIAL, " +
                "       PAIS, " +
                "       RAZON_SOCIAL, " +
                "       REFERENCIA, " +
                "       RFC, " +
                "       EMAIL, " +
                "       IdEstado, " +
                "       Status, " +
                "       ComercialId, " +
                "       EjecutivoId, " +
                "       DiasCredito, " +
                "       MarketSegmentId, " +
                "       RFCType " +
                "       FROM U104_MT_n_Cliente) AS CLIENTE " +
                "LEFT JOIN U104_MTE_Estado AS ST ON CLIENTE.IdEstado=st.IdEstado " +
                "LEFT JOIN U111_MTE_Pais AS P ON CLIENTE.Cxc_Pais_Id=P.PaisId " +
                "LEFT JOIN U072_MTE_COMERCIAL As C ON CLIENTE.Cxc_ComercialId = C.ID " +
                "WHERE RFC = '" + ModFunciones.sqlEscape(clave) + "'"
                Table = SQLDisconectedSchema.ExecuteDatatable(strSQL, ConnectionString)
            Catch ex As Exception
                Dim msg As String = String.Format("Ocurrio un error al obtener el SimpleHelpTable de los Clientes. Error:{0}", ex.Message)
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try
            Return Table
        End Function

        ''' <summary>
        ''' Answers whether any client row, active or not, has exactly this RFC. The IF EXISTS batch
        ''' always yields one scalar, 1 or 0. The table name is fixed rather than resolved from
        ''' BookName, and there is no Try block, so database errors reach the caller unwrapped.
        ''' </summary>
        Public Function ClientExists(ByVal RFC As String) As Boolean
            ClientExists = False
            Dim obj = SqlHelper.ExecuteScalar(String.Format("IF EXISTS (SELECT RFC FROM U104_MT_n_Cliente WHERE RFC='{0}') SELECT 1 ELSE SELECT 0", ModFunciones.sqlEscape(RFC)), ConnectionString)
            ' The Nothing and DBNull checks come before IsNumeric and CType, so a missing scalar
            ' yields False instead of a conversion error.
            If obj IsNot Nothing AndAlso Not IsDBNull(obj) AndAlso IsNumeric(obj) AndAlso CType(obj, Integer) = 1 Then
                ClientExists = True
            End If
        End Function

        ''' <summary>
        ''' Sets the parent company of several clients in one batch. Each row must expose
        ''' EmpresaPadreId and ClienteRFC columns and becomes its own UPDATE matched by RFC; all
        ''' statements run in a single ExecuteNonQuery call. Two rows with parent ids 5 and 9 give
        ''' 'UPDATE &lt;table&gt; SET &lt;parent column&gt; = 5 WHERE RFC = ...; UPDATE
        ''' &lt;table&gt; SET &lt;parent column&gt; = 9 WHERE RFC = ...; '. An empty array returns
        ''' True without touching the database; Nothing throws. Every client row sharing an RFC gets
        ''' the same parent.
        ''' </summary>
        Public Function UpdateClientTree(ByVal Rows() As Data.DataRow) As Boolean
            Try
                If Rows IsNot Nothing Then
                    If Rows.Length > 0 Then
                        Dim sb As New Text.StringBuilder
                        ' eCliente.EmpresaPadre is converted to its String form once and used as
                        ' the column name in every statement.
                        Dim ColumnName As String = ModEnums.eCliente.EmpresaPadre
                        For Each Row As Data.DataRow In Rows
                            ' The parent id is inserted unquoted, so it must be numeric text; a
                            ' DBNull gives an empty value, leaving nothing after the equals sign,
                            ' and the whole batch then fails to parse, so no row is updated.
                            sb.Append(String.Format("UPDATE {0} SET {1} = {2} ", _
                                                    GetHeaderTableName(BookName), _
                                                    ColumnName, ModFunciones.sqlEscape(Row("EmpresaPadreId").ToString)))
                            sb.Append(String.Format("WHERE RFC = '{0}'; ", _
                                                    ModFunciones.sqlEscape(Row("ClienteRFC").ToString)))
                        Next
                        SqlHelper.ExecuteNonQuery(sb.ToString, ConnectionString)
                    End If
                    ' Reached both after a successful batch and when the array is empty.
                    Return True
                Else
                    Throw New Exception("No se encontraron Clientes a actualizar.")
                End If
            Catch ex As Exception
                Dim msg As String = String.Format("Ocurrio un error al actualizar los Clientes. Error:{0}", ex.Message)
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try
        End Function

        ''' <summary>
        ''' Builds the client search grid from optional filters: a string filter applies only when
        ''' non-empty and a numeric one only when greater than zero, so "" and 0 mean no
        ''' restriction. For ComercialName 'sol' and StatusId 2 the conditions read
        ''' CLIENTE.&lt;name&gt; LIKE '%sol%' AND CLIENTE.&lt;status&gt; = '2' AND
        ''' CLIENTE.&lt;id&gt; IS NOT NULL ORDER BY CLIENTE.&lt;name&gt;. The result holds id, code,
        ''' name, RFC, Etiqueta and the joined state, country, comercial and executive names.
        ''' </summary>
        Public Function GetSimpleSearchTable(ByVal ComercialName As String, ByVal RFC As String, ByVal Code As String, _
                                             ByVal CoreBusinessId As Integer, ByVal ExecutiveId As Integer, _
                                             ByVal MarketSegmentId As Integer, ByVal StatusId As Integer, _
                                             ByVal ContactName As String, ByVal CountryId As Integer, _
                                             ByVal StateId As Integer, ByVal Phone As String, ByVal CampainId As Integer) As Data.DataTable
            Dim Table As Data.DataTable = Nothing
            Try
                Dim oManager As New CLS_MAESTRA With {.ConnectionString = ConnectionString}
                Dim TableHeaderName As String = oManager.GetHeaderTableName(BookName)
                Dim TableClientsContactsName As String = oManager.GetHeaderTableName(ModEnums.eClientesContactos.BookName)
                Dim TableCoreBusinessName As String = oManager.GetHeaderTableName(ModEnums.eComercial.BookName)
                Dim TableExecutivesName As String = oManager.GetHeaderTableName(ModEnums.eEmpresa.BookName)
                Dim TableMarketSegmentName As String = oManager.GetHeaderTableName(ModEnums.eSegmentoDeMercado.BookName)
                Dim TableStatusClientName As String = oManager.GetHeaderTableName(ModEnums.eEstatusClientes.BookName)
                Dim TableCountriesName As String = oManager.GetHeaderTableName(ModEnums.ePais.BookName)
                Dim TableStatesName As String = oManager.GetHeaderTableName(ModEnums.eEstado.BookName)
                Dim TableContactsName As String = oManager.GetHeaderTableName(ModEnums.eContacto.BookName)

                ' Only these five table names must be non-empty; the market segment, status,
                ' country and contacts names are used as returned.
                If Not String.IsNullOrEmpty(TableHeaderName) AndAlso Not String.IsNullOrEmpty(TableClientsContactsName) AndAlso Not String.IsNullOrEmpty(TableCoreBusinessName) AndAlso Not String.IsNullOrEmpty(TableExecutivesName) AndAlso Not String.IsNullOrEmpty(TableStatesName) Then
                    Dim sbConditions As New System.Text.StringBuilder
                    If Not String.IsNullOrEmpty(ComercialName) Then
                        If Not String.IsNullOrEmpty(sbConditions.ToString.Trim) Then sbConditions.Append(" AND ")
                        sbConditions.AppendFormat("CLIENTE.{0} LIKE '%{1}%'", ModEnums.eCliente.NombreComercial, ModFunciones.sqlEscape(ComercialName))
                    End If
                    If Not String.IsNullOrEmpty(RFC) Then
                        If Not String.IsNullOrEmpty(sbConditions.ToString.Trim) Then sbConditions.Append(" AND ")
                        sbConditions.AppendFormat("CLIENTE.{0} LIKE '%{1}%'", ModEnums.eCliente.RFC, ModFunciones.sqlEscape(RFC))
                    End If
                    If Not String.IsNullOrEmpty(Code) Then
                        If Not String.IsNullOrEmpty(sbConditions.ToString.Trim) Then sbConditions.Append(" AND ")
                        sbConditions.AppendFormat("CLIENTE.{0} = '{1}'", ModEnums.eCliente.Clave, ModFunciones.sqlEscape(Code))
                    End If
                    ' Numeric ids are formatted inside quotes, e.g. = '5', and the comparison
                    ' relies on the database converting the quoted text to the column's type.
                    If CoreBusinessId > 0 Then
                        If Not String.IsNullOrEmpty(sbConditions.ToString.Trim) Then sbConditions.Append(" AND ")
                        sbConditions.AppendFormat("CLIENTE.{0} = '{1}'", ModEnums.eCliente.ComercialId, CoreBusinessId)
                    End If
                    If ExecutiveId > 0 Then
                        If Not String.IsNullOrEmpty(sbConditions.ToString.Trim) Then sbConditions.Append(" AND ")
                        sbConditions.AppendFormat("CLIENTE.{0} = '{1}'", ModEnums.eCliente.EjecutivoId, ExecutiveId)
                    End If
                    If MarketSegmentId > 0 Then
                        If Not String.IsNullOrEmpty(sbConditions.ToString.Trim) Then sbConditions.Append(" AND ")
                        sbConditions.AppendFormat("CLIENTE.{0} = '{1}'", ModEnums.eCliente.MarketSegmentId, MarketSegmentId)
                    End If
                    If StatusId > 0 Then
                        If Not String.IsNullOrEmpty(sbConditions.ToString.Trim) Then sbConditions.Append(" AND ")
                        sbConditions.AppendFormat("CLIENTE.{0} = '{1}'", ModEnums.eCliente.Status, StatusId)
                    End If
                    ' Contact names match through a subquery: the client's id must appear among
                    ' the client ids in the clients-contacts table whose trimmed, upper-cased full
                    ' name contains the argument; the argument itself is not upper-cased.
                    If Not String.IsNullOrEmpty(ContactName) Then
                        If Not String.IsNullOrEmpty(sbConditions.ToString.Trim) Then sbConditions.Append(" AND ")
                        sbConditions.Append(String.Format("CLIENTE.{0} IN ", ModEnums.eCliente.Id))
                        sbConditions.Append(String.Format("(SELECT {0} FROM {1} ", ModEnums.eClientesContactos.ClienteId, TableClientsContactsName))
                        sbConditions.Append(String.Format("WHERE UPPER(RTRIM(LTRIM({0}))) LIKE '%{1}%')", ModEnums.eContacto.NombreCompleto, ModFunciones.sqlEscape(ContactName), ModEnums.eCliente.Id))
                    End If
                    If CountryId > 0 Then
                        If Not String.IsNullOrEmpty(sbConditions.ToString.Trim) Then sbConditions.Append(" AND ")
                        sbConditions.AppendFormat("CLIENTE.{0} = '{1}'", ModEnums.eCliente.PaisId, CountryId)
                    End If
                    If StateId > 0 Then
                        If Not String.IsNullOrEmpty(sbConditions.ToString.Trim) Then sbConditions.Append(" AND ")
                        sbConditions.AppendFormat("CLIENTE.{0} = '{1}'", ModEnums.eCliente.IdEstado, StateId)
                    End If
                    If Not String.IsNullOrEmpty(Phone) Then
                        If Not String.IsNullOrEmpty(sbConditions.ToString.Trim) Then sbConditions.Append(" AND ")
                        sbConditions.AppendFormat("CLIENTE.{0} LIKE '%{1}%'", ModEnums.eCliente.Telefono, Funciones.sqlEscape(Phone))
                    End If

                    ' Campaign filtering keeps the clients whose id appears as Cliente_Id in rows
                    ' of the contacts table with the given IdCampain.
                    If CampainId > 0 Then
                        If Not String.IsNullOrEmpty(sbConditions.ToString.Trim) Then sbConditions.Append(" AND ")
                        sbConditions.Append(String.Format("CLIENTE.{0} IN (SELECT {1} FROM {2} ", ModEnums.eCliente.Id, "Cliente_Id", TableContactsName))
                        sbConditions.Append(String.Format("WHERE {0} = {1})", "IdCampain", CampainId, ModEnums.eCliente.Id))
                    End If
                    ' This condition is always added, so the WHERE clause is never empty, and it
                    ' carries the ORDER BY; any condition added later has to be appended before
                    ' this point.
                    If Not String.IsNullOrEmpty(sbConditions.ToString.Trim) Then sbConditions.Append(" AND ")
                    sbConditions.Append(String.Format("CLIENTE.{0} IS NOT NULL ORDER BY CLIENTE.{1}", ModEnums.eCliente.Id, ModEnums.eCliente.NombreComercial))
                    Dim sbSQL As New Text.StringBuilder
                    sbSQL.Append(String.Format("SELECT CLIENTE.{0}, CLIENTE.{1}, ", ModEnums.eCliente.Id, ModEnums.eCliente.Clave))
                    sbSQL.Append(String.Format("CLIENTE.{0}, ", ModEnums.eCliente.NombreComercial))
                    sbSQL.Append(String.Format("CLIENTE.{0}, CLIENTE.{1}, ", ModEnums.eCliente.RFC, ModEnums.eCliente.Etiqueta))
                    sbSQL.Append(String.Format("ESTADO.{0} AS Estado, ", State.NameField))
                    sbSQL.Append(String.Format("PAIS.{0} AS Pais, ", Country.NameField))
                    sbSQL.Append(String.Format("COMERCIAL.{0} AS Comercial, ", ModEnums.eContacto.NombreCompleto))
                    sbSQL.Append(String.Format("EJECUTIVO.{0} AS Ejecutivo ", ModEnums.eContacto.NombreCompleto))
                    sbSQL.Append(String.Format("FROM {0} CLIENTE", TableHeaderName))
                    ' All joins are LEFT JOINs, so a client missing a comercial, executive,
                    ' segment, status, country or state row still appears with NULL in those
                    ' columns. COMERCIAL and EJECUTIVO each supply the contact full-name column,
                    ' returned as Comercial and Ejecutivo.
                    sbSQL.Append(String.Format(" LEFT JOIN {0} COMERCIAL ON CLIENTE.{1} = COMERCIAL.ID", TableCoreBusinessName, ModEnums.eCliente.ComercialId))
                    sbSQL.Append(String.Format(" LEFT JOIN {0} EJECUTIVO ON CLIENTE.{1} = EJECUTIVO.ID", TableExecutivesName, ModEnums.eCliente.EjecutivoId))
                    sbSQL.Append(String.Format(" LEFT JOIN {0} SEGMENTO ON CLIENTE.{1} = SEGMENTO.{2}", TableMarketSegmentName, ModEnums.eCliente.MarketSegmentId, ModEnums.eCliente.Id))
                    sbSQL.Append(String.Format(" LEFT JOIN {0} STATUS ON CLIENTE.{1} = STATUS.{2}", TableStatusClientName, ModEnums.eCliente.Status, ModEnums.eCliente.Id))
                    sbSQL.Append(String.Format(" LEFT JOIN {0} PAIS ON CLIENTE.{1} = PAIS.ID", TableCountriesName, ModEnums.eCliente.PaisId))
                    sbSQL.Append(String.Format(" LEFT JOIN {0} ESTADO ON CLIENTE.{1} = ESTADO.ID", TableStatesName, ModEnums.eCliente.IdEstado))
                    sbSQL.Append(String.Format(" WHERE {0}", sbConditions.ToString))
                    Table = SqlHelper.ExecuteDatatable(sbSQL.ToString, ConnectionString)
                Else
                    Throw New Exception("No se encontró una de las plantillas relacionadas.")
                End If
            Catch ex As Exception
                Dim msg As String = String.Format("Ocurrio un error al obtener el SimpleSearchTable de las Empresas Clientes. Error:{0}", ex.Message)
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try
            Return Table
        End Function

        ''' <summary>
        ''' Produces production totals per client for a date range as two kinds of rows combined
        ''' with UNION ALL: clients whose Clave appears in the liquidation table, summed per parent,
        ''' code and name, and liquidation codes with no client at all, returned with Id 0 and
        ''' EmpresaPadre 0. Both parts keep only liquidation rows with RFCType = 2, inside the range
        ''' and, when HotelId &gt; 0, of that ComercialId. Rows are ordered by parent and then by
        ''' amount descending.
        ''' </summary>
        Public Function GetClientTreeProduction(ByVal HotelId As Integer, ByVal InitialDate As Date, ByVal FinalDate As Date) As Data.DataTable
            Dim Table As Data.DataTable = Nothing
            Try
                Dim sb As New Text.StringBuilder
                ' The liquidation table is identified by a book id held in the general
                ' configuration, read here before any table name is resolved.
                Dim oGeneralConfig As CoreFoundation.Front.EntityObjects.CLS_GeneralConfigInfo = CoreFoundation.Front.DataLayer.CLS_GeneralConfigDAL.GetEntityObject

                Dim sbWhere As New System.Text.StringBuilder
                ' sbWhere always starts with ' AND ', so it can follow both the INNER JOIN's ON
                ' condition and the RFCType test of the second part. For HotelId 3 it reads ' AND
                ' (LIQ.ComercialId = 3) AND (LIQ.CloseDate BETWEEN ... AND ...)'; for HotelId 0
                ' only the date part remains.
                If HotelId > 0 Then
                    sbWhere.Append(String.Format(" AND (LIQ.ComercialId = {0})", HotelId))
                End If
                ' BETWEEN includes both ends, and both dates are formatted with
                ' constFormatoFechaHora, so the time part of each Date takes part in the
                ' comparison as that format renders it.
                sbWhere.Append(String.Format(" AND (LIQ.CloseDate BETWEEN '{0}' AND '{1}')", Format(InitialDate, ModFunciones.constFormatoFechaHora), Format(FinalDate, ModFunciones.constFormatoFechaHora)))

                Dim oManager As New CLS_MAESTRA With {.ConnectionString = ConnectionString}
                Dim ClientTable As String = oManager.GetHeaderTableName(BookName)
                Dim LiquidationTable As String = oManager.GetHeaderTableName(oGeneralConfig.FR240010BookId)
                Dim CompanyTable As String = oManager.GetHeaderTableName(ModEnums.eEmpresa.BookName)

                sb.AppendLine("SELECT TREE.*")
                sb.AppendLine("FROM (")
                sb.AppendLine("SELECT")
                ' MIN(Id) collapses clients that share parent, Clave and NombreComercial into one
                ' row carrying the smallest id.
                sb.AppendLine(String.Format("MIN(CLIENTE.{0}) AS Id, CLIENTE.{1}, CLIENTE.{2},", ModEnums.eCliente.Id, ModEnums.eCliente.EmpresaPadre, ModEnums.eCliente.Clave))
                sb.AppendLine(String.Format("CLIENTE.{0}, SUM(LIQ.Importe) AS Importe", ModEnums.eCliente.NombreComercial))
                sb.AppendLine(String.Format("FROM {0} CLIENTE", ClientTable))
                ' The sbWhere filters sit in the ON clause of an INNER JOIN, which restricts rows
                ' the same way a WHERE would; a client with no liquidation rows in range drops out
                ' entirely.
                sb.AppendLine(String.Format("INNER JOIN {0} LIQ ON LIQ.{1} = CLIENTE.{1}{2}", LiquidationTable, ModEnums.eCliente.Clave, sbWhere.ToString))
                sb.AppendLine(String.Format("LEFT JOIN {0} EMPRESA ON EMPRESA.{1} = CLIENTE.EmpresaPadre", CompanyTable, "Empresa_id"))
                sb.AppendLine("WHERE (LIQ.RFCType = 2)")
                sb.AppendLine(String.Format("GROUP BY CLIENTE.{0}, CLIENTE.{1}, CLIENTE.{2}", ModEnums.eCliente.EmpresaPadre, ModEnums.eCliente.Clave, ModEnums.eCliente.NombreComercial))
                sb.AppendLine("UNION ALL")
                sb.AppendLine("SELECT")
                ' Unmatched codes take their Clave and NombreComercial from the liquidation rows
                ' themselves and are grouped by them.
                sb.AppendLine("0 AS Id, 0 AS EmpresaPadre, LIQ.Clave, LIQ.NombreComercial, SUM(LIQ.Importe) AS Importe")
                sb.AppendLine(String.Format("FROM {0} LIQ", LiquidationTable))
                ' NOT EXISTS keeps this part apart from the first one, so no liquidation amount is
                ' counted in both parts.
                sb.AppendLine(String.Format("WHERE NOT EXISTS (SELECT 1 FROM {0} CLIENTE WHERE CLIENTE.{1} = LIQ.{1})", ClientTable, ModEnums.eCliente.Clave))
                sb.AppendLine(String.Format("AND (LIQ.RFCType = 2){0}", sbWhere.ToString))
                sb.AppendLine("GROUP BY LIQ.Clave, LIQ.NombreComercial")
                ' Both parts return the same five columns in the same order, as UNION ALL
                ' requires; the outer SELECT applies one ORDER BY across both.
                sb.AppendLine(") TREE ORDER BY TREE.EmpresaPadre, TREE.Importe DESC")

                Table = SqlHelper.ExecuteDatatable(sb.ToString, ConnectionString)

            Catch ex As Exception
                Dim msg As String = String.Format("Ocurrio un error al obtener el arbol de clientes de produccion. Error:{0}", ex.Message)
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try
            Return Table
        End Function

        ''' <summary>
        ''' Returns active clients with an Id above zero together with parent, code, name, the
        ''' CoreBusiness column as Hotel, RFC, Etiqueta and the upper-cased state name, ordered by
        ''' name. The INNER JOINs drop any client without a matching executive, comercial or state
        ''' row. Only the eEmpresa template is checked; when it is missing the method returns
        ''' Nothing without a message or an exception.
        ''' </summary>
        Public Function GetSimpleTreeReport() As Data.DataTable
            Dim Table As Data.DataTable = Nothing
            Try
                ' HeaderTableName resolves the eEmpresa book and is used for the EJECUTIVO join;
                ' the other three table names come from Functions.GetHeaderTableName.
                Dim HeaderTableName As String = New CLS_MAESTRA With {.ConnectionString = ConnectionString}.GetHeaderTableName(ModEnums.eEmpresa.BookName)
                If Not String.IsNullOrEmpty(HeaderTableName) Then
                    Dim sb As New Text.StringBuilder
                    ' DISTINCT applies to the whole selected row; the parentheses around the Id
                    ' column do not limit it to that column.
                    sb.AppendLine(String.Format("SELECT DISTINCT(CLIENTE.{0}) AS Id,", ModEnums.eCliente.Id))
                    sb.AppendLine(String.Format("CLIENTE.{0} AS Padre,", ModEnums.eCliente.EmpresaPadre))
                    sb.AppendLine(String.Format("CLIENTE.{0} AS Clave,", ModEnums.eCliente.Clave))
                    sb.AppendLine(String.Format("CLIENTE.{0} AS NombreComercial,", ModEnums.eCliente.NombreComercial))
                    sb.AppendLine(String.Format("CLIENTE.{0} AS Hotel,", ModEnums.eCliente.CoreBusiness))
                    sb.AppendLine(String.Format("CLIENTE.{0} AS RFC,", ModEnums.eCliente.RFC))
                    sb.AppendLine(String.Format("CLIENTE.{0},", ModEnums.eCliente.Etiqueta))
                    sb.AppendLine(String.Format("UPPER(ESTADO.{0}) AS Estado", State.NameField))
                    sb.AppendLine(String.Format("FROM {0} CLIENTE", Functions.GetHeaderTableName(BookName)))
                    sb.AppendLine(String.Format("INNER JOIN {0} EJECUTIVO ON CLIENTE.{1} = EJECUTIVO.{2}", HeaderTableName, ModEnums.eCliente.EjecutivoId, "Empresa_id"))
                    sb.AppendLine(String.Format("INNER JOIN {0} COMERCIAL ON CLIENTE.{1} = COMERCIAL.{2}", Functions.GetHeaderTableName(ModEnums.eComercial.BookName), ModEnums.eCliente.ComercialId, ModEnums.eCliente.Id))
                    sb.AppendLine(String.Format("INNER JOIN {0} ESTADO ON CLIENTE.{1} = ESTADO.{2}", Functions.GetHeaderTableName(ModEnums.eEstado.BookName), ModEnums.eCliente.IdEstado, ModEnums.eCliente.Id))
                    sb.AppendLine(String.Format("WHERE CLIENTE.{0} > 0 AND CLIENTE.{1} = 1 ORDER BY CLIENTE.{2}", ModEnums.eCliente.Id, ModEnums.eCliente.IsActive, ModEnums.eCliente.NombreComercial))
                    Table = SqlHelper.ExecuteDatatable(sb.ToString, ConnectionString)
                End If
            Catch ex As Exception
                Dim msg As String = String.Format("Ocurrio un error al obtener los Clientes formateados en un ArbolSimple. Error:{0}", ex.Message)
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try
            Return Table
        End Function

        ''' <summary>
        ''' Builds a per-statistic summary of RoomTax for one hotel up to CloseDate. StatCode1 is
        ''' required and StatCode2 optional; each is looked up in the configuration table for that
        ''' hotel and the resulting count becomes a CountOrder value that selects liquidation rows.
        ''' Preconditions are checked in order, each failure throwing its own message: StatCode1
        ''' present, general configuration with Id &gt; 0, configuration and liquidation templates
        ''' found, and a count above zero for StatCode1.
        ''' </summary>
        Public Function GetStatisticReport(ByVal CloseDate As Date, ByVal HotelId As Integer, ByVal StatCode1 As String, ByVal StatCode2 As String) As Data.DataTable
            Dim Table As Data.DataTable = Nothing
            Try
                If Not String.IsNullOrEmpty(StatCode1) Then
                    Dim oGeneralConfig As CoreFoundation.Front.EntityObjects.CLS_GeneralConfigInfo = CoreFoundation.Front.DataLayer.CLS_GeneralConfigDAL.GetEntityObject
                    If oGeneralConfig.Id > 0 Then
                        Dim oManager As New CLS_MAESTRA With {.ConnectionString = ConnectionString}
                        ' Three tables come from book ids in the general configuration and three
                        ' from book names; only the configuration and liquidation names are
                        ' checked before use.
                        Dim ConfigurationTableName As String = oManager.GetHeaderTableName(oGeneralConfig.TabConfBookId)
                        Dim LiquidationTableName As String = oManager.GetHeaderTableName(oGeneralConfig.FR240010BookId)
                        Dim OriginTableName As String = oManager.GetHeaderTableName(oGeneralConfig.Tab_EstBookId)
                        Dim Path As String = oManager.GetHeaderTableName(ModEnums.ePath.BookName)
                        Dim ClientsName As String = oManager.GetHeaderTableName(BookName)
                        Dim BudgetName As String = oManager.GetHeaderTableName(ModEnums.eEmpresa.BookName)

                        If Not String.IsNullOrEmpty(ConfigurationTableName) AndAlso Not String.IsNullOrEmpty(LiquidationTableName) Then
                            ' Starts at 0 so that, when StatCode2 is empty, the test on StatValue2
                            ' below fails and no second condition is built.
                            Dim StatValue2 As Object = 0
                            ' The scalar is the number of configuration rows whose trimmed,
                            ' upper-cased DESCRIPTION equals the escaped code for BOARD_INNS =
                            ' HotelId; the argument itself is not trimmed or upper-cased. If two
                            ' rows match, the count 2 becomes 'CountOrder = 2' below.
                            Dim Result As Object = SqlHelper.ExecuteScalar(String.Format("SELECT COUNT(StatCountOrder) FROM {0} WHERE UPPER(RTRIM(LTRIM(DESCRIPTION))) = '{1}' AND BOARD_INNS = {2}", ConfigurationTableName, ModFunciones.sqlEscape(StatCode1), HotelId), ConnectionString)
                            If Not String.IsNullOrEmpty(StatCode2) Then
                                StatValue2 = SqlHelper.ExecuteScalar(String.Format("SELECT COUNT(StatCountOrder) FROM {0} WHERE UPPER(RTRIM(LTRIM(DESCRIPTION))) = '{1}' AND BOARD_INNS = {2}", ConfigurationTableName, ModFunciones.sqlEscape(StatCode2), HotelId), ConnectionString)
                            End If
                            ' A count of zero, a null or a non-numeric scalar all lead to the
                            ' statistic-not-found exception.
                            If Result IsNot Nothing AndAlso IsNumeric(Result) AndAlso CType(Result, Integer) > 0 Then
                                Dim WhereSQL As String = String.Format("CountOrder = {0}", Result)
                                Dim WhereSQL2 As String = String.Empty
                                If StatValue2 IsNot Nothing AndAlso IsNumeric(StatValue2) AndAlso CType(StatValue2, Integer) > 0 Then
                                    WhereSQL2 = String.Format("CountOrder = {0}", StatValue2)
                                End If
                                Dim StatInitialCondition As String = String.Format("({0}.{1})", LiquidationTableName, WhereSQL)
                                Dim StatTemporalCondition As String = String.Empty

                                Dim sbWhere As New System.Text.StringBuilder(String.Format("WHERE ({0})", StatInitialCondition))
                                ' sbUnion holds the CountOrder test for the first statistic and,
                                ' when present, an OR for the second; it becomes part of the
                                ' origin-table join below.
                                Dim sbUnion As New System.Text.StringBuilder(String.Format("({0}.{1})", LiquidationTableName, WhereSQL))
                                If Not String.IsNullOrEmpty(WhereSQL2) Then
                                    StatTemporalCondition = String.Format("({0}.{1})", LiquidationTableName, WhereSQL2)
                                    sbWhere.Append(String.Format(" OR ({0})", StatTemporalCondition))
                                    sbUnion.Append(String.Format(" OR ({0}.{1})", LiquidationTableName, WhereSQL2))
                                End If

                                Dim sb As New Text.StringBuilder
                                sb.AppendLine(String.Format("SELECT {0}.Codigo AS Estadistica, {1}.Descripcion AS Ruta,", OriginTableName, Path))
                                sb.AppendLine(String.Format("{0}.Presupuesto AS Presupuesto,", BudgetName))
                                ' Each SUM(CASE ...) column adds RoomTax over its own window,
                                ' drawn from rows already limited to CloseDate or earlier: Dia is
                                ' that exact date, Mes the month up to it, Anio the year up to it,
                                ' DiaAnterior the same date a year earlier and AnioAnterior the
                                ' previous year up to that date. For a CloseDate on the 15th of a
                                ' month, Mes covers days 1 to 15 of that month.
                                sb.AppendLine(String.Format("SUM(CASE WHEN {0}.CloseDate = '{1}' THEN {0}.RoomTax ELSE 0 END) AS Dia,", LiquidationTableName, Format(CloseDate, ModFunciones.constFormatoFechaHora)))
                                sb.AppendLine(String.Format("SUM(CASE WHEN MONTH({0}.CloseDate) = MONTH('{1}') AND YEAR({0}.CloseDate) = YEAR('{1}') AND {0}.CloseDate <= '{1}' THEN {0}.RoomTax ELSE 0 END) AS Mes,", LiquidationTableName, Format(CloseDate, ModFunciones.constFormatoFechaHora)))
                                sb.AppendLine(String.Format("SUM(CASE WHEN YEAR({0}.CloseDate) = YEAR('{1}') AND {0}.CloseDate <= '{1}' THEN {0}.RoomTax ELSE 0 END) AS Anio,", LiquidationTableName, Format(CloseDate, ModFunciones.constFormatoFechaHora)))
                                sb.AppendLine(String.Format("SUM(CASE WHEN {0}.CloseDate = DATEADD(YEAR, -1, '{1}') THEN {0}.RoomTax ELSE 0 END) AS DiaAnterior,", LiquidationTableName, Format(CloseDate, ModFunciones.constFormatoFechaHora)))
                                sb.AppendLine(String.Format("SUM(CASE WHEN YEAR({0}.CloseDate) = YEAR('{1}') - 1 AND {0}.CloseDate <= DATEADD(YEAR, -1, '{1}') THEN {0}.RoomTax ELSE 0 END) AS AnioAnterior,", LiquidationTableName, Format(CloseDate, ModFunciones.constFormatoFechaHora)))
                                ' Cuartos, Personas and Importe sum every row the WHERE keeps,
                                ' which is not limited to the current year; PrimerCierre and
                                ' UltimoCierre show the span those rows cover.
                                sb.AppendLine(String.Format("SUM({0}.Rooms) AS Cuartos,", LiquidationTableName))
                                sb.AppendLine(String.Format("SUM({0}.Pax) AS Personas,", LiquidationTableName))
                                sb.AppendLine(String.Format("SUM({0}.RoomTax) AS Importe,", LiquidationTableName))
                                sb.AppendLine(String.Format("MIN({0}.CloseDate) AS PrimerCierre,", LiquidationTableName))
                                sb.AppendLine(String.Format("MAX({0}.CloseDate) AS UltimoCierre", LiquidationTableName))
                                sb.AppendLine(String.Format("FROM {0}", LiquidationTableName))
                                sb.AppendLine(String.Format("LEFT JOIN {0}", OriginTableName))
                                ' The origin row of a liquidation row is the one with its Clave, for either statistic
                                ' and the hotel; every other liquidation row keeps NULL origin columns.
                                sb.AppendLine(String.Format("ON ({1}) AND ({0}.BOARD_INNS = {2}) AND ({0}.Clave = {3}.Clave)", OriginTableName, sbUnion, HotelId, LiquidationTableName))
                                sb.AppendLine(String.Format("LEFT JOIN {0}", Path))
                                ' Path rows join on Path_ENTIDADESADMON; a liquidation row without
                                ' a matching path keeps a NULL Ruta.
                                sb.AppendLine(String.Format("ON {1}.Path_ENTIDADESADMON = {0}.Path_ENTIDADESADMON", LiquidationTableName, Path))
                                ' CLIENTE is inner-joined on the origin table's Clave, so
                                ' liquidation rows whose origin columns stayed NULL never reach
                                ' the result.
                                sb.AppendLine(String.Format("INNER JOIN {0} CLIENTE", ClientsName))
                                sb.AppendLine(String.Format("ON CLIENTE.Clave = {0}.Clave", OriginTableName))
                                ' The eEmpresa table supplies Presupuesto through the client's
                                ' EmpresaPadre; a client without a matching row still appears with
                                ' a NULL budget.
                                sb.AppendLine(String.Format("LEFT JOIN {0}", BudgetName))
                                sb.AppendLine(String.Format("ON {0}.Empresa_id = CLIENTE.EmpresaPadre", BudgetName))
                                ' Only clients whose Cliente_Id belongs to an active row are
                                ' counted.
                                sb.AppendLine(String.Format("WHERE CLIENTE.Cliente_Id IN (SELECT Cliente_Id FROM {0} WHERE IsActive = 1)", ClientsName))
                                sb.AppendLine("AND")
                                sb.AppendLine(String.Format("({0}.CloseDate <= '{1}')", LiquidationTableName, Format(CloseDate, ModFunciones.constFormatoFechaHora)))
                                ' The hotel filter on liquidation rows repeats the BOARD_INNS test
                                ' of the origin join, so rows of other hotels never enter the
                                ' sums.
                                sb.AppendLine(String.Format("AND ({0}.BOARD_INNS = {1})", LiquidationTableName, HotelId))
                                ' One result row per origin Codigo, Presupuesto and path
                                ' Descripcion; rows of different clients sharing these three
                                ' values are summed together.
                                sb.AppendLine(String.Format("GROUP BY {0}.Codigo, {1}.Presupuesto, {2}.Descripcion", OriginTableName, BudgetName, Path))

                                Table = SqlHelper.ExecuteDatatable(sb.ToString, ConnectionString)
                            Else
                                Throw New Exception("No se encontró la estadística seleccionada.")
                            End If
                        Else
                            Throw New Exception("No se encontró una de las plantillas relacionadas.")
                        End If
                    Else
                        Throw New Exception("No existe la plantilla de Configuracion General.")
                    End If
                Else
                    Throw New Exception("No se proporcionaron los datos para la búsqueda.")
                End If
            Catch ex As Exception
                Dim msg As String = String.Format("Ocurrio un error al envíar el reporte resumido por Estadistica. Error:{0}", ex.Message)
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try
            Return Table
        End Function

        ''' <summary>
        ''' Shared helper that needs no instance: it reads the global configuration's
        ''' SystemConnectionString directly for both the template lookup and the query, so an
        ''' instance's ConnectionString has no effect. It returns one row per client, active or not,
        ''' whose CLAVE_CLTE_EN_UNL is NULL or empty. If the global configuration is Nothing the
        ''' call fails inside the Try and is rethrown wrapped.
        ''' </summary>
        Public Shared Function cxc_ObtenClientesSinCuenta() As Data.DataTable
            Dim Table As Data.DataTable = Nothing
            Try
                Dim HeaderTableName As String = New CLS_MAESTRA() With {.ConnectionString = LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString}.GetHeaderTableName(BookName)
                ' The table name is concatenated with & rather than String.Format; an empty name
                ' from a missing template leaves nothing after FROM, and the database error
                ' surfaces through the wrapped exception.
                Table = SqlHelper.ExecuteDatatable("SELECT Clave_Clte_en_UNL FROM " & HeaderTableName & " WHERE Clave_Clte_en_UNL IS NULL OR Clave_Clte_en_UNL = ''", LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
            Catch ex As Exception
                Dim msg As String = String.Format("Ocurrio un error al obtener los Códigos s/Cuenta. Error:{0}", ex.Message)
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try
            Return Table
        End Function

        ''' <summary>
        ''' Finds the first client whose trimmed, upper-cased RFC contains the argument and whose Id
        ''' differs from ID, i.e. another record with a similar RFC. For RFC 'ABC1' and ID 7, any
        ''' row other than 7 with 'ABC1' inside its RFC qualifies; there is no ORDER BY, so with
        ''' several candidates the database decides which comes first. No match throws, and a
        ''' missing template returns Nothing after a message box.
        ''' </summary>
        Public Function GetClient(ByVal RFC As String, ByVal ID As Integer) As CLS_ClientInfo
            Dim ClientInfo As CLS_ClientInfo = Nothing
            Try
                Dim HeaderTableName As String = New CLS_MAESTRA() With {.ConnectionString = ConnectionString}.GetHeaderTableName(BookName)
                If Not String.IsNullOrEmpty(HeaderTableName) Then
                    ' Unlike GetClient(RFC), this one uses LIKE with wildcards on both sides, and
                    ' it compares the literal column name Id against the excluded value.
                    Dim Table As Data.DataTable = SqlHelper.ExecuteDatatable(String.Format("SELECT * FROM {0} WHERE UPPER(RTRIM(LTRIM({1}))) like '%{2}%' and Id <> {3}", HeaderTableName, ModEnums.eCliente.RFC, ModFunciones.sqlEscape(RFC), ID), ConnectionString)
                    If Table IsNot Nothing AndAlso Table.Rows.Count > 0 Then
                        ClientInfo = GetClient(Table.Rows(0))
                    Else
                        Throw New Exception("No se encontro el Cliente.")
                    End If
                Else
                    MessageBox.Show(String.Format("No se encontró la plantilla {0}.", BookName))
                End If
            Catch ex As Exception
                Dim msg As String = String.Format("Ocurrio un error al obtener un Cliente. Error:{0}", ex.Message)
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try
            Return ClientInfo
        End Function
    End Class

End Namespace
