Namespace eBook.EntityObjects.InternalBooks

    ''' <summary>
    ''' An accounting-system definition of the internal book eAccountingSystem: the books and reports of one accounting set.
    ''' </summary>
    Public Class CLS_AccountingSystemInfo

        ''' <summary>
        ''' Id and the other Integer properties here start at 0, and the strings start as
        ''' String.Empty, so a new instance holds no Nothing text until code assigns one.
        ''' </summary>
        Public Property Id As Integer
        Public Property Clave As String = String.Empty
        Public Property Nombre As String = String.Empty
        Public Property Descripcion As String = String.Empty
        ''' <summary>
        ''' Each Integer property from here through IdBalanceGeneral refers to one book or report of
        ''' the accounting set. A 0 is only the type's default, so this class alone cannot show an
        ''' unset reference apart from a stored 0.
        ''' </summary>
        Public Property IdBookPolizas As Integer
        Public Property IdBookSaldos As Integer
        Public Property IdBookPresupuestos As Integer
        Public Property IdCapturaContable As Integer
        Public Property IdCatalogoCuentas As Integer
        Public Property IdCatalogoDeptos As Integer
        Public Property IdBalanzaComprobacion As Integer
        Public Property IdPolizasPorFecha As Integer
        Public Property IdPolizasXFechaResumen As Integer
        Public Property IdAuxMensual As Integer
        Public Property IdAuxAnual As Integer
        ''' <summary>
        ''' This Integer is the same kind as its neighbours, even though its name lacks the Id
        ''' prefix.
        ''' </summary>
        Public Property BookRelacionCuentaDepto As Integer
        Public Property IdBalanzaComprobacionAnual As Integer
        Public Property IdAuxiliarMensualDepto As Integer
        Public Property IdAuxiliarMensualDeptoNivel As Integer
        Public Property IdAuxiliarAnualDepto As Integer
        Public Property IdAuxiliarAnualDeptoNivel As Integer
        Public Property IdPolizasXFechaResumenDepto As Integer
        Public Property IdEstadoResultados As Integer
        Public Property IdEstadoResultadosxDepto As Integer
        Public Property IdBalanceGeneral As Integer
        Public Property EsEmpresaConsolidadora As Boolean
        Public Property lBloquearEditarPolizas As Boolean

    End Class

End Namespace
