Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.DefaultBooks
Imports LORVAVEX.PROCNASA
Imports LORVAVEX.PROCNASA.BusinessLayer
Imports LORVAVEX.PROCNASA.DataAccess

Namespace eBook.DataLayer.DefaultBooks

    ''' <summary>
    ''' Data-access class for accounting accounts. Instances are cheap to create and hold only a
    ''' book id and a connection string, so callers set BookId after construction when they need a
    ''' book other than the default one.
    ''' </summary>
    Public Class CLS_CuentaContableDAL

        ''' <summary>
        ''' Fallback book key: each lookup that builds the expression IIf(BookId &gt; 0, BookId,
        ''' BookName) passes this text whenever BookId is zero or negative. With BookId = 0 the
        ''' header table is therefore resolved from "eCuentaContable"; with BookId = 12 it is
        ''' resolved from book 12.
        ''' </summary>
        Public Const BookName As String = "eCuentaContable"
        ''' <summary>
        ''' Several methods declare a local variable with this same name, and that local shadows the
        ''' constant. Those methods use the table name resolved at run time, not this literal.
        ''' </summary>
        Public Const HeaderTableName As String = "eCuentaContable"

        ''' <summary>
        ''' Copies the system connection string only when the global configuration exists and the
        ''' string is non-empty. In any other case ConnectionString stays Nothing until a caller
        ''' assigns it, and methods that use the property will then run against no connection.
        ''' </summary>
        Public Sub New()
            If Not [GLOBAL].CONFIG Is Nothing AndAlso Not String.IsNullOrEmpty([GLOBAL].CONFIG.SystemConnectionString) Then
                Me.ConnectionString = [GLOBAL].CONFIG.SystemConnectionString.ToString
            End If
        End Sub

        ''' <summary>
        ''' Zero by default, which makes the methods fall back to the BookName constant when they
        ''' resolve the header table. A positive value selects that book's table instead.
        ''' </summary>
        Public Property BookId() As Integer
        ''' <summary>
        ''' Used by Insert, Update, GetCuentaInfo by key, the help and level queries, the relation
        ''' methods, AltaCuentaBySCR and GetCuentasContablesExt. The Id lookup, the delete methods
        ''' and the parent/sub-account lookups ignore it and use the global system connection
        ''' string.
        ''' </summary>
        Public Property ConnectionString() As String

        ''' <summary>
        ''' Shared helper that only delegates to CLS_TAB_EST.GetBindingId and returns its integer
        ''' unchanged. Its BookName parameter shadows the class constant, so the caller's value is
        ''' the one used.
        ''' </summary>
        Public Shared Function GetBindingCuentas(ByVal BookName As String, ByVal FieldName As String, ByVal FieldDescription As String) As Integer
            Dim BL_GENERAL As New CLS_TAB_EST
            Return BL_GENERAL.GetBindingId(BookName, FieldName, FieldDescription)
        End Function

        ''' <summary>
        ''' Adds a new account through SaveHeaderData and returns that call's integer result. A
        ''' Nothing argument raises an exception that the Catch below rewraps, so the caller sees
        ''' "Error al intentar guardar ... Error: El objeto {Cuenta} es requerido".
        ''' </summary>
        Public Function Insert(ByVal Cuenta As CLS_CuentaContableInfo) As Integer
            Try
                If Not Cuenta Is Nothing Then
                    ' Each entry pairs a column name with the property value and a FieldType
                    ' (Clave, Texto, Numero or SiNo). SaveHeaderData uses the FieldType to format
                    ' each value. Column names here must match the header table, and the list must
                    ' stay aligned with Update and ReadCuenta when a column is added.
                    Dim plValues As New List(Of Common.DataLayer.CLS_FieldValues)
                    With Cuenta
                        plValues.Add(New Common.DataLayer.CLS_FieldValues("CveCtaContable", .CveCtaContable, eBOOK.DataLayer.ModEnums.FieldType.Clave))
                        plValues.Add(New Common.DataLayer.CLS_FieldValues("Descripcion", .Descripcion, eBOOK.DataLayer.ModEnums.FieldType.Texto))
                        plValues.Add(New Common.DataLayer.CLS_FieldValues("TipoCuenta", .TipoCuenta, eBOOK.DataLayer.ModEnums.FieldType.Numero))
                        plValues.Add(New Common.DataLayer.CLS_FieldValues("NivelSum", .NivelSum, eBOOK.DataLayer.ModEnums.FieldType.Numero))
                        plValues.Add(New Common.DataLayer.CLS_FieldValues("CategoriaCuenta", .CategoriaCuenta, eBOOK.DataLayer.ModEnums.FieldType.Clave))
                        plValues.Add(New Common.DataLayer.CLS_FieldValues("CveCtaEquivalencia", .CveCtaEquivalencia, eBOOK.DataLayer.ModEnums.FieldType.Clave))
                        plValues.Add(New Common.DataLayer.CLS_FieldValues("CodAgrupacionSAT", .CodAgrupacionSAT, eBOOK.DataLayer.ModEnums.FieldType.Clave))
                        plValues.Add(New Common.DataLayer.CLS_FieldValues("CodigoBancoSAT", .CodigoBancoSAT, eBOOK.DataLayer.ModEnums.FieldType.Clave))
                        plValues.Add(New Common.DataLayer.CLS_FieldValues("CtaBeneficiario", .CtaBeneficiario, eBOOK.DataLayer.ModEnums.FieldType.Clave))
                        plValues.Add(New Common.DataLayer.CLS_FieldValues("IdCuentaPadre", .IdCuentaPadre, eBOOK.DataLayer.ModEnums.FieldType.Numero))
                        plValues.Add(New Common.DataLayer.CLS_FieldValues("Nivel1", .Nivel1, eBOOK.DataLayer.ModEnums.FieldType.Texto))
                        plValues.Add(New Common.DataLayer.CLS_FieldValues("Nivel2", .Nivel2, eBOOK.DataLayer.ModEnums.FieldType.Texto))
                        plValues.Add(New Common.DataLayer.CLS_FieldValues("Nivel3", .Nivel3, eBOOK.DataLayer.ModEnums.FieldType.Texto))
                        plValues.Add(New Common.DataLayer.CLS_FieldValues("Nivel4", .Nivel4, eBOOK.DataLayer.ModEnums.FieldType.Texto))
                        plValues.Add(New Common.DataLayer.CLS_FieldValues("Nivel5", .Nivel5, eBOOK.DataLayer.ModEnums.FieldType.Texto))
                        plValues.Add(New Common.DataLayer.CLS_FieldValues("Nivel6", .Nivel6, eBOOK.DataLayer.ModEnums.FieldType.Texto))
                        plValues.Add(New Common.DataLayer.CLS_FieldValues("Nivel7", .Nivel7, eBOOK.DataLayer.ModEnums.FieldType.Texto))
                        plValues.Add(New Common.DataLayer.CLS_FieldValues("Nivel8", .Nivel8, eBOOK.DataLayer.ModEnums.FieldType.Texto))
                        plValues.Add(New Common.DataLayer.CLS_FieldValues("TextoNivel1", .TextoNivel1, eBOOK.DataLayer.ModEnums.FieldType.Texto))
                        plValues.Add(New Common.DataLayer.CLS_FieldValues("TextoNivel2", .TextoNivel2, eBOOK.DataLayer.ModEnums.FieldType.Texto))
                        plValues.Add(New Common.DataLayer.CLS_FieldValues("TextoNivel3", .TextoNivel3, eBOOK.DataLayer.ModEnums.FieldType.Texto))
                        plValues.Add(New Common.DataLayer.CLS_FieldValues("TextoNivel4", .TextoNivel4, eBOOK.DataLayer.ModEnums.FieldType.Texto))
                        plValues.Add(New Common.DataLayer.CLS_FieldValues("TextoNivel5", .TextoNivel5, eBOOK.DataLayer.ModEnums.FieldType.Texto))
                        plValues.Add(New Common.DataLayer.CLS_FieldValues("TextoNivel6", .TextoNivel6, eBOOK.DataLayer.ModEnums.FieldType.Texto))
                        plValues.Add(New Common.DataLayer.CLS_FieldValues("TextoNivel7", .TextoNivel7, eBOOK.DataLayer.ModEnums.FieldType.Texto))
                        plValues.Add(New Common.DataLayer.CLS_FieldValues("TextoNivel8", .TextoNivel8, eBOOK.DataLayer.ModEnums.FieldType.Texto))
                        plValues.Add(New Common.DataLayer.CLS_FieldValues("EsDolares", .EsDolares, eBOOK.DataLayer.ModEnums.FieldType.SiNo))
                        plValues.Add(New Common.DataLayer.CLS_FieldValues("CveCtaComplementaria", .CveCtaComplementaria, eBOOK.DataLayer.ModEnums.FieldType.Texto))

                    End With

                    ' IIf returns Object, so either the integer BookId or the text key is handed
                    ' to SaveHeaderData. The third argument is left empty and no record id is
                    ' passed, which is what separates this insert call from the one in Update.
                    Return eBOOK.DataLayer.Functions.SaveHeaderData(IIf(Me.BookId > 0, Me.BookId, CLS_CuentaContableDAL.BookName), plValues, , ConnectionString)
                Else
                    Throw New Exception("El objeto {Cuenta} es requerido")
                End If
            Catch ex As Exception
                ' The original exception is reduced to its message: it is printed to the console
                ' and then rethrown inside a new plain Exception.
                Dim Message As String = String.Format("Error al intentar guardar la las cuentas contables. Error: {0}", ex.Message)
                Console.WriteLine(Message)
                Throw New Exception(Message)
            End Try
        End Function

        ''' <summary>
        ''' Same field list as Insert with the Id field placed first. It saves the existing record
        ''' identified by Cuenta.Id and returns SaveHeaderData's integer result.
        ''' </summary>
        Public Function Update(ByVal Cuenta As CLS_CuentaContableInfo) As Integer
            Try
                If Not Cuenta Is Nothing Then
                    With Cuenta
                        Dim plValues As New List(Of Common.DataLayer.CLS_FieldValues)
                        With Cuenta
                            ' The Id column is part of the value list here, unlike in Insert.
                            plValues.Add(New Common.DataLayer.CLS_FieldValues("Id", .Id, eBOOK.DataLayer.ModEnums.FieldType.Numero))
                            plValues.Add(New Common.DataLayer.CLS_FieldValues("CveCtaContable", .CveCtaContable, eBOOK.DataLayer.ModEnums.FieldType.Clave))
                            plValues.Add(New Common.DataLayer.CLS_FieldValues("Descripcion", .Descripcion, eBOOK.DataLayer.ModEnums.FieldType.Texto))
                            plValues.Add(New Common.DataLayer.CLS_FieldValues("TipoCuenta", .TipoCuenta, eBOOK.DataLayer.ModEnums.FieldType.Numero))
                            plValues.Add(New Common.DataLayer.CLS_FieldValues("NivelSum", .NivelSum, eBOOK.DataLayer.ModEnums.FieldType.Numero))
                            plValues.Add(New Common.DataLayer.CLS_FieldValues("CategoriaCuenta", .CategoriaCuenta, eBOOK.DataLayer.ModEnums.FieldType.Clave))
                            plValues.Add(New Common.DataLayer.CLS_FieldValues("CveCtaEquivalencia", .CveCtaEquivalencia, eBOOK.DataLayer.ModEnums.FieldType.Clave))
                            plValues.Add(New Common.DataLayer.CLS_FieldValues("CodAgrupacionSAT", .CodAgrupacionSAT, eBOOK.DataLayer.ModEnums.FieldType.Clave))
                            plValues.Add(New Common.DataLayer.CLS_FieldValues("CodigoBancoSAT", .CodigoBancoSAT, eBOOK.DataLayer.ModEnums.FieldType.Clave))
                            plValues.Add(New Common.DataLayer.CLS_FieldValues("CtaBeneficiario", .CtaBeneficiario, eBOOK.DataLayer.ModEnums.FieldType.Clave))
                            plValues.Add(New Common.DataLayer.CLS_FieldValues("IdCuentaPadre", .IdCuentaPadre, eBOOK.DataLayer.ModEnums.FieldType.Numero))
                            plValues.Add(New Common.DataLayer.CLS_FieldValues("Nivel1", .Nivel1, eBOOK.DataLayer.ModEnums.FieldType.Texto))
                            plValues.Add(New Common.DataLayer.CLS_FieldValues("Nivel2", .Nivel2, eBOOK.DataLayer.ModEnums.FieldType.Texto))
                            plValues.Add(New Common.DataLayer.CLS_FieldValues("Nivel3", .Nivel3, eBOOK.DataLayer.ModEnums.FieldType.Texto))
                            plValues.Add(New Common.DataLayer.CLS_FieldValues("Nivel4", .Nivel4, eBOOK.DataLayer.ModEnums.FieldType.Texto))
                            plValues.Add(New Common.DataLayer.CLS_FieldValues("Nivel5", .Nivel5, eBOOK.DataLayer.ModEnums.FieldType.Texto))
                            plValues.Add(New Common.DataLayer.CLS_FieldValues("Nivel6", .Nivel6, eBOOK.DataLayer.ModEnums.FieldType.Texto))
                            plValues.Add(New Common.DataLayer.CLS_FieldValues("Nivel7", .Nivel7, eBOOK.DataLayer.ModEnums.FieldType.Texto))
                            plValues.Add(New Common.DataLayer.CLS_FieldValues("Nivel8", .Nivel8, eBOOK.DataLayer.ModEnums.FieldType.Texto))
                            plValues.Add(New Common.DataLayer.CLS_FieldValues("TextoNivel1", .TextoNivel1, eBOOK.DataLayer.ModEnums.FieldType.Texto))
                            plValues.Add(New Common.DataLayer.CLS_FieldValues("TextoNivel2", .TextoNivel2, eBOOK.DataLayer.ModEnums.FieldType.Texto))
                            plValues.Add(New Common.DataLayer.CLS_FieldValues("TextoNivel3", .TextoNivel3, eBOOK.DataLayer.ModEnums.FieldType.Texto))
                            plValues.Add(New Common.DataLayer.CLS_FieldValues("TextoNivel4", .TextoNivel4, eBOOK.DataLayer.ModEnums.FieldType.Texto))
                            plValues.Add(New Common.DataLayer.CLS_FieldValues("TextoNivel5", .TextoNivel5, eBOOK.DataLayer.ModEnums.FieldType.Texto))
                            plValues.Add(New Common.DataLayer.CLS_FieldValues("TextoNivel6", .TextoNivel6, eBOOK.DataLayer.ModEnums.FieldType.Texto))
                            plValues.Add(New Common.DataLayer.CLS_FieldValues("TextoNivel7", .TextoNivel7, eBOOK.DataLayer.ModEnums.FieldType.Texto))
                            plValues.Add(New Common.DataLayer.CLS_FieldValues("TextoNivel8", .TextoNivel8, eBOOK.DataLayer.ModEnums.FieldType.Texto))
                            plValues.Add(New Common.DataLayer.CLS_FieldValues("EsDolares", .EsDolares, eBOOK.DataLayer.ModEnums.FieldType.SiNo))
                            plValues.Add(New Common.DataLayer.CLS_FieldValues("CveCtaComplementaria", .CveCtaComplementaria, eBOOK.DataLayer.ModEnums.FieldType.Texto))

                        End With

                        ' .Id resolves through the outer With Cuenta block. Passing it as the
                        ' extra argument makes SaveHeaderData target the existing row rather than
                        ' add one.
                        Return eBook.DataLayer.Functions.SaveHeaderData(IIf(Me.BookId > 0, Me.BookId, CLS_CuentaContableDAL.BookName), plValues, , .Id, ConnectionString)
                    End With
                Else
                    Throw New Exception("El objeto {Cuenta} es requerido")
                End If
            Catch ex As Exception
                Dim Message As String = String.Format("Error al intentar guardar la las cuentas contables. Error: {0}", ex.Message)
                Console.WriteLine(Message)
                Throw New Exception(Message)
            End Try
        End Function

        ''' <summary>
        ''' Looks up one account by its key column CveCtaContable. It returns Nothing when no row
        ''' matches; when several rows match, only the first row the database returns is mapped.
        ''' </summary>
        Public Function GetCuentaInfo(ByVal CveCtaContable As String) As CLS_CuentaContableInfo
            Dim Cuenta As CLS_CuentaContableInfo = Nothing
            Try

                Dim HeaderTableName As String = eBOOK.DataLayer.Functions.GetHeaderTableName(IIf(Me.BookId > 0, Me.BookId, CLS_CuentaContableDAL.BookName), ConnectionString)
                ' The key is escaped before being placed inside quotes. For example, O'Neil
                ' becomes O''Neil, which SQL reads back as the single value O'Neil.
                Dim dt As DataTable = SqlHelper.ExecuteDatatable(String.Format("SELECT * FROM [{0}] WHERE [{1}] = '{2}'", HeaderTableName, "CveCtaContable", EscapeSql(CveCtaContable)), ConnectionString)
                If Not dt Is Nothing AndAlso dt.Rows.Count > 0 Then
                    Cuenta = ReadCuenta(dt.Rows(0))
                End If
            Catch ex As Exception
                Dim Message As String = String.Format("Error al intentar obtener las cuentas contables. Error: {0}", ex.Message)
                Console.WriteLine(Message)
                Throw New Exception(Message)
            End Try
            Return Cuenta
        End Function

        ''' <summary>
        ''' Looks up one account by its numeric Id. Both the table-name resolution and the query use
        ''' the global system connection string, not the ConnectionString property.
        ''' </summary>
        Public Function GetCuentaInfo(ByVal Id As Integer) As CLS_CuentaContableInfo
            Dim Cuenta As CLS_CuentaContableInfo = Nothing
            Try

                Dim HeaderTableName As String = eBOOK.DataLayer.Functions.GetHeaderTableName(IIf(Me.BookId > 0, Me.BookId, CLS_CuentaContableDAL.BookName), [GLOBAL].CONFIG.SystemConnectionString)
                ' Id is an Integer, so it is formatted unquoted straight into the WHERE clause.
                Dim dt As DataTable = SqlHelper.ExecuteDatatable(String.Format("SELECT * FROM [{0}] WHERE [{1}] = {2}", HeaderTableName, "Id", Id), [GLOBAL].CONFIG.SystemConnectionString)
                If Not dt Is Nothing AndAlso dt.Rows.Count > 0 Then
                    Cuenta = ReadCuenta(dt.Rows(0))
                End If
            Catch ex As Exception
                Dim Message As String = String.Format("Error al intentar obtener las cuentas contables. Error: {0}", ex.Message)
                Console.WriteLine(Message)
                Throw New Exception(Message)
            End Try
            Return Cuenta
        End Function

        ''' <summary>
        ''' Maps one header-table row to a CLS_CuentaContableInfo. A Nothing row raises an exception
        ''' that the Catch rewraps. Because callers wrap again, a failure here surfaces with two
        ''' nested "Error al intentar obtener las cuentas contables. Error:" prefixes.
        ''' </summary>
        Private Function ReadCuenta(ByVal dr As DataRow) As CLS_CuentaContableInfo
            Try
                If Not dr Is Nothing Then
                    Dim oCuenta As New CLS_CuentaContableInfo()
                    With oCuenta
                        ' Id, TipoCuenta and NivelSum are assigned only when not DBNull, so a NULL
                        ' column leaves the property at its default value instead of failing the
                        ' conversion.
                        If Not IsDBNull(dr("Id")) Then .Id = dr("Id")
                        ' Text columns go through ToString, which turns DBNull into an empty
                        ' string. NULL and empty values therefore read back alike.
                        .CveCtaContable = dr("CveCtaContable").ToString
                        .Descripcion = dr("Descripcion").ToString
                        If Not IsDBNull(dr("TipoCuenta")) Then .TipoCuenta = dr("TipoCuenta")
                        If Not IsDBNull(dr("NivelSum")) Then .NivelSum = dr("NivelSum")
                        .CategoriaCuenta = dr("CategoriaCuenta").ToString
                        .CveCtaEquivalencia = dr("CveCtaEquivalencia").ToString
                        .CodAgrupacionSAT = dr("CodAgrupacionSAT").ToString
                        .CodigoBancoSAT = dr("CodigoBancoSAT").ToString
                        ' Only CtaBeneficiario is trimmed, so trailing spaces stored in that
                        ' column never reach the object.
                        .CtaBeneficiario = dr("CtaBeneficiario").ToString.Trim()
                        .Nivel1 = dr("Nivel1").ToString
                        .Nivel2 = dr("Nivel2").ToString
                        .Nivel3 = dr("Nivel3").ToString
                        .Nivel4 = dr("Nivel4").ToString
                        .Nivel5 = dr("Nivel5").ToString
                        .Nivel6 = dr("Nivel6").ToString
                        .Nivel7 = dr("Nivel7").ToString
                        .Nivel8 = dr("Nivel8").ToString
                        .TextoNivel1 = dr("TextoNivel1").ToString
                        .TextoNivel2 = dr("TextoNivel2").ToString
                        .TextoNivel3 = dr("TextoNivel3").ToString
                        .TextoNivel4 = dr("TextoNivel4").ToString
                        .TextoNivel5 = dr("TextoNivel5").ToString
                        .TextoNivel6 = dr("TextoNivel6").ToString
                        .TextoNivel7 = dr("TextoNivel7").ToString
                        .TextoNivel8 = dr("TextoNivel8").ToString

                        ' These three columns are assigned through their string form and only when
                        ' the column is not DBNull; otherwise the property keeps its default.
                        If Not IsDBNull(dr("IdCuentaPadre")) Then .IdCuentaPadre = dr("IdCuentaPadre").ToString
                        If Not IsDBNull(dr("EsDolares")) Then .EsDolares = dr("EsDolares").ToString

                        If Not IsDBNull(dr("CveCtaComplementaria")) Then .CveCtaComplementaria = dr("CveCtaComplementaria").ToString

                    End With

                    Return oCuenta

                Else
                    Throw New Exception("El objeto DataRow es requerido")
                End If
            Catch ex As Exception
                Dim Message As String = String.Format("Error al intentar obtener las cuentas contables. Error: {0}", ex.Message)
                Console.WriteLine(Message)
                Throw New Exception(Message)
            End Try
        End Function

        ''' <summary>
        ''' Returns every row and column of the resolved header table, with no filter or ordering.
        ''' Callers use it as a full account list.
        ''' </summary>
        Public Function GetSimpleHelpTable() As DataTable
            Try
                Dim HeaderTableName As String = eBOOK.DataLayer.Functions.GetHeaderTableName(IIf(Me.BookId > 0, Me.BookId, CLS_CuentaContableDAL.BookName), ConnectionString)
                Return SqlHelper.ExecuteDatatable(String.Format("SELECT * FROM [{0}]", HeaderTableName), ConnectionString)
            Catch ex As Exception
                Dim Message As String = String.Format("Error al intentar obtener las cuentas contables. Error: {0}", ex.Message)
                Console.WriteLine(Message)
                Throw New Exception(Message)
            End Try

        End Function

        ''' <summary>
        ''' Returns all accounts whose NivelSum equals Nivel, sorted by CveCtaContable. Nivel is an
        ''' Integer written unquoted into the SQL.
        ''' </summary>
        Public Function GetCuentasNivelX(ByVal Nivel As Integer) As DataTable
            Try
                Dim HeaderTableName As String = eBOOK.DataLayer.Functions.GetHeaderTableName(IIf(Me.BookId > 0, Me.BookId, CLS_CuentaContableDAL.BookName), ConnectionString)
                Return SqlHelper.ExecuteDatatable(String.Format("SELECT * FROM [{0}] WHERE [NivelSum] = {1} ORDER BY [CveCtaContable]", HeaderTableName, Nivel), ConnectionString)
            Catch ex As Exception
                Dim Message As String = String.Format("Error al intentar obtener las cuentas contables nivel X. Error: {0}", ex.Message)
                Console.WriteLine(Message)
                Throw New Exception(Message)
            End Try
        End Function

        ''' <summary>
        ''' Resolves the table from the BookId argument, which shadows the BookId property. It
        ''' returns accounts with NivelSum = 8 sorted by key, or Nothing when no table name comes
        ''' back. It has no Try block, so errors reach the caller unwrapped.
        ''' </summary>
        Public Function GetCuentasNivel8(ByVal BookId As Integer) As DataTable
            Dim HeaderTableName As String = eBOOK.DataLayer.Functions.GetHeaderTableName(BookId, ConnectionString)
            If Not String.IsNullOrEmpty(HeaderTableName) Then
                Return SqlHelper.ExecuteDatatable(String.Format("SELECT * FROM [{0}] WHERE [{1}] = 8 ORDER BY [CveCtaContable]", HeaderTableName, "NivelSum"), ConnectionString)
            End If
            Return Nothing

        End Function

        ''' <summary>
        ''' Always resolves the table from the BookName constant and ignores BookId. It finds the
        ''' parent's Id by key and then returns the rows pointing at it. It returns Nothing when the
        ''' table name is empty or the parent key does not exist.
        ''' </summary>
        Public Function GetCuentasByCtaPadre(ByVal CtaPadre As String) As DataTable
            Dim HeaderTableName As String = eBOOK.DataLayer.Functions.GetHeaderTableName(CLS_CuentaContableDAL.BookName, ConnectionString)
            If Not String.IsNullOrEmpty(HeaderTableName) Then
                Dim CtaPadre_DT As DataTable
                ' First step: turn the parent key into its Id, because children store the parent's
                ' Id in IdCuentaPadre, not its key.
                CtaPadre_DT = SqlHelper.ExecuteDatatable(String.Format("SELECT Id FROM [{0}] WHERE [{1}] = '{2}'", HeaderTableName, "CveCtaContable", EscapeSql(CtaPadre)), ConnectionString)
                If CtaPadre_DT IsNot Nothing AndAlso CtaPadre_DT.Rows.Count > 0 Then
                    ' Second step: children of that Id sorted by key. For example, a parent with
                    ' Id 57 returns the rows whose IdCuentaPadre is '57'.
                    Return SqlHelper.ExecuteDatatable(String.Format("SELECT * FROM [{0}] WHERE [{1}] = '{2}' ORDER BY [CveCtaContable]", HeaderTableName, "IdCuentaPadre", CtaPadre_DT.Rows(0)("Id")), ConnectionString)
                End If
            End If
            Return Nothing
        End Function

        ''' <summary>
        ''' Exact, escaped match on Descripcion against the table resolved from the BookName
        ''' constant. It returns Nothing when no table name is resolved.
        ''' </summary>
        Public Function GetCuentaByDescripcion(Descripcion As String) As DataTable
            Dim HeaderTableName As String = eBOOK.DataLayer.Functions.GetHeaderTableName(CLS_CuentaContableDAL.BookName, ConnectionString)
            If Not String.IsNullOrEmpty(HeaderTableName) Then
                Return SqlHelper.ExecuteDatatable(String.Format("SELECT * FROM [{0}] WHERE [{1}] = '{2}'", HeaderTableName, "Descripcion", EscapeSql(Descripcion)), ConnectionString)
            End If

            Return Nothing
        End Function

        ''' <summary>
        ''' Deletes one account by key only when no other account names it as parent, and returns
        ''' the number of rows deleted. Its queries name the eCuentaContable table directly and use
        ''' the global connection string.
        ''' </summary>
        Public Function DeleteCuenta(CveCtaContable As String) As Integer
            Dim i As Integer = 0
            Try
                Dim HeaderTableName As String = eBOOK.DataLayer.Functions.GetHeaderTableName(IIf(Me.BookId > 0, Me.BookId, CLS_CuentaContableDAL.BookName), [GLOBAL].CONFIG.SystemConnectionString)
                ' Accounts with TipoCuenta 8 take the first branch and all other types take the
                ' second. Both branches check for child accounts before deleting, but they report
                ' a conflict differently.
                If CInt(SqlHelper.ExecuteScalar(String.Format("select TipoCuenta from eCuentaContable where CveCtaContable = '{0}'", EscapeSql(CveCtaContable)), [GLOBAL].CONFIG.SystemConnectionString)) = 8 Then
                    ' The subquery turns the key into its Id inside SQL, so this single query
                    ' returns the children of the account.
                    Dim dr As DataTable = SqlHelper.ExecuteDatatable(String.Format("SELECT * FROM [eCuentaContable] WHERE [IdCuentaPadre] IN (SELECT [Id] FROM [eCuentaContable] WHERE [CveCtaContable] = '{0}')", EscapeSql(CveCtaContable)), [GLOBAL].CONFIG.SystemConnectionString)
                    If dr Is Nothing Or dr.Rows.Count <= 0 Then
                        i = SqlHelper.ExecuteNonQuery(String.Format("DELETE FROM [eCuentaContable] WHERE [CveCtaContable] = '{0}'", EscapeSql(CveCtaContable)), [GLOBAL].CONFIG.SystemConnectionString)
                    Else
                        ' Lists each blocking child as "Cta: key - Descripcion text", one per
                        ' line, so the error message shows the user which accounts to remove
                        ' first.
                        Dim sb As New System.Text.StringBuilder
                        For Each row As DataRow In dr.Rows
                            sb.AppendLine(String.Format("Cta: {0} - Descripcion {1}", row("CveCtaContable"), row("Descripcion")))
                        Next
                        Throw New Exception(String.Format("{0}{1}", "No se puede eliminar la siguiente cuenta: ", sb.ToString))
                    End If
                Else
                    ' Non-8 path: fetch the Id first and then look for children in a separate
                    ' query. Any child found produces a generic message without the list of
                    ' children.
                    Dim id As Integer = SqlHelper.ExecuteScalar(String.Format("SELECT [Id] FROM [eCuentaContable] WHERE [CveCtaContable] = '{0}'", EscapeSql(CveCtaContable)), [GLOBAL].CONFIG.SystemConnectionString)
                    Dim dr As DataTable = SqlHelper.ExecuteDatatable(String.Format("SELECT * FROM [eCuentaContable] WHERE [IdCuentaPadre] = '{0}'", id), [GLOBAL].CONFIG.SystemConnectionString)
                    If Not dr Is Nothing AndAlso dr.Rows.Count > 0 Then
                        Throw New Exception(String.Format("No se puede eliminar la cuenta ya que tiene registros relacionados"))
                    Else
                        i = SqlHelper.ExecuteNonQuery(String.Format("DELETE FROM [eCuentaContable] WHERE [CveCtaContable] = '{0}'", EscapeSql(CveCtaContable)), [GLOBAL].CONFIG.SystemConnectionString)
                    End If
                End If
            Catch ex As Exception
                Dim Message As String = String.Format("Error al intentar desRow la cuenta. Error: {0}", ex.Message)
                Console.WriteLine(Message)
                Throw New Exception(Message)
            End Try

            ' Holds the ExecuteNonQuery row count from whichever branch deleted. It stays 0 only
            ' if the delete matched no row.
            Return i

        End Function

        ''' <summary>
        ''' Deletes an account by key after a dependency check. For TipoCuenta 8 the check depends
        ''' on IsAccountingCatalog: catalog accounts are tested against the tables named in the
        ''' account-types book, and other accounts by the 021 rule and a child lookup. Every other
        ''' type uses the same child check as DeleteCuenta. It returns the number of rows deleted.
        ''' </summary>
        Public Function DeleteCuentaCatalogo(ByVal CveCtaContable As String, ByVal IsAccountingCatalog As Boolean) As Integer

            Dim TiposCtaTableName As String
            Dim TiposCtaTable As DataTable
            Dim i As Integer

            Dim SentenceSELECT, SentenceSELECT_fk_tcp, HeaderTableName As String

            Dim dr As DataTable = Nothing
            Dim dr1 As DataTable = Nothing

            Dim drTiposCtaAnteriores As DataTable = Nothing
            Dim drTiposCtaSiguientes As DataTable = Nothing

            Dim i_tcp_validandoCuentaContable As Integer

            i = 0

            Try

                'Consultando el TipoCta de la Cuenta ha eliminar

                HeaderTableName = eBOOK.DataLayer.Functions.GetHeaderTableName(IIf(Me.BookId > 0, Me.BookId, CLS_CuentaContableDAL.BookName), [GLOBAL].CONFIG.SystemConnectionString)

                ' Reads the account's TipoCuenta from the resolved table. This statement also
                ' stays in SentenceSELECT when the types table below returns no rows, and in that
                ' case the query after the If re-runs this lookup.
                SentenceSELECT = String.Format("SELECT TipoCuenta FROM [{0}] WHERE CveCtaContable = '{1}'", HeaderTableName, EscapeSql(CveCtaContable))

                If CInt(SqlHelper.ExecuteScalar(SentenceSELECT, [GLOBAL].CONFIG.SystemConnectionString)) = 8 Then

                    ' BookName_TiposCtaPrim identifies the book whose table lists the account
                    ' types. The rows are read in Id order, and each row supplies an AltTableName
                    ' and an FkTableName.
                    TiposCtaTableName = eBOOK.DataLayer.Functions.GetHeaderTableName(BookName_TiposCtaPrim)

                    Dim SentenceSELECT_tcp As String
                    SentenceSELECT_tcp = String.Format("SELECT * FROM {0} order by Id", TiposCtaTableName)
                    TiposCtaTable = New DataTable()
                    SentenceSELECT_fk_tcp = String.Empty
                    TiposCtaTable = SqlHelper.ExecuteDatatable(SentenceSELECT_tcp, [GLOBAL].CONFIG.SystemConnectionString)
                    If Not TiposCtaTable Is Nothing AndAlso TiposCtaTable.Rows.Count > 0 Then

                        'Iniciando Sentence
                        SentenceSELECT = String.Empty

                        drTiposCtaAnteriores = New DataTable()
                        drTiposCtaSiguientes = New DataTable()

                        If IsAccountingCatalog Then
                            ' Condiciones especiales cuando la cuenta es de Catalogo de Contabilidad
                            For i_tcp_validandoCuentaContable = 0 To TiposCtaTable.Rows.Count - 1

                                ' For each type row, reads the table named in AltTableName. If it
                                ' has rows, its first row's NombreCampo gives the eCuentaContable
                                ' column to compare with the key, and that SELECT is appended to
                                ' SentenceSELECT.
                                drTiposCtaAnteriores = SqlHelper.ExecuteDatatable("SELECT * FROM " & TiposCtaTable.Rows(i_tcp_validandoCuentaContable)("AltTableName").ToString, [GLOBAL].CONFIG.SystemConnectionString)

                                If drTiposCtaAnteriores.Rows.Count > 0 Then
                                    ' Queries are joined with UNION, so every type table adds one
                                    ' SELECT. For example, two qualifying types give "SELECT ...
                                    ' WHERE A = 'k' UNION SELECT ... WHERE B = 'k'".
                                    If SentenceSELECT <> String.Empty Then
                                        SentenceSELECT += " UNION "
                                    End If
                                    SentenceSELECT += String.Format("SELECT CveCtaContable, Descripcion FROM eCuentaContable WHERE {0} = '{1}'", drTiposCtaAnteriores.Rows(0)("NombreCampo").ToString, EscapeSql(CveCtaContable))
                                End If

                                ' Same pattern for FkTableName. The results go into the separate
                                ' SentenceSELECT_fk_tcp query, whose matches later block the
                                ' delete with the "already used in the catalog" message.
                                drTiposCtaSiguientes = SqlHelper.ExecuteDatatable("SELECT * FROM " & TiposCtaTable.Rows(i_tcp_validandoCuentaContable)("FkTableName").ToString, [GLOBAL].CONFIG.SystemConnectionString)

                                If drTiposCtaSiguientes.Rows.Count > 0 Then
                                    If SentenceSELECT_fk_tcp <> String.Empty Then
                                        SentenceSELECT_fk_tcp += " UNION "
                                    End If
                                    SentenceSELECT_fk_tcp += String.Format("SELECT CveCtaContable FROM eCuentaContable WHERE {0} = '{1}'", drTiposCtaSiguientes.Rows(0)("NombreCampo").ToString, EscapeSql(CveCtaContable))
                                End If

                            Next
                        Else
                            ' Outside the accounting catalog, the key 021 is refused outright. The
                            ' key is trimmed before the comparison, so " 021 " is refused as well.
                            If CveCtaContable.Trim() = "021" Then
                                Throw New Exception(String.Format("No se puede eliminar una cuenta contable de tipo 021"))
                            Else
                                ' This path compares IdCuentaPadre with the escaped key text
                                ' itself, not with an Id obtained by a lookup.
                                SentenceSELECT = String.Format("SELECT CveCtaContable FROM eCuentaContable WHERE IdCuentaPadre = '{0}'", EscapeSql(CveCtaContable))
                            End If
                        End If

                    End If

                    ' SentenceSELECT's rows are blocking dependents. The second query runs only
                    ' when at least one FkTableName table produced a clause.
                    dr = SqlHelper.ExecuteDatatable(SentenceSELECT, [GLOBAL].CONFIG.SystemConnectionString)

                    If Not String.IsNullOrEmpty(SentenceSELECT_fk_tcp) Then
                        dr1 = SqlHelper.ExecuteDatatable(SentenceSELECT_fk_tcp, [GLOBAL].CONFIG.SystemConnectionString)
                    End If

                    ' Deletes only when both result sets are empty. A non-empty second query takes
                    ' priority over the first query's per-account listing only when the first
                    ' query is empty.
                    If dr Is Nothing OrElse dr.Rows.Count <= 0 Then

                        If dr1 Is Nothing OrElse dr1.Rows.Count <= 0 Then

                            SentenceSELECT = String.Format("DELETE FROM [{0}] WHERE CveCtaContable = '{1}'", HeaderTableName, EscapeSql(CveCtaContable))
                            i = SqlHelper.ExecuteNonQuery(SentenceSELECT, [GLOBAL].CONFIG.SystemConnectionString)

                        Else
                            Throw New Exception("No se puede eliminar la cuenta contable ya que ya fue utilizada en el catalogo contable y no se encuentra disponible")

                        End If
                    Else

                        ' Catalog deletes list the blocking accounts by key and description, which
                        ' is why the catalog queries also select Descripcion. Other deletes get a
                        ' generic message.
                        If IsAccountingCatalog Then

                            Dim sb As New System.Text.StringBuilder

                            For Each row As DataRow In dr.Rows
                                sb.AppendLine(String.Format("Cta: {0} - Descripcion {1}", row("CveCtaContable"), row("Descripcion")))
                            Next

                            Throw New Exception(String.Format("{0}{1}", "No se puede eliminar la siguiente cuenta: ", sb.ToString))

                        Else
                            Throw New Exception("No se puede eliminar la cuenta contable ya que tiene registros relacionados")

                        End If

                    End If

                Else

                    ' For any TipoCuenta other than 8, the account's Id is fetched and child rows
                    ' are looked up by IdCuentaPadre before the delete, using the resolved table
                    ' name.
                    SentenceSELECT = String.Format("SELECT Id FROM [{0}] WHERE CveCtaContable = '{1}'", HeaderTableName, EscapeSql(CveCtaContable))

                    Dim id As Integer = SqlHelper.ExecuteScalar(SentenceSELECT, [GLOBAL].CONFIG.SystemConnectionString)

                    SentenceSELECT = String.Format("SELECT CveCtaContable FROM [{0}] WHERE IdCuentaPadre = '{1}'", HeaderTableName, id)

                    dr = SqlHelper.ExecuteDatatable(SentenceSELECT, [GLOBAL].CONFIG.SystemConnectionString)

                    If Not dr Is Nothing AndAlso dr.Rows.Count > 0 Then

                        Throw New Exception(String.Format("No se puede eliminar la cuenta contable ya que tiene registros relacionados"))

                    Else

                        SentenceSELECT = String.Format("DELETE FROM [{0}] WHERE CveCtaContable = '{1}'", HeaderTableName, EscapeSql(CveCtaContable))
                        i = SqlHelper.ExecuteNonQuery(SentenceSELECT, [GLOBAL].CONFIG.SystemConnectionString)

                    End If

                End If

            Catch ex As Exception
                Dim Message As String = String.Format("Error al intentar desRow la cuenta. Error: {0}", ex.Message)
                Console.WriteLine(Message)
                Throw New Exception(Message)
            End Try

            Return i

        End Function

        ''' <summary>
        ''' Returns the trimmed key when an account with that key exists at NivelSum = Nivel, and an
        ''' empty string otherwise. It does not walk to a different account.
        ''' </summary>
        Public Function GetCuentaPadre(ByVal CveCtaContable As String, ByVal Nivel As Integer) As String
            Dim Cta As String = String.Empty
            Try

                Dim _cta As String = String.Empty
                Dim dt As DataTable = Nothing
                Dim HeaderTableName As String = eBOOK.DataLayer.Functions.GetHeaderTableName(IIf(Me.BookId > 0, Me.BookId, CLS_CuentaContableDAL.BookName), [GLOBAL].CONFIG.SystemConnectionString)
                ' The filter pins a single key and a single level, so ORDER BY NivelSum does not
                ' change which row comes first.
                dt = SqlHelper.ExecuteDatatable("SELECT * FROM [" & HeaderTableName & String.Format("] WHERE [CveCtaContable] = '{0}' AND [NivelSum] = {1}", EscapeSql(CveCtaContable), Nivel) & " ORDER BY [NivelSum]", [GLOBAL].CONFIG.SystemConnectionString)


                If Not dt Is Nothing AndAlso dt.Rows.Count > 0 Then
                    _cta = dt.Rows(0)("CveCtaContable").ToString.Trim
                End If
                Cta = _cta

            Catch ex As Exception
                Dim Message As String = String.Format("Error al intentar desRow la cuenta. Error: {0}", ex.Message)
                Console.WriteLine(Message)
                Throw New Exception(Message)
            End Try
            Return Cta
        End Function

        ''' <summary>
        ''' Returns the detail rows of the relation book that belong to an existing header row,
        ''' ordered by Id. A book id of zero or less throws right away, and errors are not wrapped.
        ''' </summary>
        Public Function GetRelacionCuentaDepto(ByVal BookRelacionCuentaDepto As Integer) As DataTable
            If BookRelacionCuentaDepto > 0 Then
                Dim BL_CUENTAS As New eBOOK.DataLayer.CLS_MAESTRA
                Dim HeaderTableName As String = BL_CUENTAS.GetHeaderTableName(BookRelacionCuentaDepto)
                Dim DetailTableName As String = BL_CUENTAS.GetDetailTableName(BookRelacionCuentaDepto)

                ' The IN subquery drops detail rows whose IdHeader no longer exists in the header
                ' table.
                Return SqlHelper.ExecuteDatatable(String.Format("SELECT * FROM [{0}] WHERE [IdHeader] IN (SELECT [Id] FROM [{1}]) ORDER BY [Id]", DetailTableName, HeaderTableName), ConnectionString)
            Else
                Throw New Exception("El libro de {RELACION DE CUENTAS VS DEPARTAMENTOS} es requerido")
            End If
        End Function

        ''' <summary>
        ''' Syncs the account/department relation for each given row, where each Boolean column of
        ''' the row stands for one department. Rows are processed one by one, each in its own
        ''' statements, and the method returns True whenever it finishes. A Nothing or empty array
        ''' does nothing.
        ''' </summary>
        Public Function SaveRelacionCuentaDepto(ByVal Rows() As DataRow, ByVal BookRelacionCuentaDepto As Integer) As Boolean
            If Not Rows Is Nothing AndAlso Rows.Length > 0 Then
                Dim BL_CUENTAS As New eBOOK.DataLayer.CLS_MAESTRA
                Dim HeaderTableName As String = BL_CUENTAS.GetHeaderTableName(BookRelacionCuentaDepto)
                Dim DetailTableName As String = BL_CUENTAS.GetDetailTableName(BookRelacionCuentaDepto)
                Dim Sentence As New System.Text.StringBuilder

                For Each dr As DataRow In Rows
                    Sentence.Clear()
                    ' IsAllFalse returns True when at least one Boolean column is True. This
                    ' branch therefore handles rows with no True flag: it deletes the header and
                    ' its details for that CveCtaPadre.
                    If Not IsAllFalse(dr) Then
                        ' The detail rows are deleted before the header rows, because the detail
                        ' delete finds its rows through the header's Id.
                        Sentence.AppendLine(String.Format("DELETE [{0}] WHERE [IdHeader] IN (SELECT [Id] FROM [{1}] WHERE [CveCtaPadre] = '{2}')", DetailTableName, HeaderTableName, EscapeSql(dr("CveCtaPadre").ToString.Trim)))
                        Sentence.AppendLine(String.Format("DELETE [{0}] WHERE [CveCtaPadre] = '{1}'", HeaderTableName, EscapeSql(dr("CveCtaPadre").ToString.Trim)))
                        SqlHelper.ExecuteNonQuery(Sentence.ToString, ConnectionString)
                    Else
                        ' Creates the header row for CveCtaPadre only if it is missing, so the
                        ' header Id stays stable across saves.
                        Sentence.AppendLine(String.Format("IF NOT EXISTS (SELECT [Id] FROM [{0}] WHERE [CveCtaPadre] = '{1}')", HeaderTableName, EscapeSql(dr("CveCtaPadre").ToString.Trim)))
                        Sentence.AppendLine(String.Format("    INSERT INTO [{0}] ([CveCtaPadre]) VALUES ('{1}')", HeaderTableName, EscapeSql(dr("CveCtaPadre").ToString.Trim)))
                        ' Inside one transaction, @Id is set to the header Id, the eBookTables
                        ' rows and detail rows for that header are cleared, and @Id is returned as
                        ' the scalar result.
                        Sentence.AppendLine(vbCrLf & "Begin Tran" & vbCrLf)
                        Sentence.AppendLine("-- Objetos de BD" & vbCrLf)
                        Sentence.AppendLine("DECLARE @Id int")
                        Sentence.AppendLine(String.Format("DECLARE @BookId int = {0}", BookRelacionCuentaDepto))
                        ' Only the {0} and {2} placeholders are used: the table name and the
                        ' escaped CveCtaPadre.
                        Sentence.AppendLine(String.Format("SET @Id = (SELECT [Id] FROM [{0}] WHERE [CveCtaPadre] = '{2}')", HeaderTableName, BookRelacionCuentaDepto, EscapeSql(dr("CveCtaPadre").ToString.Trim)))
                        Sentence.AppendLine(String.Format("DELETE FROM eBookTables WHERE BookID = {0} AND ParentTableDetailId = @Id DELETE [{1}] WHERE [IdHeader] = @Id", BookRelacionCuentaDepto, DetailTableName))
                        Sentence.AppendLine("SELECT @Id")
                        Sentence.AppendLine(vbCrLf & "Commit")

                        Dim _Id = SqlHelper.ExecuteScalar(Sentence.ToString(), ConnectionString)
                        ' The per-department statements are built only when a positive numeric
                        ' header Id came back.
                        If _Id IsNot Nothing AndAlso IsNumeric(_Id) AndAlso (CInt(_Id) > 0) Then
                            Sentence = New Text.StringBuilder()


                            For Each dc As DataColumn In dr.Table.Columns
                                If GetType(Boolean).Equals(dc.DataType) Then
                                    If Not IsDBNull(dr(dc)) AndAlso dr(dc) = True Then
                                        ' For each True Boolean column, one detail row is added
                                        ' whose CveCtaPadre holds the column name, together with
                                        ' one eBookTables row. For example, with book 40, header 7
                                        ' and column VENTAS, that row gets the name
                                        ' eCtaDepto_40_VENTAS and the filter (Depto = 'VENTAS').
                                        Sentence.AppendLine(String.Format("INSERT INTO [{0}] ([IdHeader], [CveCtaPadre]) VALUES ({2}, '{1}')", DetailTableName, dc.ColumnName, CInt(_Id)))
                                        ' Quotes are doubled in the format string so that the
                                        ' FilterSQL literal keeps its inner quotes when SQL parses
                                        ' it.
                                        Sentence.AppendLine(String.Format("INSERT INTO eBookTables ([ParentTableDetailId], [BookId], [TableDetailName], [Titulo], [FilterSQL]) VALUES ({2}, {1}, 'eCtaDepto_{1}_{3}', 'Cuentas Contables Depto. {3}', '(Depto = ''{3}'')')", DetailTableName, BookRelacionCuentaDepto, CInt(_Id), dc.ColumnName))
                                    Else
                                        Sentence.AppendLine(String.Format("UPDATE [{0}] SET [Descripcion] = '{2}' WHERE [IdHeader] = {1} AND [CveCtaPadre] = '{2}'", DetailTableName, CInt(_Id), dc.ColumnName))
                                    End If
                                End If
                            Next

                            SqlHelper.ExecuteNonQuery(Sentence.ToString, ConnectionString)
                        End If

                    End If
                Next
            End If

            Return True
        End Function

        ''' <summary>
        ''' Returns True as soon as any Boolean-typed column holds True, and False when none does or
        ''' when the table has no Boolean columns. Columns of other types are skipped.
        ''' </summary>
        Private Function IsAllFalse(ByVal dr As DataRow) As Boolean
            For Each dc As DataColumn In dr.Table.Columns
                If GetType(Boolean).Equals(dc.DataType) AndAlso dr(dc) Then Return True
            Next

            Return False
        End Function

        ''' <summary>
        ''' Recreates the stored procedure spRecalculaNiveles from the CreateRecalculaNiveles
        ''' resource script. It returns True unless a call throws.
        ''' </summary>
        Public Function CreateActualizaNivelesCuenta() As Boolean
            ' The procedure is dropped first so that re-running the creation script does not fail
            ' because the procedure already exists.
            SqlHelper.DropProcedure("spRecalculaNiveles")
            SqlHelper.ExecuteNonQuery(My.Resources.CreateRecalculaNiveles, [GLOBAL].CONFIG.SystemConnectionString)
            Return True
        End Function

        ''' <summary>
        ''' Returns the trimmed key of the first child of CveCtaMayor at level NivelCtaMayor, or an
        ''' empty string when there is none. The parent key is escaped; the level is concatenated as
        ''' text.
        ''' </summary>
        Public Function obtieneSiguienteCtaDeMayor(ByVal CveCtaMayor As Object, ByVal NivelCtaMayor As Object) As String
            Dim Cta As String
            Try
                Dim _ctamayor As String = String.Empty


                Dim dt As DataTable = Nothing
                Dim HeaderTableName As String = eBOOK.DataLayer.Functions.GetHeaderTableName(IIf(Me.BookId > 0, Me.BookId, CLS_CuentaContableDAL.BookName), [GLOBAL].CONFIG.SystemConnectionString)
                ' The parent's Id is resolved through a subquery on eCuentaContable, while the
                ' children are read from the resolved header table.
                dt = SqlHelper.ExecuteDatatable("SELECT * FROM [" & HeaderTableName & "] WHERE (IdCuentaPadre = (Select Id FROM [eCuentaContable] WHERE CveCtaContable ='" & EscapeSql(CveCtaMayor) & "') AND NivelSum = " & NivelCtaMayor & ")" & " ORDER BY [NivelSum]", [GLOBAL].CONFIG.SystemConnectionString)


                If Not dt Is Nothing AndAlso dt.Rows.Count > 0 Then
                    _ctamayor = dt.Rows(0)("CveCtaContable").ToString.Trim

                End If
                Cta = _ctamayor

            Catch ex As Exception
                Dim Message As String = String.Format("Error al intentar obtener la cuenta mayor. Error: {0}", ex.Message)
                Console.WriteLine(Message)
                Throw New Exception(Message)
            End Try
            Return Cta
        End Function

        ''' <summary>
        ''' Returns the accounts whose key lies between CveCtaMayor and CuentaFinal, inclusive and
        ''' sorted by key. The range is a string comparison, so "1100" through "1199" also takes in
        ''' "1150-01".
        ''' </summary>
        Public Function ObtenerSubCuentasDeUnaCtaMayor(ByVal CveCtaMayor As Object, ByVal CuentaFinal As Object) As DataTable
            Try
                Dim HeaderTableName As String = eBOOK.DataLayer.Functions.GetHeaderTableName(IIf(Me.BookId > 0, Me.BookId, CLS_CuentaContableDAL.BookName), [GLOBAL].CONFIG.SystemConnectionString)
                ' The lower bound comes from a subquery. If CveCtaMayor does not exist, the bound
                ' is NULL and BETWEEN returns no rows.
                Return SqlHelper.ExecuteDatatable("Select * From [" & HeaderTableName & "] Where CveCtaContable Between (SELECT CveCtaContable FROM [eCuentaContable] WHERE CveCtaContable = '" & EscapeSql(CveCtaMayor) & "')" + " and " + "'" & EscapeSql(CuentaFinal) & "' order by CveCtaContable", [GLOBAL].CONFIG.SystemConnectionString)
            Catch ex As Exception
                Dim Message As String = String.Format("Error al intentar obtener la cuenta mayor. Error: {0}", ex.Message)
                Console.WriteLine(Message)
                Throw New Exception(Message)
            End Try
        End Function

        Public Function AltaCuentaBySCR(ByVal FoliosClientes As String, ByVal CuentaMayor As String) As Boolean
            Try
                ' Replace rewrites every occurrence of each marker. Both values are inserted into
                ' the script text exactly as passed.
                SqlHelper.ExecuteNonQuery(My.Resources.AltaCuentasClientes.Replace("@CuentaMayor", CuentaMayor).Replace("@FoliosClientes", FoliosClientes), ConnectionString, 999)
                Return True
            Catch ex As Exception
                Dim Message As String = String.Format("Error al intentar volver a dar de Alta la cuenta Seleccionada. Error: {0}", ex.Message)
                Console.WriteLine(Message)
                Throw New Exception(Message)
            End Try
        End Function

        ''' <summary>
        ''' Runs a batch built from three resource scripts, then returns the integer ExisteVista
        ''' value from the first row, or 0 when no row comes back.
        ''' </summary>
        Public Function GetOrCreateViewRelacCuentaDepto(ByVal ViewName As String) As Integer
            Try
                Dim Existe As Integer = 0
                Dim oDataTable As DataTable = Nothing
                ' The escaped view name is placed between the SelectCountViewTable text and a
                ' closing quote. CreateOrAlterViewTable is appended after that, so all three parts
                ' run as one batch.
                oDataTable = SqlHelper.ExecuteDatatable(String.Concat(My.Resources.SelectViewTable & String.Format(My.Resources.SelectCountViewTable & EscapeSql(ViewName) & "'"), My.Resources.CreateOrAlterViewTable), [GLOBAL].CONFIG.SystemConnectionString)
                If (Not oDataTable Is Nothing AndAlso oDataTable.Rows.Count > 0) Then
                    ' The trimmed text is converted implicitly to Integer, so a non-numeric value
                    ' raises an exception that the Catch rewraps.
                    Existe = oDataTable.Rows(0)("ExisteVista").ToString.Trim
                End If
                Return Existe
            Catch ex As Exception
                Dim Message As String = String.Format("Error al intentar desRow la cuenta. Error: {0}", ex.Message)
                Console.WriteLine(Message)
                Throw New Exception(Message)
            End Try
        End Function


        ''' <summary>
        ''' Obtiene un subconjunto de columnas de la tabla "eCuentaContable(S)" y/o datos filtrados
        ''' </summary>
        ''' <param name="Fields">Lista de columnas separadas por comas (De la Tabla "eCuentaContable(S)")</param>
        ''' <param name="Filters">Condiciones o Filtros conforme a la sintaxis que requiere el WHERE del SQL, sin contener ressaltar la palabra WHERE.</param>
        ''' <returns>Retorna un DataTable con un subconjunto de columnas y/o Filtrado de la tabla "eCuentaContable(S)"</returns>
        ''' <remarks>
        '''     Ejemplos:
        '''         {T} > zsrv_CuentaContableDALE.GetCuentasContablesExt(Fields:="CveCtaContable, Descripcion", Filters:="CveCtaContable like 'VER%' and NivelSum = 1")
        '''         {T} > zsrv_CuentaContableDALE.GetCuentasContablesExt(Fields:="CveCtaContable, Descripcion")
        '''         {T} > zsrv_CuentaContableDALE.GetCuentasContablesExt(Filters:="CveCtaContable like 'VER%' and NivelSum = 1")
        '''         {T} > zsrv_CuentaContableDALE.GetCuentasContablesExt(Filters:="Nivel2 is null and Nivel3 is not null")
        ''' </remarks>
        Public Function GetCuentasContablesExt(Fields As String, Optional Filters As String = "") As DataTable
            ' Always queries eCuentaContable directly, ignoring BookId. The error is rethrown with
            ' its message but not written to the console.
            Try
                ' Passing Nothing for Fields or Filters fails at ToString, and the Catch rewraps
                ' that failure.
                If String.IsNullOrEmpty(Fields.ToString) Then Fields = "*"
                If Not String.IsNullOrEmpty(Filters.ToString) Then Filters = String.Format(" WHERE {0}", Filters)
                ' For example, Fields "CveCtaContable" with Filters "NivelSum = 1" produces
                ' "SELECT CveCtaContable FROM eCuentaContable WHERE NivelSum = 1".
                Dim _query As String = String.Format("SELECT {0} FROM {1}{2}", Fields.ToString, "eCuentaContable", Filters)
                Return SqlHelper.ExecuteDatatable(_query, ConnectionString)
            Catch ex As Exception
                Throw New Exception(String.Format("No se Pudieron obtener los datos requeridos. Error: {0}", ex.Message))
            End Try
        End Function

        ''' <summary>
        ''' Returns an empty string for Nothing or DBNull. Otherwise it converts the value to text
        ''' and doubles each single quote, so the result can sit inside a '...' SQL literal;
        ''' "D'Alba" becomes "D''Alba".
        ''' </summary>
        Private Shared Function EscapeSql(ByVal Value As Object) As String
            If Value Is Nothing OrElse IsDBNull(Value) Then Return String.Empty
            Return CStr(Value).Replace("'", "''")
        End Function

    End Class

End Namespace
