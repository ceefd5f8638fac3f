' Reads and writes employee records of the "eEmployee" book. Each lookup first resolves the book's
' header table name through CLS_MAESTRA with the same connection string, runs a SELECT through
' SqlHelper, and passes the first returned row to GetEmployee(DataRow), which copies the columns
' named by ModEnums constants into a CLS_EmployeeInfo. Insert and Update go the other way: they
' build a CLS_FieldValues list over the same columns and hand it to InsertinBook or UpdateinBook.
' The ConnectionString property is the only shared state and must hold a usable value before any
' call. The lookups, GetEmployee(DataRow), Insert and Update catch any exception, print a Spanish
' message to the console and throw a new plain Exception with that text, while EmployeeExists lets
' exceptions through unchanged.
Imports System.Windows.Forms
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.DefaultBooks
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.PROCNASA
Namespace eBOOK.DataLayer.DefaultBooks

    ''' <summary>
    ''' Clase que implementa la lógica de acceso a datos del libro CLS_EmployeeES para realizar
    ''' operaciones básicas en él (Constructor)
    ''' </summary>
    ''' <remarks>
    ''' Nombre: CLS_EmployeeDAL
    ''' Descripción: Clase que implementa la lógica de acceso a datos del libro CLS_EmployeeES para realizar
    '''              operaciones básicas en él (Constructor)
    ''' </remarks>
    Public Class CLS_EmployeeDAL

        ''' <summary>
        ''' Used both to resolve the table name and to run every query or book operation. The
        ''' constructor fills it only when the global configuration has a non-empty system
        ''' connection string; otherwise it stays Nothing, so callers may need to set it after
        ''' construction.
        ''' </summary>
        Public Property ConnectionString As String

        ''' <summary>
        ''' Book key passed to GetHeaderTableName, InsertinBook and UpdateinBook, and formatted into
        ''' MSG_01. Changing it points every operation in this class at a different book.
        ''' </summary>
        Public Const BookName As String = "eEmployee"

        ''' <summary>
        ''' Clase que implementa la lógica de acceso a datos del libro CLS_EmployeeES para realizar
        ''' operaciones básicas en él (Constructor)
        ''' </summary>
        Public Sub New()
            ' AndAlso short-circuits, so CONFIG is checked for Nothing before its property is
            ' read. When either test fails, nothing is assigned and the property keeps its default
            ' of Nothing, not an empty string.
            If PROCNASA.GLOBAL.CONFIG IsNot Nothing AndAlso Not String.IsNullOrEmpty(PROCNASA.GLOBAL.CONFIG.SystemConnectionString) Then
                Me.ConnectionString = PROCNASA.GLOBAL.CONFIG.SystemConnectionString
            End If
        End Sub

        ''' <summary>
        ''' Función que obtiene el empleado por su identificador
        ''' </summary>
        ''' <param name="Id">Identificador del registro</param>
        ''' <returns>CLS_EmployeeInfo</returns>
        Public Function GetEmployee(ByVal Id As Long) As CLS_EmployeeInfo
            'Primero limpiamos el objeto
            Dim Employee As CLS_EmployeeInfo = Nothing

            ' Any failure inside, including in the row mapping, is caught below and rethrown with
            ' the Spanish prefix.
            Try
                'Obtenemos el nombre de la tabla del libro
                Dim TableName As String = New CLS_MAESTRA() With {.ConnectionString = Me.ConnectionString}.GetHeaderTableName(BookName)
                ' A Nothing or empty name means the book could not be resolved. In that case the
                ' method shows MSG_01 and returns Nothing instead of throwing, so the return value
                ' alone does not tell this apart from "no employee with that id".
                If Not String.IsNullOrEmpty(TableName) Then
                    ' Id is a Long, so it is formatted as a bare number with no quotes. For
                    ' example, Id = 42 with a table named T produces "SELECT * FROM T WHERE A17 =
                    ' 42".
                    Dim Table As DataTable = SqlHelper.ExecuteDatatable(String.Format("SELECT * FROM {0} WHERE A17 = {1}", TableName, Id), Me.ConnectionString)
                    ' Zero rows leaves Employee as Nothing. With several matches, only the first
                    ' row is mapped and the rest are ignored.
                    If Table IsNot Nothing AndAlso Table.Rows.Count > 0 Then
                        ' Any exception from the DataRow overload is already wrapped once, and the
                        ' Catch here wraps it again, so the caller sees the Spanish prefix twice.
                        Employee = Me.GetEmployee(Table.Rows.Item(0))
                    End If
                Else
                    ' The message box blocks until the user dismisses it; execution then falls
                    ' through to return Nothing.
                    MessageBox.Show(String.Format(ModEnums.MSG_01, BookName))
                End If
            Catch ex As Exception
                ' The new Exception carries only the text of the original. The original
                ' exception's type and stack trace are not attached as an inner exception.
                Dim Message = String.Format("Error al traer la información del empleado debido a: {0}", ex.Message)
                Console.WriteLine(Message)
                Throw New Exception(Message)
            End Try

            ' Nothing when the table name was empty or no row matched; otherwise the mapped first
            ' row.
            Return Employee
        End Function

        ''' <summary>
        ''' Función que obtiene el empleado por su RFC
        ''' </summary>
        ''' <param name="RFC">RFC del empleado a buscar</param>
        ''' <returns>CLS_EmployeeInfo</returns>
        Public Function GetEmployee(ByVal RFC As String) As CLS_EmployeeInfo
            'Primero limpiamos el objeto
            Dim Employee As CLS_EmployeeInfo = Nothing

            ' Same flow as the id lookup. Only the filter column and how the value is quoted
            ' differ.
            Try
                'Obtenemos el nombre de la tabla del libro
                Dim TableName As String = New CLS_MAESTRA() With {.ConnectionString = Me.ConnectionString}.GetHeaderTableName(BookName)
                If Not String.IsNullOrEmpty(TableName) Then
                    ' A Nothing RFC is treated as an empty string. Single quotes are doubled so
                    ' the value stays inside the literal; for example, O'X becomes 'O''X'. The
                    ' match is exact equality on the column that the mapping reads into RFC.
                    Dim Table As DataTable = SqlHelper.ExecuteDatatable(String.Format("SELECT * FROM {0} WHERE {1} = '{2}'", TableName, ModEnums.C_PROC18, If(RFC, String.Empty).Replace("'", "''")), Me.ConnectionString)
                    If Table IsNot Nothing AndAlso Table.Rows.Count > 0 Then
                        ' As with the id lookup, only the first matching row is used; an RFC
                        ' shared by several records returns just one of them.
                        Employee = Me.GetEmployee(Table.Rows.Item(0))
                    End If
                Else
                    MessageBox.Show(String.Format(ModEnums.MSG_01, BookName))
                End If
            Catch ex As Exception
                Dim Message = String.Format("Error al traer la información del empleado debido a: {0}", ex.Message)
                Console.WriteLine(Message)
                Throw New Exception(Message)
            End Try

            ' Nothing when the book could not be resolved or no row had that RFC.
            Return Employee
        End Function

        ''' <summary>
        ''' Función que obtiene el empleado por su número de empleado
        ''' </summary>
        ''' <param name="NumEmpleado">Número del empleado a buscar</param>
        ''' <returns>CLS_EmployeeInfo</returns>
        Public Function GetEmployeeByNumEmpleado(ByVal NumEmpleado As String) As CLS_EmployeeInfo
            'Primero limpiamos el objeto
            Dim Employee As CLS_EmployeeInfo = Nothing

            ' Same steps as GetEmployee(String); only the filter column changes.
            Try
                'Obtenemos el nombre de la tabla del libro
                Dim TableName As String = New CLS_MAESTRA() With {.ConnectionString = Me.ConnectionString}.GetHeaderTableName(BookName)
                If Not String.IsNullOrEmpty(TableName) Then
                    ' Filters on the ModEnums.lA15 column, the one the mapping reads into
                    ' NumEmpleado. The number is compared as a quoted text literal, escaped and
                    ' Nothing-defaulted in the same way as the RFC.
                    Dim Table As DataTable = SqlHelper.ExecuteDatatable(String.Format("SELECT * FROM {0} WHERE {1} = '{2}'", TableName, ModEnums.lA15, If(NumEmpleado, String.Empty).Replace("'", "''")), Me.ConnectionString)
                    If Table IsNot Nothing AndAlso Table.Rows.Count > 0 Then
                        Employee = Me.GetEmployee(Table.Rows.Item(0))
                    End If
                Else
                    MessageBox.Show(String.Format(ModEnums.MSG_01, BookName))
                End If
            Catch ex As Exception
                Dim Message = String.Format("Error al traer la información del empleado debido a: {0}", ex.Message)
                Console.WriteLine(Message)
                Throw New Exception(Message)
            End Try

            ' Nothing when unresolved or not found, matching the other lookups.
            Return Employee
        End Function

        ''' <summary>
        ''' Función que obtendrá el objeto Empleado
        ''' </summary>
        ''' <param name="Row">Registro desde donde se obtendrá la información</param>
        ''' <returns>Un Objeto Empleado lleno de información</returns>
        Public Function GetEmployee(ByVal Row As DataRow) As CLS_EmployeeInfo
            'Primero limpiamos el objeto
            Dim Employee As CLS_EmployeeInfo = Nothing
            ' The Try covers every assignment, so a missing column or a failed implicit conversion
            ' in any field ends up as a wrapped Exception.
            Try
                ' A Nothing row is an error here. By contrast, the lookups return Nothing when no
                ' row exists and never call this overload in that case.
                If Row IsNot Nothing Then
                    'Iniciamos el objeto
                    Employee = New CLS_EmployeeInfo

                    With Employee
                        ' Id is read without a DBNull test. The Object value is converted
                        ' implicitly to the property's type, so a DBNull id cannot be mapped.
                        .Id = Row.Item(ModEnums.lA17)

                        ' The usual pattern for text columns: DBNull becomes String.Empty;
                        ' otherwise the raw value is assigned, converted implicitly and left
                        ' untrimmed.
                        If Not IsDBNull(Row(ModEnums.C_PROC18)) Then
                            .RFC = Row(ModEnums.C_PROC18)
                        Else
                            .RFC = String.Empty
                        End If

                        ' ToString on DBNull gives an empty string, so this form needs no explicit
                        ' DBNull test. It also trims, so " X SA " becomes "X SA".
                        .RazonSocial = Row(ModEnums.lA19).ToString.Trim 'Razon Social

                        If Not IsDBNull(Row(ModEnums.C_PROC25)) Then
                            .Nombre = Row(ModEnums.C_PROC25)
                        Else
                            .Nombre = String.Empty
                        End If

                        ' Trimmed like the column above; DBNull again ends up as an empty string.
                        .RFCEmpresa = Row(ModEnums.lA20).ToString.Trim
                        .RegistroPatronal = Row(ModEnums.lA22).ToString.Trim

                        If Not IsDBNull(Row(ModEnums.C_PROC21)) Then
                            .Curp = Row(ModEnums.C_PROC21)
                        Else
                            .Curp = String.Empty
                        End If

                        ' This is the column GetEmployeeByNumEmpleado filters on, so both must
                        ' keep using the same ModEnums constant.
                        If Not IsDBNull(Row(ModEnums.lA15)) Then
                            .NumEmpleado = Row(ModEnums.lA15)
                        Else
                            .NumEmpleado = String.Empty
                        End If

                        If Not IsDBNull(Row(ModEnums.lA26)) Then
                            .NumSeguridadSocial = Row(ModEnums.lA26)
                        Else
                            .NumSeguridadSocial = String.Empty
                        End If

                        If Not IsDBNull(Row(ModEnums.C_PROC2)) Then
                            .Departamento = Row(ModEnums.C_PROC2)
                        Else
                            .Departamento = String.Empty
                        End If

                        If Not IsDBNull(Row(ModEnums.lA09)) Then
                            .Puesto = Row(ModEnums.lA09)
                        Else
                            .Puesto = String.Empty
                        End If

                        If Not IsDBNull(Row(ModEnums.lA39)) Then
                            .RiesgoPuesto = Row(ModEnums.lA39)
                        Else
                            .RiesgoPuesto = String.Empty
                        End If

                        If Not IsDBNull(Row(ModEnums.lA34)) Then
                            .TipoRegimen = Row(ModEnums.lA34)
                        Else
                            .TipoRegimen = String.Empty
                        End If


                        If Not IsDBNull(Row(ModEnums.lA40)) Then
                            .TipoContrato = Row(ModEnums.lA40)
                        Else
                            .TipoContrato = String.Empty
                        End If

                        If Not IsDBNull(Row(ModEnums.lA41)) Then
                            .TipoJornada = Row(ModEnums.lA41)
                        Else
                            .TipoJornada = String.Empty
                        End If

                        If Not IsDBNull(Row(ModEnums.lA54)) Then
                            .Sindicalizado = Row(ModEnums.lA54)
                        Else
                            .Sindicalizado = String.Empty
                        End If

                        If Not IsDBNull(Row(ModEnums.lA56)) Then
                            .Antiguedad = Row(ModEnums.lA56)
                        Else
                            .Antiguedad = String.Empty
                        End If

                        ' No Else branch: a DBNull start date leaves FechaInicioRelLaboral at
                        ' whatever value a new CLS_EmployeeInfo starts with.
                        If Not IsDBNull(Row(ModEnums.lA42)) Then
                            .FechaInicioRelLaboral = Row(ModEnums.lA42)
                        End If

                        ' Numeric columns default to 0D when DBNull, instead of String.Empty.
                        If Not IsDBNull(Row(ModEnums.C_PROC7)) Then
                            .SalarioBaseCotApor = Row(ModEnums.C_PROC7)
                        Else
                            .SalarioBaseCotApor = 0D
                        End If

                        ' Same 0D default as the base contribution salary.
                        If Not IsDBNull(Row(ModEnums.C_PROC29)) Then
                            .SalarioDiarioIntegrado = Row(ModEnums.C_PROC29)
                        Else
                            .SalarioDiarioIntegrado = 0D
                        End If

                        If Not IsDBNull(Row(ModEnums.C_PROC16)) Then
                            .PeriodicidadPago = Row(ModEnums.C_PROC16)
                        Else
                            .PeriodicidadPago = String.Empty
                        End If

                        ' Read through ToString.Trim like the company fields, so DBNull yields an
                        ' empty string.
                        .MetodoDePago = Row(ModEnums.lA115).ToString.Trim

                        If Not IsDBNull(Row(ModEnums.C_PROC33)) Then
                            .Banco = Row(ModEnums.C_PROC33)
                        Else
                            .Banco = String.Empty
                        End If

                        If Not IsDBNull(Row(ModEnums.lA47)) Then
                            .CuentaBancaria = Row(ModEnums.lA47)
                        Else
                            .CuentaBancaria = String.Empty
                        End If

                        If Not IsDBNull(Row(ModEnums.lA29)) Then
                            .ClaveEntFed = Row(ModEnums.lA29)
                        Else
                            .ClaveEntFed = String.Empty
                        End If

                        If Not IsDBNull(Row(ModEnums.lA04)) Then
                            .AgrupadorSAT = Row(ModEnums.lA04)
                        Else
                            .AgrupadorSAT = String.Empty
                        End If

                        ' No Else branch, like the start date: a DBNull flag leaves the property's
                        ' initial value. Insert and Update write this flag back as 1 or 0.
                        If Not IsDBNull(Row(ModEnums.C_PROC22)) Then
                            .EstatusMigracionEspirit = Row(ModEnums.C_PROC22)
                        End If

                        ' The remaining CLAVE_ columns follow the DBNull-to-empty pattern and are
                        ' written back by Insert and Update in the same order.
                        If Not IsDBNull(Row(ModEnums.C_PROC15)) Then
                            .CLAVE_EMPRESA = Row(ModEnums.C_PROC15)
                        Else
                            .CLAVE_EMPRESA = String.Empty
                        End If

                        If Not IsDBNull(Row(ModEnums.C_PROC34)) Then
                            .CLAVE_SUCURSAL = Row(ModEnums.C_PROC34)
                        Else
                            .CLAVE_SUCURSAL = String.Empty
                        End If

                        If Not IsDBNull(Row(ModEnums.C_PROC38)) Then
                            .CLAVE_DEPARTAMENTO = Row(ModEnums.C_PROC38)
                        Else
                            .CLAVE_DEPARTAMENTO = String.Empty
                        End If

                        If Not IsDBNull(Row(ModEnums.C_PROC39)) Then
                            .CLAVE_PUESTO = Row(ModEnums.C_PROC39)
                        Else
                            .CLAVE_PUESTO = String.Empty
                        End If

                        If Not IsDBNull(Row(ModEnums.C_PROC40)) Then
                            .CLAVE_CENTROC = Row(ModEnums.C_PROC40)
                        Else
                            .CLAVE_CENTROC = String.Empty
                        End If
                    End With
                Else
                    ' Raised inside the Try, so the Catch below wraps MSG_61 with the Spanish
                    ' prefix before it reaches the caller.
                    Throw New Exception(ModEnums.MSG_61)
                End If
            Catch ex As Exception
                Dim Message = String.Format("Error al traer la información del empleado debido a: {0}", ex.Message)
                Console.WriteLine(Message)
                Throw New Exception(Message)
            End Try

            ' On normal return this is always a filled object, because a Nothing row throws
            ' instead.
            Return Employee
        End Function

        ''' <summary>
        ''' Función que inserta un empleado en el libro
        ''' </summary>
        ''' <param name="Employee">Objeto que se agregará a la tabla</param>
        ''' <returns>Resultado de la inserción en el libro</returns>
        Public Function Insert(ByVal Employee As eBook.EntityObjects.DefaultBooks.CLS_EmployeeInfo) As Integer
            'Primero limpiamos el objeto
            Dim Result As Integer = 0

            ' Any failure, including MSG_62 for a Nothing employee, is rethrown with the insert
            ' prefix.
            Try
                If Employee IsNot Nothing Then
                    'Iniciamos la lista de valores
                    Dim Values As New List(Of Common.DataLayer.CLS_FieldValues)

                    With Employee

                        ' The column list mirrors the one read by GetEmployee(DataRow) and written
                        ' by Update, without the id. A column added to one of these methods must
                        ' be added to the others for a record to round-trip. Each value carries a
                        ' FieldType matching its kind: Fecha for the start date, Numero for the
                        ' two salaries, SiNo for the flag and Texto for the rest.
                        Values.Add(New Common.DataLayer.CLS_FieldValues(ModEnums.C_PROC18, .RFC, FieldType.Texto))
                        Values.Add(New Common.DataLayer.CLS_FieldValues(ModEnums.lA19, .RazonSocial, FieldType.Texto))
                        Values.Add(New Common.DataLayer.CLS_FieldValues(ModEnums.C_PROC25, .Nombre, FieldType.Texto))
                        Values.Add(New Common.DataLayer.CLS_FieldValues(ModEnums.lA20, .RFCEmpresa, FieldType.Texto))
                        Values.Add(New Common.DataLayer.CLS_FieldValues(ModEnums.lA22, .RegistroPatronal, FieldType.Texto))
                        Values.Add(New Common.DataLayer.CLS_FieldValues(ModEnums.C_PROC21, .Curp, FieldType.Texto))
                        Values.Add(New Common.DataLayer.CLS_FieldValues(ModEnums.lA15, .NumEmpleado, FieldType.Texto))
                        Values.Add(New Common.DataLayer.CLS_FieldValues(ModEnums.lA26, .NumSeguridadSocial, FieldType.Texto))
                        Values.Add(New Common.DataLayer.CLS_FieldValues(ModEnums.C_PROC2, .Departamento, FieldType.Texto))
                        Values.Add(New Common.DataLayer.CLS_FieldValues(ModEnums.lA09, .Puesto, FieldType.Texto))
                        Values.Add(New Common.DataLayer.CLS_FieldValues(ModEnums.lA39, .RiesgoPuesto, FieldType.Texto))
                        Values.Add(New Common.DataLayer.CLS_FieldValues(ModEnums.lA34, .TipoRegimen, FieldType.Texto))
                        Values.Add(New Common.DataLayer.CLS_FieldValues(ModEnums.lA40, .TipoContrato, FieldType.Texto))
                        Values.Add(New Common.DataLayer.CLS_FieldValues(ModEnums.lA41, .TipoJornada, FieldType.Texto))
                        Values.Add(New Common.DataLayer.CLS_FieldValues(ModEnums.lA54, .Sindicalizado, FieldType.Texto))
                        Values.Add(New Common.DataLayer.CLS_FieldValues(ModEnums.lA56, .Antiguedad, FieldType.Texto))
                        Values.Add(New Common.DataLayer.CLS_FieldValues(ModEnums.lA42, .FechaInicioRelLaboral, FieldType.Fecha))
                        ' Numero fields get the decimal salaries, which the mapping defaults to 0D
                        ' when the column is DBNull.
                        Values.Add(New Common.DataLayer.CLS_FieldValues(ModEnums.C_PROC7, .SalarioBaseCotApor, FieldType.Numero))
                        Values.Add(New Common.DataLayer.CLS_FieldValues(ModEnums.C_PROC29, .SalarioDiarioIntegrado, FieldType.Numero))
                        Values.Add(New Common.DataLayer.CLS_FieldValues(ModEnums.C_PROC16, .PeriodicidadPago, FieldType.Texto))
                        Values.Add(New Common.DataLayer.CLS_FieldValues(ModEnums.lA115, .MetodoDePago, FieldType.Texto))
                        Values.Add(New Common.DataLayer.CLS_FieldValues(ModEnums.C_PROC33, .Banco, FieldType.Texto))
                        Values.Add(New Common.DataLayer.CLS_FieldValues(ModEnums.lA47, .CuentaBancaria, FieldType.Texto))
                        Values.Add(New Common.DataLayer.CLS_FieldValues(ModEnums.lA29, .ClaveEntFed, FieldType.Texto))
                        Values.Add(New Common.DataLayer.CLS_FieldValues(ModEnums.lA04, .AgrupadorSAT, FieldType.Texto))
                        ' IIf returns an Object and evaluates both branches, which is harmless
                        ' here because both are constants. A True flag is stored as 1 and False as
                        ' 0.
                        Values.Add(New Common.DataLayer.CLS_FieldValues(ModEnums.C_PROC22, IIf(Employee.EstatusMigracionEspirit, 1, 0), FieldType.SiNo))
                        Values.Add(New Common.DataLayer.CLS_FieldValues(ModEnums.C_PROC15, .CLAVE_EMPRESA, FieldType.Texto))
                        Values.Add(New Common.DataLayer.CLS_FieldValues(ModEnums.C_PROC34, .CLAVE_SUCURSAL, FieldType.Texto))
                        Values.Add(New Common.DataLayer.CLS_FieldValues(ModEnums.C_PROC38, .CLAVE_DEPARTAMENTO, FieldType.Texto))
                        Values.Add(New Common.DataLayer.CLS_FieldValues(ModEnums.C_PROC39, .CLAVE_PUESTO, FieldType.Texto))
                        Values.Add(New Common.DataLayer.CLS_FieldValues(ModEnums.C_PROC40, .CLAVE_CENTROC, FieldType.Texto))


                    End With

                    'Insertamos la información
                    Result = eBook.DataLayer.Functions.InsertinBook(BookName, Values, Nothing, Me.ConnectionString)
                Else
                    ' A Nothing employee is reported with MSG_62, the same message Update uses.
                    Throw New Exception(ModEnums.MSG_62)
                End If
            Catch ex As Exception
                Dim Message = String.Format("Error al Insertar el empleado debido a: {0}", ex.Message)
                Console.WriteLine(Message)
                Throw New Exception(Message)
            End Try

            ' Both failure paths throw, so any value returned here is the one InsertinBook
            ' produced.
            Return Result
        End Function

        ''' <summary>
        ''' Función que se encarga de actualizar la row a la que se le mandaron los nuevos datos proporcionados por el usuario.
        ''' </summary>
        ''' <param name="Employee">Registro que se va a actualizar con los datos proporcionados por el usuario.</param>
        ''' <returns>numero de registros actualizados en la base de datos</returns>
        Public Function Update(ByVal Employee As CLS_EmployeeInfo) As Integer
            ' Only ever replaced by UpdateinBook's result; error paths throw instead of returning
            ' 0.
            Dim Result As Integer = 0

            Try
                If Employee IsNot Nothing Then
                    ' Inside this With block, the .X and Employee.X forms refer to the same
                    ' object.
                    With Employee
                        'Iniciamos la lista de valores que se van a actualizar
                        Dim Values As New List(Of Common.DataLayer.CLS_FieldValues)

                        'Generamos la actualización
                        Values.Add(New Common.DataLayer.CLS_FieldValues(ModEnums.C_PROC18, Employee.RFC, FieldType.Texto))
                        ' Same columns, order and FieldTypes as Insert. Every column is rewritten
                        ' on each update, so fields left empty on the object overwrite stored
                        ' values with empty text or 0.
                        Values.Add(New Common.DataLayer.CLS_FieldValues(ModEnums.lA19, Employee.RazonSocial, FieldType.Texto))
                        Values.Add(New Common.DataLayer.CLS_FieldValues(ModEnums.C_PROC25, Employee.Nombre, FieldType.Texto))
                        Values.Add(New Common.DataLayer.CLS_FieldValues(ModEnums.lA20, Employee.RFCEmpresa, FieldType.Texto))
                        Values.Add(New Common.DataLayer.CLS_FieldValues(ModEnums.lA22, Employee.RegistroPatronal, FieldType.Texto))
                        Values.Add(New Common.DataLayer.CLS_FieldValues(ModEnums.C_PROC21, Employee.Curp, FieldType.Texto))
                        Values.Add(New Common.DataLayer.CLS_FieldValues(ModEnums.lA15, Employee.NumEmpleado, FieldType.Texto))
                        Values.Add(New Common.DataLayer.CLS_FieldValues(ModEnums.lA26, Employee.NumSeguridadSocial, FieldType.Texto))
                        Values.Add(New Common.DataLayer.CLS_FieldValues(ModEnums.C_PROC2, Employee.Departamento, FieldType.Texto))
                        Values.Add(New Common.DataLayer.CLS_FieldValues(ModEnums.lA09, Employee.Puesto, FieldType.Texto))
                        Values.Add(New Common.DataLayer.CLS_FieldValues(ModEnums.lA39, Employee.RiesgoPuesto, FieldType.Texto))
                        Values.Add(New Common.DataLayer.CLS_FieldValues(ModEnums.lA34, Employee.TipoRegimen, FieldType.Texto))
                        Values.Add(New Common.DataLayer.CLS_FieldValues(ModEnums.lA40, Employee.TipoContrato, FieldType.Texto))
                        Values.Add(New Common.DataLayer.CLS_FieldValues(ModEnums.lA41, Employee.TipoJornada, FieldType.Texto))
                        Values.Add(New Common.DataLayer.CLS_FieldValues(ModEnums.lA54, Employee.Sindicalizado, FieldType.Texto))
                        Values.Add(New Common.DataLayer.CLS_FieldValues(ModEnums.lA56, Employee.Antiguedad, FieldType.Texto))
                        Values.Add(New Common.DataLayer.CLS_FieldValues(ModEnums.lA42, Employee.FechaInicioRelLaboral, FieldType.Fecha))
                        Values.Add(New Common.DataLayer.CLS_FieldValues(ModEnums.C_PROC7, Employee.SalarioBaseCotApor, FieldType.Numero))
                        Values.Add(New Common.DataLayer.CLS_FieldValues(ModEnums.C_PROC29, Employee.SalarioDiarioIntegrado, FieldType.Numero))
                        Values.Add(New Common.DataLayer.CLS_FieldValues(ModEnums.C_PROC16, Employee.PeriodicidadPago, FieldType.Texto))
                        Values.Add(New Common.DataLayer.CLS_FieldValues(ModEnums.lA115, Employee.MetodoDePago, FieldType.Texto))
                        Values.Add(New Common.DataLayer.CLS_FieldValues(ModEnums.C_PROC33, Employee.Banco, FieldType.Texto))
                        Values.Add(New Common.DataLayer.CLS_FieldValues(ModEnums.lA47, Employee.CuentaBancaria, FieldType.Texto))
                        Values.Add(New Common.DataLayer.CLS_FieldValues(ModEnums.lA29, Employee.ClaveEntFed, FieldType.Texto))
                        Values.Add(New Common.DataLayer.CLS_FieldValues(ModEnums.lA04, Employee.AgrupadorSAT, FieldType.Texto))
                        ' Same 1/0 conversion of the Boolean flag as in Insert.
                        Values.Add(New Common.DataLayer.CLS_FieldValues(ModEnums.C_PROC22, IIf(Employee.EstatusMigracionEspirit, 1, 0), FieldType.SiNo))
                        Values.Add(New Common.DataLayer.CLS_FieldValues(ModEnums.C_PROC15, .CLAVE_EMPRESA, FieldType.Texto))
                        Values.Add(New Common.DataLayer.CLS_FieldValues(ModEnums.C_PROC34, .CLAVE_SUCURSAL, FieldType.Texto))
                        Values.Add(New Common.DataLayer.CLS_FieldValues(ModEnums.C_PROC38, .CLAVE_DEPARTAMENTO, FieldType.Texto))
                        Values.Add(New Common.DataLayer.CLS_FieldValues(ModEnums.C_PROC39, .CLAVE_PUESTO, FieldType.Texto))
                        Values.Add(New Common.DataLayer.CLS_FieldValues(ModEnums.C_PROC40, .CLAVE_CENTROC, FieldType.Texto))


                        ' The record to change is selected by .Id, which is not in the values
                        ' list, so the id itself is never rewritten. The result is whatever count
                        ' UpdateinBook returns.
                        Result = eBook.DataLayer.Functions.UpdateinBook(BookName, Values, Nothing, .Id, Me.ConnectionString)
                    End With
                Else
                    ' Same MSG_62 check as Insert, wrapped with the update prefix in the Catch.
                    Throw New Exception(ModEnums.MSG_62)
                End If
            Catch ex As Exception
                Dim Message = String.Format("Error al tratar de actualizar el empleado debido a: {0}", ex.Message)
                Console.WriteLine(Message)
                Throw New Exception(Message)
            End Try

            ' Returned only when UpdateinBook completes without throwing.
            Return Result
        End Function


        ''' <summary>
        ''' Funcion que verifica si un empelado esta dado de alta
        ''' </summary>
        ''' <param name="RFC">RFC del empleado a buscar</param>
        ''' <returns>True si el empleado existe y False en caso contrario</returns>
        Public Function EmployeeExists(ByVal RFC As String) As Boolean
            ' No Try block, so any exception from the table-name lookup or the query reaches the
            ' caller unwrapped and without the Spanish prefix.
            Dim Result As Boolean = False
            ' Resolved through CLS_MAESTRA in the same way as the lookups, but here the name is
            ' used without checking it for empty.
            Dim TableName As String = New CLS_MAESTRA() With {.ConnectionString = Me.ConnectionString}.GetHeaderTableName(BookName)
            ' The column constant is concatenated into the format string, while the table name and
            ' RFC fill the placeholders. The RFC is escaped like in GetEmployee(String), so a
            ' Nothing RFC counts rows whose RFC column equals an empty string.
            Dim Obj As Object = SqlHelper.ExecuteScalar(String.Format("SELECT COUNT(*) FROM {0} WHERE " & ModEnums.C_PROC18 & " = '{1}'", TableName, If(RFC, String.Empty).Replace("'", "''")), Me.ConnectionString)
            ' The result is True when the count is 1 or more, which includes an RFC that appears on
            ' several records. A count of 0 returns False.
            If Obj IsNot Nothing AndAlso Not IsDBNull(Obj) AndAlso IsNumeric(Obj) AndAlso CInt(Obj) > 0 Then
                Result = True
            Else
                ' Also reached when the scalar is Nothing, DBNull or not numeric, not only when
                ' the count is 0.
                Result = False
            End If

            ' A True here does not guarantee GetEmployee(String) returns a specific record when
            ' several share the RFC; that lookup keeps only the first row.
            Return Result
        End Function
    End Class
End Namespace
