Namespace eBook.EntityObjects.DefaultBooks

    ''' <summary>
    ''' A payroll employee of the book eEmployee (CLS_EmployeeDAL).
    ''' </summary>
    Public Class CLS_EmployeeInfo
        ''' <summary>
        ''' Starts at 0 until assigned.
        ''' </summary>
        Public Property Id As Integer
        ''' <summary>
        ''' String properties start as String.Empty, never Nothing, so an unset value and a blank
        ''' one look the same.
        ''' </summary>
        Public Property RFC As String = String.Empty
        Public Property RazonSocial As String = String.Empty
        Public Property Nombre As String = String.Empty
        Public Property RFCEmpresa As String = String.Empty
        Public Property RegistroPatronal As String = String.Empty
        Public Property Curp As String = String.Empty
        Public Property NumEmpleado As String = String.Empty
        Public Property NumSeguridadSocial As String = String.Empty
        Public Property Departamento As String = String.Empty
        Public Property Puesto As String = String.Empty
        Public Property RiesgoPuesto As String = String.Empty
        Public Property TipoRegimen As String = String.Empty
        Public Property TipoContrato As String = String.Empty
        Public Property TipoJornada As String = String.Empty
        ''' <summary>
        ''' Sindicalizado and Antiguedad are Strings, not Boolean or numeric, so they hold text as
        ''' given.
        ''' </summary>
        Public Property Sindicalizado As String = String.Empty
        Public Property Antiguedad As String = String.Empty
        ''' <summary>
        ''' Nullable, so Nothing means no start date, distinct from Date.MinValue; check HasValue
        ''' before reading Value, which throws when empty.
        ''' </summary>
        Public Property FechaInicioRelLaboral As Date?
        ''' <summary>
        ''' Decimal keeps base-ten amounts exact: 0.1 + 0.2 is exactly 0.3, where a Double gives
        ''' 0.30000000000000004.
        ''' </summary>
        Public Property SalarioBaseCotApor As Decimal
        Public Property SalarioDiarioIntegrado As Decimal
        Public Property PeriodicidadPago As String = String.Empty
        Public Property MetodoDePago As String = String.Empty
        Public Property Banco As String = String.Empty
        Public Property CuentaBancaria As String = String.Empty
        Public Property ClaveEntFed As String = String.Empty
        Public Property AgrupadorSAT As String = String.Empty
        ''' <summary>
        ''' Defaults to False until set.
        ''' </summary>
        Public Property EstatusMigracionEspirit As Boolean
        Public Property CLAVE_EMPRESA As String = String.Empty
        Public Property CLAVE_SUCURSAL As String = String.Empty
        Public Property CLAVE_DEPARTAMENTO As String = String.Empty
        Public Property CLAVE_PUESTO As String = String.Empty
        Public Property CLAVE_CENTROC As String = String.Empty
    End Class

End Namespace
