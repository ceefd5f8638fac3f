Namespace eBOOK.DataLayer.InternalBooks

    ''' <summary>
    ''' Column names and messages of CLS_IntegratorConfig_DAL (book eIntegratorConfig).
    ''' </summary>
    Public Module Consts
        Public Const FieldDataKey As String = "CVE_INTEGRADOR_CFG"
        Public Const FieldDataClass As String = "CLAVE_INTEGRADOR"
        Public Const FieldDataName As String = "NOMBRE"
        Public Const FieldDataDescription As String = "DESCRIPCION"
        Public Const FieldDataEmailButton As String = "BOTON_CORREO"
        Public Const FieldDataNumSummary As String = "RESUMEN_NUMERICO"
        Public Const FieldDataUseSchedule As String = "USAR_AGENDA"
        Public Const FieldDataBookName As String = "LIBRO"
        Public Const FieldDataViewKey As String = "CLAVE_VISTA"
        Public Const FieldDataScheduleKey As String = "CLAVE_AGENDA"
        ''' <summary>
        ''' The three PROCESO columns sit beside one another, one for each of add, edit and delete.
        ''' </summary>
        Public Const FieldDataAddProcessId As String = "PROCESO_AGREGAR"
        Public Const FieldDataEditProcessId As String = "PROCESO_EDITAR"
        Public Const FieldDataDeleteProcessId As String = "PROCESO_BORRAR"
        Public Const FieldDataRefreshTime As String = "TIEMPO_REFRESCO"
        Public Const FieldDataAllowUserCustomization As String = "PERSONALIZA_USUARIO"
        ''' <summary>
        ''' Takes the book name as {0}. RowsOf raises it when CLS_MAESTRA finds no header table for
        ''' the book.
        ''' </summary>
        Public Const ErrorLoadingHeaderTable As String = "No se encontró la tabla del libro {0}"
        ''' <summary>
        ''' A complete sentence with no placeholder; its text matches MsgExcepcion_12 in ModEnums.
        ''' </summary>
        Public Const NothingObjectToSave As String = "El objeto a guardar no puede ser nulo."
    End Module

End Namespace
