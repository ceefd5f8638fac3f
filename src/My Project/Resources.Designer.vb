Option Strict On
Option Explicit On

Namespace My.Resources

    <Global.Microsoft.VisualBasic.HideModuleName()>
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If resourceMan Is Nothing Then
                    resourceMan = New Global.System.Resources.ResourceManager("LORVAVEX.MINETRA.CoreFoundation.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend ReadOnly Property AddAttributesTable() As String
            Get
                Return ResourceManager.GetString("AddAttributesTable")
            End Get
        End Property

        Friend ReadOnly Property CreateEbookDatabase() As String
            Get
                Return ResourceManager.GetString("CreateEbookDatabase")
            End Get
        End Property

        Friend ReadOnly Property CreatePassDatabase() As String
            Get
                Return ResourceManager.GetString("CreatePassDatabase")
            End Get
        End Property

        Friend ReadOnly Property CreateRalriRabase() As String
            Get
                Return ResourceManager.GetString("CreateRalriRabase")
            End Get
        End Property

        Friend ReadOnly Property CreateSPSplit() As String
            Get
                Return ResourceManager.GetString("CreateSPSplit")
            End Get
        End Property

        Friend ReadOnly Property CreateWelraviaDatabase() As String
            Get
                Return ResourceManager.GetString("CreateWelraviaDatabase")
            End Get
        End Property

        Friend ReadOnly Property Rel_sp_save_relational_create() As String
            Get
                Return ResourceManager.GetString("Rel_sp_save_relational_create")
            End Get
        End Property

        Friend ReadOnly Property Rel_sp_update_relational_create() As String
            Get
                Return ResourceManager.GetString("Rel_sp_update_relational_create")
            End Get
        End Property

        Friend ReadOnly Property UpdateEbookProcedure() As String
            Get
                Return ResourceManager.GetString("UpdateEbookProcedure")
            End Get
        End Property

        Friend ReadOnly Property UpdateEbookTable() As String
            Get
                Return ResourceManager.GetString("UpdateEbookTable")
            End Get
        End Property

        Friend ReadOnly Property UpdateEbookUIConfigTable() As String
            Get
                Return ResourceManager.GetString("UpdateEbookUIConfigTable")
            End Get
        End Property

        Friend ReadOnly Property UpdatePasswordTable() As String
            Get
                Return ResourceManager.GetString("UpdatePasswordTable")
            End Get
        End Property

        Friend ReadOnly Property UpdateTransferenciaTable() As String
            Get
                Return ResourceManager.GetString("UpdateTransferenciaTable")
            End Get
        End Property

        Friend ReadOnly Property UpdateVerifyDB() As String
            Get
                Return ResourceManager.GetString("UpdateVerifyDB")
            End Get
        End Property

        Friend ReadOnly Property UpdateWelraviaForm() As String
            Get
                Return ResourceManager.GetString("UpdateWelraviaForm")
            End Get
        End Property

        Friend ReadOnly Property UpgradeEbookDatabase() As String
            Get
                Return ResourceManager.GetString("UpgradeEbookDatabase")
            End Get
        End Property

        Friend ReadOnly Property UpgradePassDatabase() As String
            Get
                Return ResourceManager.GetString("UpgradePassDatabase")
            End Get
        End Property

        Friend ReadOnly Property UpgradeRalriRabase() As String
            Get
                Return ResourceManager.GetString("UpgradeRalriRabase")
            End Get
        End Property

        Friend ReadOnly Property UpgradeWelraviaReportDatabase() As String
            Get
                Return ResourceManager.GetString("UpgradeWelraviaReportDatabase")
            End Get
        End Property

        Friend ReadOnly Property logoprinksmall() As Global.System.Drawing.Bitmap
            Get
                Return New Global.System.Drawing.Bitmap(New Global.System.IO.MemoryStream(Global.System.Convert.FromBase64String(ResourceManager.GetString("logoprinksmall"))))
            End Get
        End Property

        ' InternalBooks part 2 (issue 15)
        Friend ReadOnly Property GetSimpleHelp() As String
            Get
                Return ResourceManager.GetString("GetSimpleHelp")
            End Get
        End Property

        Friend ReadOnly Property NoBookName() As String
            Get
                Return ResourceManager.GetString("NoBookName")
            End Get
        End Property

        ' Internal books, part 1 (issue 14): CLS_DatabaseConnection and CLS_FirmaDelDocumentoDAL
        Friend ReadOnly Property SELECT_FROM_WHERE() As String
            Get
                Return ResourceManager.GetString("SELECT_FROM_WHERE")
            End Get
        End Property

        Friend ReadOnly Property SELECT_FROM_WHERE_STR() As String
            Get
                Return ResourceManager.GetString("SELECT_FROM_WHERE_STR")
            End Get
        End Property

        Friend ReadOnly Property GET_ENTITY_WITHPARS_SQL() As String
            Get
                Return ResourceManager.GetString("GET_ENTITY_WITHPARS_SQL")
            End Get
        End Property

        Friend ReadOnly Property GET_ENTITY_WITHPARS_SQL_WHERECON() As String
            Get
                Return ResourceManager.GetString("GET_ENTITY_WITHPARS_SQL_WHERECON")
            End Get
        End Property

        Friend ReadOnly Property GET_ENTITY_WITHPARS_SQL_ANDCON() As String
            Get
                Return ResourceManager.GetString("GET_ENTITY_WITHPARS_SQL_ANDCON")
            End Get
        End Property

        Friend ReadOnly Property SQL_AND() As String
            Get
                Return ResourceManager.GetString("SQL_AND")
            End Get
        End Property

        Friend ReadOnly Property SQL_AND_CON() As String
            Get
                Return ResourceManager.GetString("SQL_AND_CON")
            End Get
        End Property

        Friend ReadOnly Property SQL_AND_INT_CON() As String
            Get
                Return ResourceManager.GetString("SQL_AND_INT_CON")
            End Get
        End Property

        Friend ReadOnly Property ORDER_BY_FIELD() As String
            Get
                Return ResourceManager.GetString("ORDER_BY_FIELD")
            End Get
        End Property

        Friend ReadOnly Property GET_ENTITY_OBJ_MSG_ERROR_NULL() As String
            Get
                Return ResourceManager.GetString("GET_ENTITY_OBJ_MSG_ERROR_NULL")
            End Get
        End Property

        Friend ReadOnly Property GET_CONN_STR() As String
            Get
                Return ResourceManager.GetString("GET_CONN_STR")
            End Get
        End Property

        Friend ReadOnly Property GET_CONN_STR_MSG_ERROR() As String
            Get
                Return ResourceManager.GetString("GET_CONN_STR_MSG_ERROR")
            End Get
        End Property

        Friend ReadOnly Property TABLE_NO_FOUND() As String
            Get
                Return ResourceManager.GetString("TABLE_NO_FOUND")
            End Get
        End Property

        Friend ReadOnly Property MESSAGE_FIRST_ERROR_OBJECT_NOTINIT() As String
            Get
                Return ResourceManager.GetString("MESSAGE_FIRST_ERROR_OBJECT_NOTINIT")
            End Get
        End Property

        Friend ReadOnly Property SEARCH_ENTITY_OBJ_MSG_ERROR() As String
            Get
                Return ResourceManager.GetString("SEARCH_ENTITY_OBJ_MSG_ERROR")
            End Get
        End Property

        Friend ReadOnly Property iFirmaDelDocumentoGetEntityObjectSql() As String
            Get
                Return ResourceManager.GetString("iFirmaDelDocumentoGetEntityObjectSql")
            End Get
        End Property

        Friend ReadOnly Property iFirmaDelDocumentoGetEntityObjectId() As String
            Get
                Return ResourceManager.GetString("iFirmaDelDocumentoGetEntityObjectId")
            End Get
        End Property

        Friend ReadOnly Property iFirmaDelDocumentoDeleteSql() As String
            Get
                Return ResourceManager.GetString("iFirmaDelDocumentoDeleteSql")
            End Get
        End Property

        Friend ReadOnly Property iFirmaDelDocumentoGetEntityObjectByGrupoSql() As String
            Get
                Return ResourceManager.GetString("iFirmaDelDocumentoGetEntityObjectByGrupoSql")
            End Get
        End Property

        Friend ReadOnly Property iFirmaDelDocumentoGetEntityObjectByCicloGrupoSql() As String
            Get
                Return ResourceManager.GetString("iFirmaDelDocumentoGetEntityObjectByCicloGrupoSql")
            End Get
        End Property

        Friend ReadOnly Property GetEntityObjectReadCicloDocumento() As String
            Get
                Return ResourceManager.GetString("GetEntityObjectReadCicloDocumento")
            End Get
        End Property

        Friend ReadOnly Property OrderByorden() As String
            Get
                Return ResourceManager.GetString("OrderByorden")
            End Get
        End Property

        Friend ReadOnly Property GetEntityObjectReadCicloDocumentoOrden() As String
            Get
                Return ResourceManager.GetString("GetEntityObjectReadCicloDocumentoOrden")
            End Get
        End Property

        Friend ReadOnly Property iFirmaDelDocumentoGetEntityObjectByIdDoc() As String
            Get
                Return ResourceManager.GetString("iFirmaDelDocumentoGetEntityObjectByIdDoc")
            End Get
        End Property

        Friend ReadOnly Property TriggerInsert() As String
            Get
                Return ResourceManager.GetString("TriggerInsert")
            End Get
        End Property

        Friend ReadOnly Property TriggerUpdate() As String
            Get
                Return ResourceManager.GetString("TriggerUpdate")
            End Get
        End Property

        Friend ReadOnly Property ExistsDefaultTrigger() As String
            Get
                Return ResourceManager.GetString("ExistsDefaultTrigger")
            End Get
        End Property

        Friend ReadOnly Property ExistsBookTrigger() As String
            Get
                Return ResourceManager.GetString("ExistsBookTrigger")
            End Get
        End Property

        Friend ReadOnly Property GetTriggerDefinition() As String
            Get
                Return ResourceManager.GetString("GetTriggerDefinition")
            End Get
        End Property

        Friend ReadOnly Property iFirmaDelDocumentoTriggerDef() As String
            Get
                Return ResourceManager.GetString("iFirmaDelDocumentoTriggerDef")
            End Get
        End Property

        Friend ReadOnly Property GET_ENTITY_OBJ_MSG_ERROR() As String
            Get
                Return ResourceManager.GetString("GET_ENTITY_OBJ_MSG_ERROR")
            End Get
        End Property

        Friend ReadOnly Property INSERT_ENTITY_OBJ_MSG_ERROR() As String
            Get
                Return ResourceManager.GetString("INSERT_ENTITY_OBJ_MSG_ERROR")
            End Get
        End Property

        Friend ReadOnly Property UPDATE_ENTITY_OBJ_MSG_ERROR() As String
            Get
                Return ResourceManager.GetString("UPDATE_ENTITY_OBJ_MSG_ERROR")
            End Get
        End Property
        Friend ReadOnly Property ClsScheduleConfigDAL_ObjetoNoPoblado() As String
            Get
                Return ResourceManager.GetString("ClsScheduleConfigDAL_ObjetoNoPoblado")
            End Get
        End Property

        Friend ReadOnly Property ClsScheduleConfigDAL_IdDelMaestroNOValidoONoSuministrado() As String
            Get
                Return ResourceManager.GetString("ClsScheduleConfigDAL_IdDelMaestroNOValidoONoSuministrado")
            End Get
        End Property

        Friend ReadOnly Property ClsScheduleConfigDAL_CodigoNOValidoONoSuministrado() As String
            Get
                Return ResourceManager.GetString("ClsScheduleConfigDAL_CodigoNOValidoONoSuministrado")
            End Get
        End Property

        Friend ReadOnly Property ClsScheduleConfigDAL_DescripcionNOValidaONoSuministrada() As String
            Get
                Return ResourceManager.GetString("ClsScheduleConfigDAL_DescripcionNOValidaONoSuministrada")
            End Get
        End Property

        Friend ReadOnly Property ClsScheduleConfigDAL_IDAyudaNOValidoONoSuministrado() As String
            Get
                Return ResourceManager.GetString("ClsScheduleConfigDAL_IDAyudaNOValidoONoSuministrado")
            End Get
        End Property

        Friend ReadOnly Property ClsScheduleConfigDAL_IdNOValidoONoSuministrado() As String
            Get
                Return ResourceManager.GetString("ClsScheduleConfigDAL_IdNOValidoONoSuministrado")
            End Get
        End Property

        Friend ReadOnly Property ClsScheduleConfigDAL_NombreNOValidoONoSuministrado() As String
            Get
                Return ResourceManager.GetString("ClsScheduleConfigDAL_NombreNOValidoONoSuministrado")
            End Get
        End Property

        Friend ReadOnly Property ClsScheduleConfigDAL_NombreDeLaVistaNOValidaONoSuministrada() As String
            Get
                Return ResourceManager.GetString("ClsScheduleConfigDAL_NombreDeLaVistaNOValidaONoSuministrada")
            End Get
        End Property

        Friend ReadOnly Property ClsScheduleConfigDAL_Oops() As String
            Get
                Return ResourceManager.GetString("ClsScheduleConfigDAL_Oops")
            End Get
        End Property

        Friend ReadOnly Property ClsScheduleConfigDAL_YaExisteUnaConfiguracionDeProcesosConEseCodigo() As String
            Get
                Return ResourceManager.GetString("ClsScheduleConfigDAL_YaExisteUnaConfiguracionDeProcesosConEseCodigo")
            End Get
        End Property
    End Module
End Namespace
