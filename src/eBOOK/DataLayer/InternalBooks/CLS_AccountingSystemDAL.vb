' Reads and writes the records of the "eAccountingSystem" book by filling SQL text templates from
' CLS_Comandos and running them through SqlHelper, or by handing column lists to the book-level
' Functions helpers. The constructor resolves the connection string and a header value once from
' the global configuration, and every template takes that header as its first argument. Read paths
' send each returned DataRow through CLS_AccountingSystemFromDB, while Insert and Update build
' matching column/value lists from the same entity. Every method except VerifyCodeField writes any
' failure's message to the console and rethrows it as a plain Exception.
Imports System.Data.SqlClient
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.InternalBooks
Imports LORVAVEX.MINETRA.CoreFoundation.Common
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer
Imports LORVAVEX.PROCNASA
Imports LORVAVEX.PROCNASA.DataAccess


Namespace eBOOK.DataLayer.InternalBooks


    Public Class CLS_AccountingSystemDAL

        ''' <summary>
        ''' Passed as the book identifier to GetHeaderTableName, InsertinBook and UpdateinBook, so
        ''' every operation in this class addresses the same book.
        ''' </summary>
        Public Const BookName As String = "eAccountingSystem"
        ''' <summary>
        ''' Stays empty unless the constructor found a configuration with a non-empty connection
        ''' string. GetEntityObjects(), Delete and GetSimpleHelpTable test it and skip their query
        ''' when it is empty, but the Id and Clave lookups and VerifyCodeField format it into their
        ''' templates without checking.
        ''' </summary>
        Dim Header As String = String.Empty

        ''' <summary>
        ''' Both ConnectionString and Header are set only when the global CONFIG exists and its
        ''' SystemConnectionString is non-empty. Otherwise ConnectionString stays Nothing and Header
        ''' stays empty, and the instance is still created without error.
        ''' </summary>
        Public Sub New()

            If [GLOBAL].CONFIG IsNot Nothing Then

                If Not String.IsNullOrEmpty([GLOBAL].CONFIG.SystemConnectionString) Then

                    ConnectionString = [GLOBAL].CONFIG.SystemConnectionString

                    ' The header is looked up only after ConnectionString is assigned, so a header
                    ' is never resolved for an instance that has no connection string.
                    Dim oMAESTRA As New CLS_MAESTRA

                    Header = oMAESTRA.GetHeaderTableName(BookName)

                End If

            End If

        End Sub

        ''' <summary>
        ''' Used by every query here except Delete, which reads
        ''' [GLOBAL].CONFIG.SystemConnectionString directly. Setting this property after
        ''' construction therefore does not change where Delete runs.
        ''' </summary>
        Public Property ConnectionString As String

        ''' <summary>
        ''' Maps one result row onto a new CLS_AccountingSystemInfo. A Nothing row yields Nothing.
        ''' Each column is copied only when it is not DBNull, so a NULL column leaves that property
        ''' at whatever default the new entity already holds. Every listed column name must be
        ''' present in the row, because indexing a DataRow by a missing name throws and this method
        ''' rethrows that failure.
        ''' </summary>
        Private Function CLS_AccountingSystemFromDB(oDataRow As DataRow) As CLS_AccountingSystemInfo

            Try


                ' Pre-set so the function returns Nothing when the row is Nothing, because the
                ' assignment at the end is skipped in that case.
                CLS_AccountingSystemFromDB = Nothing

                Dim oCLS_AccountingSystemInfo As New CLS_AccountingSystemInfo

                If oDataRow IsNot Nothing Then


                    With oCLS_AccountingSystemInfo

                        ' Values are assigned straight from the row object, relying on Visual
                        ' Basic's implicit conversion to each property's type. A column whose type
                        ' cannot convert will throw here.
                        If Not IsDBNull(oDataRow("id")) Then .Id = oDataRow("id")

                        If Not IsDBNull(oDataRow("Clave")) Then .Clave = oDataRow("Clave")
                        If Not IsDBNull(oDataRow("Nombre")) Then .Nombre = oDataRow("Nombre")
                        If Not IsDBNull(oDataRow("Descripcion")) Then .Descripcion = oDataRow("Descripcion")

                        If Not IsDBNull(oDataRow("IdBookPolizas")) Then .IdBookPolizas = oDataRow("IdBookPolizas")
                        If Not IsDBNull(oDataRow("IdBookSaldos")) Then .IdBookSaldos = oDataRow("IdBookSaldos")

                        If Not IsDBNull(oDataRow("IdBookPresupuestos")) Then .IdBookPresupuestos = oDataRow("IdBookPresupuestos")
                        If Not IsDBNull(oDataRow("IdCapturaContable")) Then .IdCapturaContable = oDataRow("IdCapturaContable")
                        If Not IsDBNull(oDataRow("IdCatalogoCuentas")) Then .IdCatalogoCuentas = oDataRow("IdCatalogoCuentas")
                        If Not IsDBNull(oDataRow("IdCatalogoDeptos")) Then .IdCatalogoDeptos = oDataRow("IdCatalogoDeptos")

                        If Not IsDBNull(oDataRow("IdBalanzaComprobacion")) Then .IdBalanzaComprobacion = oDataRow("IdBalanzaComprobacion")


                        If Not IsDBNull(oDataRow("IdPolizasPorFecha")) Then .IdPolizasPorFecha = oDataRow("IdPolizasPorFecha")

                        If Not IsDBNull(oDataRow("IdPolizasXFechaResumen")) Then .IdPolizasXFechaResumen = oDataRow("IdPolizasXFechaResumen")

                        If Not IsDBNull(oDataRow("IdAuxMensual")) Then .IdAuxMensual = oDataRow("IdAuxMensual")

                        If Not IsDBNull(oDataRow("IdAuxAnual")) Then .IdAuxAnual = oDataRow("IdAuxAnual")

                        If Not IsDBNull(oDataRow("BookRelacionCuentaDepto")) Then .BookRelacionCuentaDepto = oDataRow("BookRelacionCuentaDepto")
                        If Not IsDBNull(oDataRow("IdBalanzaComprobacionAnual")) Then .IdBalanzaComprobacionAnual = oDataRow("IdBalanzaComprobacionAnual")
                        If Not IsDBNull(oDataRow("IdAuxiliarMensualDepto")) Then .IdAuxiliarMensualDepto = oDataRow("IdAuxiliarMensualDepto")
                        If Not IsDBNull(oDataRow("IdAuxiliarMensualDeptoNivel")) Then .IdAuxiliarMensualDeptoNivel = oDataRow("IdAuxiliarMensualDeptoNivel")
                        If Not IsDBNull(oDataRow("IdAuxiliarAnualDepto")) Then .IdAuxiliarAnualDepto = oDataRow("IdAuxiliarAnualDepto")
                        If Not IsDBNull(oDataRow("IdAuxiliarAnualDeptoNivel")) Then .IdAuxiliarAnualDeptoNivel = oDataRow("IdAuxiliarAnualDeptoNivel")
                        If Not IsDBNull(oDataRow("IdPolizasXFechaResumenDepto")) Then .IdPolizasXFechaResumenDepto = oDataRow("IdPolizasXFechaResumenDepto")
                        If Not IsDBNull(oDataRow("IdEstadoResultados")) Then .IdEstadoResultados = oDataRow("IdEstadoResultados")
                        If Not IsDBNull(oDataRow("IdEstadoResultadosxDepto")) Then .IdEstadoResultadosxDepto = oDataRow("IdEstadoResultadosxDepto")
                        If Not IsDBNull(oDataRow("IdBalanceGeneral")) Then .IdBalanceGeneral = oDataRow("IdBalanceGeneral")
                        ' These column names must match the ones written by Insert and Update.
                        ' Renaming a column in only one place would silently stop it from
                        ' round-tripping.
                        If Not IsDBNull(oDataRow("EsEmpresaConsolidadora")) Then .EsEmpresaConsolidadora = oDataRow("EsEmpresaConsolidadora")

                        If Not IsDBNull(oDataRow("lBloquearEditarPolizas")) Then .lBloquearEditarPolizas = oDataRow("lBloquearEditarPolizas")

                    End With

                    ' Assigned only after every column is copied, so a conversion failure partway
                    ' through never returns a half-filled entity; the exception goes to the Catch
                    ' instead.
                    CLS_AccountingSystemFromDB = oCLS_AccountingSystemInfo

                End If

            Catch ex As Exception
                ' Only the message survives the rethrow. Callers receive a plain Exception without
                ' the original exception type, inner exception or stack trace, and this pattern
                ' repeats in every Catch below.
                Dim Message As String = ex.Message
                Console.WriteLine(Message)
                Throw New Exception(Message)

            End Try

        End Function


        ''' <summary>
        ''' Looks up one record by numeric id. Zero and negative ids return Nothing without
        ''' querying. When several rows come back, only the first one is mapped.
        ''' </summary>
        Public Function GetEntityObjects(Id As Integer) As CLS_AccountingSystemInfo
            Try

                GetEntityObjects = Nothing

                If Id > 0 Then

                    ' The id is formatted as an Integer, so it needs no quoting. Header is
                    ' inserted even when it is empty, because this overload does not test it.
                    Dim oDataTable As DataTable = SqlHelper.ExecuteDatatable(String.Format(CLS_Comandos.CLS_AccountingSystem_getEntityObject_byID, Header, Id), ConnectionString)

                    If oDataTable IsNot Nothing Then

                        If oDataTable.Rows.Count > 0 Then

                            GetEntityObjects = CLS_AccountingSystemFromDB(oDataTable.Rows(0))

                        End If

                    End If

                End If

            Catch ex As Exception
                Dim Message As String = ex.Message
                Console.WriteLine(Message)
                Throw New Exception(Message)

            End Try

        End Function

        ''' <summary>
        ''' Looks up one record by its Clave text. A null or empty Clave returns Nothing without
        ''' querying, and an empty result table also yields Nothing.
        ''' </summary>
        Public Function GetEntityObjects(Clave As String) As CLS_AccountingSystemInfo
            Try

                GetEntityObjects = Nothing

                If Not String.IsNullOrEmpty(Clave) Then

                    ' Doubles each single quote so the value can sit inside a quoted SQL literal
                    ' in the template, e.g. O'Brien becomes O''Brien.
                    Dim safeClave As String = Clave.Replace("'", "''")

                    Dim oDataTable As DataTable = SqlHelper.ExecuteDatatable(String.Format(CLS_Comandos.CLS_AccountingSystem_getEntityObject_byClave, Header, safeClave), ConnectionString)

                    If oDataTable IsNot Nothing Then

                        If oDataTable.Rows.Count > 0 Then

                            GetEntityObjects = CLS_AccountingSystemFromDB(oDataTable.Rows(0))

                        End If

                    End If

                End If

            Catch ex As Exception
                Dim Message As String = ex.Message
                Console.WriteLine(Message)
                Throw New Exception(Message)

            End Try

        End Function

        ''' <summary>
        ''' Returns every record as a list. The result is Nothing, not an empty list, when Header is
        ''' empty, when the helper returns no table, or when the table has zero rows, so callers
        ''' must check for Nothing before iterating.
        ''' </summary>
        Public Function GetEntityObjects() As List(Of CLS_AccountingSystemInfo)
            Try

                ' Guarantees Nothing on each early-out path, since listEntity is assigned to the
                ' result only after at least one row is mapped.
                GetEntityObjects = Nothing

                Dim listEntity As New List(Of CLS_AccountingSystemInfo)

                If Not String.IsNullOrEmpty(Header) Then

                    Dim oDataTable As DataTable = SqlHelper.ExecuteDatatable(String.Format(CLS_Comandos.CLS_AccountingSystem_getEntityObjects, Header), ConnectionString)

                    If oDataTable IsNot Nothing Then

                        If oDataTable.Rows.Count > 0 Then

                            ' Each row goes through CLS_AccountingSystemFromDB. Because the row is
                            ' never Nothing here, each added item is a real entity.
                            For Each oDataRow As DataRow In oDataTable.Rows

                                listEntity.Add(CLS_AccountingSystemFromDB(oDataRow))

                            Next

                            GetEntityObjects = listEntity

                        End If

                    End If


                End If

            Catch ex As Exception
                Dim Message As String = ex.Message
                Console.WriteLine(Message)
                Throw New Exception(Message)

            End Try

        End Function

        ''' <summary>
        ''' Builds the column list from the entity and returns whatever InsertinBook returns. A
        ''' Nothing entity skips the insert and returns 0, the Integer default. Id is not part of
        ''' the list, so the stored id comes from the insert helper rather than from the entity.
        ''' </summary>
        Public Function Insert(AccountingSystemInfo As CLS_AccountingSystemInfo) As Integer

            Try

                If AccountingSystemInfo IsNot Nothing Then

                    With AccountingSystemInfo

                        ' Field order and types here must stay aligned with Update and with the
                        ' column names read in CLS_AccountingSystemFromDB. Any new column has to
                        ' be added in all three places.
                        Dim fields As New List(Of Common.DataLayer.CLS_FieldValues)

                        fields.Add(New Common.DataLayer.CLS_FieldValues("Clave", .Clave, ModEnums.FieldType.Texto))

                        fields.Add(New Common.DataLayer.CLS_FieldValues("Descripcion", .Descripcion, ModEnums.FieldType.Texto))

                        fields.Add(New Common.DataLayer.CLS_FieldValues("IdBookPolizas", .IdBookPolizas, ModEnums.FieldType.Numero))
                        fields.Add(New Common.DataLayer.CLS_FieldValues("IdBookSaldos", .IdBookSaldos, ModEnums.FieldType.Numero))

                        fields.Add(New Common.DataLayer.CLS_FieldValues("IdBookPresupuestos", .IdBookPresupuestos, ModEnums.FieldType.Numero))
                        fields.Add(New Common.DataLayer.CLS_FieldValues("IdCapturaContable", .IdCapturaContable, ModEnums.FieldType.Numero))
                        fields.Add(New Common.DataLayer.CLS_FieldValues("IdCatalogoCuentas", .IdCatalogoCuentas, ModEnums.FieldType.Numero))
                        fields.Add(New Common.DataLayer.CLS_FieldValues("IdCatalogoDeptos", .IdCatalogoDeptos, ModEnums.FieldType.Numero))

                        fields.Add(New Common.DataLayer.CLS_FieldValues("Nombre", .Nombre, ModEnums.FieldType.Texto))
                        fields.Add(New Common.DataLayer.CLS_FieldValues("IdBalanzaComprobacion", .IdBalanzaComprobacion, ModEnums.FieldType.Numero))
                        fields.Add(New Common.DataLayer.CLS_FieldValues("IdPolizasPorFecha", .IdPolizasPorFecha, ModEnums.FieldType.Numero))
                        fields.Add(New Common.DataLayer.CLS_FieldValues("IdPolizasXFechaResumen", .IdPolizasXFechaResumen, ModEnums.FieldType.Numero))

                        fields.Add(New Common.DataLayer.CLS_FieldValues("IdAuxAnual", .IdAuxAnual, ModEnums.FieldType.Numero))
                        fields.Add(New Common.DataLayer.CLS_FieldValues("IdAuxMensual", .IdAuxMensual, ModEnums.FieldType.Numero))
                        fields.Add(New Common.DataLayer.CLS_FieldValues("BookRelacionCuentaDepto", .BookRelacionCuentaDepto, ModEnums.FieldType.Numero))
                        fields.Add(New Common.DataLayer.CLS_FieldValues("IdBalanzaComprobacionAnual", .IdBalanzaComprobacionAnual, ModEnums.FieldType.Numero))

                        fields.Add(New Common.DataLayer.CLS_FieldValues("IdAuxiliarMensualDepto", .IdAuxiliarMensualDepto, ModEnums.FieldType.Numero))
                        fields.Add(New Common.DataLayer.CLS_FieldValues("IdAuxiliarMensualDeptoNivel", .IdAuxiliarMensualDeptoNivel, ModEnums.FieldType.Numero))
                        fields.Add(New Common.DataLayer.CLS_FieldValues("IdAuxiliarAnualDepto", .IdAuxiliarAnualDepto, ModEnums.FieldType.Numero))
                        fields.Add(New Common.DataLayer.CLS_FieldValues("IdAuxiliarAnualDeptoNivel", .IdAuxiliarAnualDeptoNivel, ModEnums.FieldType.Numero))

                        fields.Add(New Common.DataLayer.CLS_FieldValues("IdPolizasXFechaResumenDepto", .IdPolizasXFechaResumenDepto, ModEnums.FieldType.Numero))
                        fields.Add(New Common.DataLayer.CLS_FieldValues("IdEstadoResultados", .IdEstadoResultados, ModEnums.FieldType.Numero))
                        fields.Add(New Common.DataLayer.CLS_FieldValues("IdEstadoResultadosxDepto", .IdEstadoResultadosxDepto, ModEnums.FieldType.Numero))
                        fields.Add(New Common.DataLayer.CLS_FieldValues("IdBalanceGeneral", .IdBalanceGeneral, ModEnums.FieldType.Numero))
                        ' Both flag columns are sent as Texto rather than Numero, so their values
                        ' go to the helper as text.
                        fields.Add(New Common.DataLayer.CLS_FieldValues("EsEmpresaConsolidadora", .EsEmpresaConsolidadora, ModEnums.FieldType.Texto))

                        fields.Add(New Common.DataLayer.CLS_FieldValues("lBloquearEditarPolizas", .lBloquearEditarPolizas, ModEnums.FieldType.Texto))

                        ' Passes BookName, not Header. The book helper resolves its own target
                        ' from the book name, independently of the Header this instance computed.
                        Insert = Functions.InsertinBook(BookName, fields, Nothing, ConnectionString)


                    End With

                End If

            Catch ex As Exception
                Dim Message As String = ex.Message
                Console.WriteLine(Message)
                Throw New Exception(Message)

            End Try

        End Function

        ''' <summary>
        ''' Sends the same column list as Insert, with .Id passed separately to identify the row to
        ''' change. A Nothing entity returns 0 without touching the database.
        ''' </summary>
        Public Function Update(AccountingSystemInfo As CLS_AccountingSystemInfo) As Integer

            Try

                If AccountingSystemInfo IsNot Nothing Then

                    With AccountingSystemInfo

                        Dim fields As New List(Of Common.DataLayer.CLS_FieldValues)

                        fields.Add(New Common.DataLayer.CLS_FieldValues("Clave", .Clave, ModEnums.FieldType.Texto))

                        fields.Add(New Common.DataLayer.CLS_FieldValues("Descripcion", .Descripcion, ModEnums.FieldType.Texto))

                        fields.Add(New Common.DataLayer.CLS_FieldValues("IdBookPolizas", .IdBookPolizas, ModEnums.FieldType.Numero))
                        fields.Add(New Common.DataLayer.CLS_FieldValues("IdBookSaldos", .IdBookSaldos, ModEnums.FieldType.Numero))

                        fields.Add(New Common.DataLayer.CLS_FieldValues("IdBookPresupuestos", .IdBookPresupuestos, ModEnums.FieldType.Numero))
                        fields.Add(New Common.DataLayer.CLS_FieldValues("IdCapturaContable", .IdCapturaContable, ModEnums.FieldType.Numero))
                        fields.Add(New Common.DataLayer.CLS_FieldValues("IdCatalogoCuentas", .IdCatalogoCuentas, ModEnums.FieldType.Numero))
                        fields.Add(New Common.DataLayer.CLS_FieldValues("IdCatalogoDeptos", .IdCatalogoDeptos, ModEnums.FieldType.Numero))

                        fields.Add(New Common.DataLayer.CLS_FieldValues("Nombre", .Nombre, ModEnums.FieldType.Texto))
                        fields.Add(New Common.DataLayer.CLS_FieldValues("IdBalanzaComprobacion", .IdBalanzaComprobacion, ModEnums.FieldType.Numero))
                        fields.Add(New Common.DataLayer.CLS_FieldValues("IdPolizasPorFecha", .IdPolizasPorFecha, ModEnums.FieldType.Numero))
                        fields.Add(New Common.DataLayer.CLS_FieldValues("IdPolizasXFechaResumen", .IdPolizasXFechaResumen, ModEnums.FieldType.Numero))

                        fields.Add(New Common.DataLayer.CLS_FieldValues("IdAuxAnual", .IdAuxAnual, ModEnums.FieldType.Numero))
                        fields.Add(New Common.DataLayer.CLS_FieldValues("IdAuxMensual", .IdAuxMensual, ModEnums.FieldType.Numero))
                        fields.Add(New Common.DataLayer.CLS_FieldValues("BookRelacionCuentaDepto", .BookRelacionCuentaDepto, ModEnums.FieldType.Numero))
                        fields.Add(New Common.DataLayer.CLS_FieldValues("IdBalanzaComprobacionAnual", .IdBalanzaComprobacionAnual, ModEnums.FieldType.Numero))

                        fields.Add(New Common.DataLayer.CLS_FieldValues("IdAuxiliarMensualDepto", .IdAuxiliarMensualDepto, ModEnums.FieldType.Numero))
                        fields.Add(New Common.DataLayer.CLS_FieldValues("IdAuxiliarMensualDeptoNivel", .IdAuxiliarMensualDeptoNivel, ModEnums.FieldType.Numero))
                        fields.Add(New Common.DataLayer.CLS_FieldValues("IdAuxiliarAnualDepto", .IdAuxiliarAnualDepto, ModEnums.FieldType.Numero))
                        fields.Add(New Common.DataLayer.CLS_FieldValues("IdAuxiliarAnualDeptoNivel", .IdAuxiliarAnualDeptoNivel, ModEnums.FieldType.Numero))

                        fields.Add(New Common.DataLayer.CLS_FieldValues("IdPolizasXFechaResumenDepto", .IdPolizasXFechaResumenDepto, ModEnums.FieldType.Numero))
                        fields.Add(New Common.DataLayer.CLS_FieldValues("IdEstadoResultados", .IdEstadoResultados, ModEnums.FieldType.Numero))
                        fields.Add(New Common.DataLayer.CLS_FieldValues("IdEstadoResultadosxDepto", .IdEstadoResultadosxDepto, ModEnums.FieldType.Numero))
                        fields.Add(New Common.DataLayer.CLS_FieldValues("IdBalanceGeneral", .IdBalanceGeneral, ModEnums.FieldType.Numero))
                        fields.Add(New Common.DataLayer.CLS_FieldValues("EsEmpresaConsolidadora", .EsEmpresaConsolidadora, ModEnums.FieldType.Texto))

                        fields.Add(New Common.DataLayer.CLS_FieldValues("lBloquearEditarPolizas", .lBloquearEditarPolizas, ModEnums.FieldType.Texto))


                        ' The result is whatever UpdateinBook returns. An entity whose Id was
                        ' never set is passed through as is, because this method does not check
                        ' it.
                        Update = Functions.UpdateinBook(BookName, fields, Nothing, .Id, ConnectionString)

                    End With

                End If


            Catch ex As Exception
                Dim Message As String = ex.Message
                Console.WriteLine(Message)
                Throw New Exception(Message)

            End Try

        End Function

        ''' <summary>
        ''' Returns 0 without querying when Header is empty. Otherwise it returns the number of
        ''' rows the delete template removed.
        ''' </summary>
        Public Function Delete(Id As Integer) As Integer

            Try

                ' Unlike the lookups, Delete does not check that Id is positive. Any integer,
                ' including 0 or a negative value, is formatted into the delete template.
                If Not String.IsNullOrEmpty(Header) Then

                    ' ExecuteScalar's result is converted implicitly to Integer. A result that
                    ' cannot convert throws and is rethrown through the Catch below.
                    Delete = SqlHelper.ExecuteScalar(String.Format(CLS_Comandos.CLS_AccountingSystem_DeleteEntityObject, Header, Id), [GLOBAL].CONFIG.SystemConnectionString)

                End If

            Catch ex As Exception
                Dim Message As String = ex.Message
                Console.WriteLine(Message)
                Throw New Exception(Message)

            End Try

        End Function


        ''' <summary>
        ''' Returns the table produced by the help-table template. It returns Nothing when Header is
        ''' empty, and otherwise returns whatever ExecuteDatatable returns, without mapping rows to
        ''' entities.
        ''' </summary>
        Public Function GetSimpleHelpTable() As DataTable
            Try

                GetSimpleHelpTable = Nothing

                If Not String.IsNullOrEmpty(Header) Then


                    GetSimpleHelpTable = SqlHelper.ExecuteDatatable(String.Format(CLS_Comandos.CLS_AccountingSystem_GetSimpleHelpTable, Header), ConnectionString)

                End If

            Catch ex As Exception
                Dim Message As String = ex.Message
                Console.WriteLine(Message)
                Throw New Exception(Message)

            End Try

        End Function

        ''' <summary>
        ''' Reports whether the verify template returns a value equal to Code, ignoring case. It has
        ''' no Try block, so query errors reach the caller unchanged rather than being rewrapped.
        ''' </summary>
        Public Function VerifyCodeField(Code As String) As Boolean

            ' A Nothing Code is turned into an empty string before quote-doubling, so formatting
            ' the query never fails on a null argument.
            Dim safeCode As String = If(Code, String.Empty).Replace("'", "''")

            ' The scalar result is assigned to a String. A NULL or missing result leaves theCode
            ' empty or Nothing, which the next check treats as not found.
            Dim theCode As String = SqlHelper.ExecuteScalar(String.Format(CLS_Comandos.CLS_AccountingSystem_verifiCode, Header, safeCode), ConnectionString)


            ' When nothing usable comes back, no assignment happens and the function returns its
            ' default of False.
            If Not String.IsNullOrWhiteSpace(theCode) Then

                ' Compares the original Code, not safeCode, with the stored value after
                ' upper-casing both. For example, Code "abc" against a stored "ABC" gives 0 and
                ' returns True, while a stored "ABD" returns False.
                If String.Compare(Code.ToUpper, theCode.ToUpper) = 0 Then

                    VerifyCodeField = True

                Else

                    VerifyCodeField = False

                End If

            End If

        End Function

    End Class



End Namespace
