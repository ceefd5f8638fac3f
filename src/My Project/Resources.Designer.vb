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

        ' Internal books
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

        ' Internal books: CLS_DatabaseConnection and CLS_FirmaDelDocumentoDAL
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

        ' eBOOK reports: the SQL and texts of CLS_Conf_ReportesDAL.
        Friend ReadOnly Property ValidaDato_ReporteNombre() As String
            Get
                Return ResourceManager.GetString("ValidaDato_ReporteNombre")
            End Get
        End Property

        Friend ReadOnly Property SQLExistsNombre_ReportesB() As String
            Get
                Return ResourceManager.GetString("SQLExistsNombre_ReportesB")
            End Get
        End Property

        Friend ReadOnly Property ValidaDato_ReporteExisteNombre() As String
            Get
                Return ResourceManager.GetString("ValidaDato_ReporteExisteNombre")
            End Get
        End Property

        Friend ReadOnly Property SQL_Clear_Questions() As String
            Get
                Return ResourceManager.GetString("SQL_Clear_Questions")
            End Get
        End Property

        Friend ReadOnly Property Get_Report_Questions() As String
            Get
                Return ResourceManager.GetString("Get_Report_Questions")
            End Get
        End Property

        Friend ReadOnly Property TypeField() As String
            Get
                Return ResourceManager.GetString("TypeField")
            End Get
        End Property

        Friend ReadOnly Property NameField() As String
            Get
                Return ResourceManager.GetString("NameField")
            End Get
        End Property

        Friend ReadOnly Property CheckBoxLabel() As String
            Get
                Return ResourceManager.GetString("CheckBoxLabel")
            End Get
        End Property

        Friend ReadOnly Property DropListLabel() As String
            Get
                Return ResourceManager.GetString("DropListLabel")
            End Get
        End Property

        Friend ReadOnly Property TextLabel() As String
            Get
                Return ResourceManager.GetString("TextLabel")
            End Get
        End Property

        Friend ReadOnly Property DateLabel() As String
            Get
                Return ResourceManager.GetString("DateLabel")
            End Get
        End Property

        Friend ReadOnly Property ParameterLabel() As String
            Get
                Return ResourceManager.GetString("ParameterLabel")
            End Get
        End Property

        Friend ReadOnly Property ParameterDL() As String
            Get
                Return ResourceManager.GetString("ParameterDL")
            End Get
        End Property

        Friend ReadOnly Property ParameterT() As String
            Get
                Return ResourceManager.GetString("ParameterT")
            End Get
        End Property

        Friend ReadOnly Property ParameterD() As String
            Get
                Return ResourceManager.GetString("ParameterD")
            End Get
        End Property

        Friend ReadOnly Property Separator() As String
            Get
                Return ResourceManager.GetString("Separator")
            End Get
        End Property

        Friend ReadOnly Property SQLExistFormat() As String
            Get
                Return ResourceManager.GetString("SQLExistFormat")
            End Get
        End Property

        Friend ReadOnly Property SQLTypeProcedure() As String
            Get
                Return ResourceManager.GetString("SQLTypeProcedure")
            End Get
        End Property

        Friend ReadOnly Property AlterCreate() As String
            Get
                Return ResourceManager.GetString("AlterCreate")
            End Get
        End Property

        Friend ReadOnly Property CreateProcedureFormat() As String
            Get
                Return ResourceManager.GetString("CreateProcedureFormat")
            End Get
        End Property

        Friend ReadOnly Property SPFormatName() As String
            Get
                Return ResourceManager.GetString("SPFormatName")
            End Get
        End Property

        Friend ReadOnly Property UseLorvavexReportes() As String
            Get
                Return ResourceManager.GetString("UseLorvavexReportes")
            End Get
        End Property

        Friend ReadOnly Property SPDefinitionFormatComment() As String
            Get
                Return ResourceManager.GetString("SPDefinitionFormatComment")
            End Get
        End Property

        Friend ReadOnly Property PermissionsGrant() As String
            Get
                Return ResourceManager.GetString("PermissionsGrant")
            End Get
        End Property

        Friend ReadOnly Property SetAnsiNull() As String
            Get
                Return ResourceManager.GetString("SetAnsiNull")
            End Get
        End Property

        Friend ReadOnly Property BeginStatement() As String
            Get
                Return ResourceManager.GetString("BeginStatement")
            End Get
        End Property

        Friend ReadOnly Property SqlStatement() As String
            Get
                Return ResourceManager.GetString("SqlStatement")
            End Get
        End Property

        Friend ReadOnly Property EndStatement() As String
            Get
                Return ResourceManager.GetString("EndStatement")
            End Get
        End Property

        Friend ReadOnly Property SQLExistLanguage() As String
            Get
                Return ResourceManager.GetString("SQLExistLanguage")
            End Get
        End Property

        Friend ReadOnly Property SPFormat() As String
            Get
                Return ResourceManager.GetString("SPFormat")
            End Get
        End Property

        Friend ReadOnly Property SQLFindBy() As String
            Get
                Return ResourceManager.GetString("SQLFindBy")
            End Get
        End Property

        Friend ReadOnly Property BySpace() As String
            Get
                Return ResourceManager.GetString("BySpace")
            End Get
        End Property

        Friend ReadOnly Property ByCommillas() As String
            Get
                Return ResourceManager.GetString("ByCommillas")
            End Get
        End Property

        Friend ReadOnly Property AndClause() As String
            Get
                Return ResourceManager.GetString("AndClause")
            End Get
        End Property

        Friend ReadOnly Property ByDescripcion() As String
            Get
                Return ResourceManager.GetString("ByDescripcion")
            End Get
        End Property

        Friend ReadOnly Property ByReportType() As String
            Get
                Return ResourceManager.GetString("ByReportType")
            End Get
        End Property

        Friend ReadOnly Property ByReporteX() As String
            Get
                Return ResourceManager.GetString("ByReporteX")
            End Get
        End Property

        Friend ReadOnly Property ByProcedimiento() As String
            Get
                Return ResourceManager.GetString("ByProcedimiento")
            End Get
        End Property

        Friend ReadOnly Property SQLWhereReporte() As String
            Get
                Return ResourceManager.GetString("SQLWhereReporte")
            End Get
        End Property

        Friend ReadOnly Property CriterioVacio_Find() As String
            Get
                Return ResourceManager.GetString("CriterioVacio_Find")
            End Get
        End Property

        Friend ReadOnly Property ByIdReportesw() As String
            Get
                Return ResourceManager.GetString("ByIdReportesw")
            End Get
        End Property

        Friend ReadOnly Property ByReporte() As String
            Get
                Return ResourceManager.GetString("ByReporte")
            End Get
        End Property

        Friend ReadOnly Property ByReporteXw() As String
            Get
                Return ResourceManager.GetString("ByReporteXw")
            End Get
        End Property

        Friend ReadOnly Property ByReporteStored() As String
            Get
                Return ResourceManager.GetString("ByReporteStored")
            End Get
        End Property

        Friend ReadOnly Property SQLWhereAnd() As String
            Get
                Return ResourceManager.GetString("SQLWhereAnd")
            End Get
        End Property

        Friend ReadOnly Property OrderByClause() As String
            Get
                Return ResourceManager.GetString("OrderByClause")
            End Get
        End Property

        Friend ReadOnly Property SQLWhereSinCriterio() As String
            Get
                Return ResourceManager.GetString("SQLWhereSinCriterio")
            End Get
        End Property

        Friend ReadOnly Property SQLSimpleFindBy() As String
            Get
                Return ResourceManager.GetString("SQLSimpleFindBy")
            End Get
        End Property

        Friend ReadOnly Property IDLabel() As String
            Get
                Return ResourceManager.GetString("IDLabel")
            End Get
        End Property

        Friend ReadOnly Property NameLabel() As String
            Get
                Return ResourceManager.GetString("NameLabel")
            End Get
        End Property

        Friend ReadOnly Property SWFindBy() As String
            Get
                Return ResourceManager.GetString("SWFindBy")
            End Get
        End Property

        Friend ReadOnly Property MSGException() As String
            Get
                Return ResourceManager.GetString("MSGException")
            End Get
        End Property

        Friend ReadOnly Property IniciaProgramador() As String
            Get
                Return ResourceManager.GetString("IniciaProgramador")
            End Get
        End Property

        Friend ReadOnly Property ListlabelTypeNameExistsSP() As String
            Get
                Return ResourceManager.GetString("ListlabelTypeNameExistsSP")
            End Get
        End Property

        Friend ReadOnly Property SQLProcedureTypeFilter() As String
            Get
                Return ResourceManager.GetString("SQLProcedureTypeFilter")
            End Get
        End Property

        Friend ReadOnly Property SQLOrderObjNam() As String
            Get
                Return ResourceManager.GetString("SQLOrderObjNam")
            End Get
        End Property

        Friend ReadOnly Property AlterLabel() As String
            Get
                Return ResourceManager.GetString("AlterLabel")
            End Get
        End Property

        Friend ReadOnly Property CreateLabel() As String
            Get
                Return ResourceManager.GetString("CreateLabel")
            End Get
        End Property

        Friend ReadOnly Property StarProcede() As String
            Get
                Return ResourceManager.GetString("StarProcede")
            End Get
        End Property

        Friend ReadOnly Property SqlUsePermissions() As String
            Get
                Return ResourceManager.GetString("SqlUsePermissions")
            End Get
        End Property

        Friend ReadOnly Property SQL_Header_create_aSP2() As String
            Get
                Return ResourceManager.GetString("SQL_Header_create_aSP2")
            End Get
        End Property

        Friend ReadOnly Property LineBreak() As String
            Get
                Return ResourceManager.GetString("LineBreak")
            End Get
        End Property

        Friend ReadOnly Property SQL_Header_create_bSP2() As String
            Get
                Return ResourceManager.GetString("SQL_Header_create_bSP2")
            End Get
        End Property

        Friend ReadOnly Property SQL_Header_GrantSP2() As String
            Get
                Return ResourceManager.GetString("SQL_Header_GrantSP2")
            End Get
        End Property

        Friend ReadOnly Property SetAnsiNullSP2() As String
            Get
                Return ResourceManager.GetString("SetAnsiNullSP2")
            End Get
        End Property

        Friend ReadOnly Property SQL_Header_AsSP2() As String
            Get
                Return ResourceManager.GetString("SQL_Header_AsSP2")
            End Get
        End Property

        Friend ReadOnly Property SQL_Header_BeginSP2() As String
            Get
                Return ResourceManager.GetString("SQL_Header_BeginSP2")
            End Get
        End Property

        Friend ReadOnly Property SQL_Header_create_cSP2() As String
            Get
                Return ResourceManager.GetString("SQL_Header_create_cSP2")
            End Get
        End Property

        Friend ReadOnly Property ExceptionMessage() As String
            Get
                Return ResourceManager.GetString("ExceptionMessage")
            End Get
        End Property

        Friend ReadOnly Property Messgeannotation() As String
            Get
                Return ResourceManager.GetString("Messgeannotation")
            End Get
        End Property

        Friend ReadOnly Property SQLFindAdvanced() As String
            Get
                Return ResourceManager.GetString("SQLFindAdvanced")
            End Get
        End Property

        Friend ReadOnly Property DeleteReportJasper() As String
            Get
                Return ResourceManager.GetString("DeleteReportJasper")
            End Get
        End Property

        Friend ReadOnly Property BuscaAvanzGenerica2() As String
            Get
                Return ResourceManager.GetString("BuscaAvanzGenerica2")
            End Get
        End Property

        Friend ReadOnly Property BuscaAvanzGenerica6() As String
            Get
                Return ResourceManager.GetString("BuscaAvanzGenerica6")
            End Get
        End Property

        Friend ReadOnly Property BuscaAvanzGenerica1() As String
            Get
                Return ResourceManager.GetString("BuscaAvanzGenerica1")
            End Get
        End Property

        Friend ReadOnly Property BuscaAvanzGenerica9() As String
            Get
                Return ResourceManager.GetString("BuscaAvanzGenerica9")
            End Get
        End Property

        Friend ReadOnly Property BuscaAvanzGenerica4() As String
            Get
                Return ResourceManager.GetString("BuscaAvanzGenerica4")
            End Get
        End Property

        Friend ReadOnly Property BuscaAvanzGenerica5() As String
            Get
                Return ResourceManager.GetString("BuscaAvanzGenerica5")
            End Get
        End Property

        Friend ReadOnly Property BuscaAvanzGenerica3() As String
            Get
                Return ResourceManager.GetString("BuscaAvanzGenerica3")
            End Get
        End Property

        Friend ReadOnly Property MinetraPiolaDataGetInfoCompania() As String
            Get
                Return ResourceManager.GetString("MinetraPiolaDataGetInfoCompania")
            End Get
        End Property

        Friend ReadOnly Property MinetraPiolaDataGetDocumentNumber() As String
            Get
                Return ResourceManager.GetString("MinetraPiolaDataGetDocumentNumber")
            End Get
        End Property

        Friend ReadOnly Property MinetraPiolaDataErrorOnGet() As String
            Get
                Return ResourceManager.GetString("MinetraPiolaDataErrorOnGet")
            End Get
        End Property

        Friend ReadOnly Property CreateRecalculaNiveles() As String
            Get
                Return ResourceManager.GetString("CreateRecalculaNiveles")
            End Get
        End Property

        Friend ReadOnly Property AltaCuentasClientes() As String
            Get
                Return ResourceManager.GetString("AltaCuentasClientes")
            End Get
        End Property

        Friend ReadOnly Property SelectViewTable() As String
            Get
                Return ResourceManager.GetString("SelectViewTable")
            End Get
        End Property

        Friend ReadOnly Property SelectCountViewTable() As String
            Get
                Return ResourceManager.GetString("SelectCountViewTable")
            End Get
        End Property

        Friend ReadOnly Property CreateOrAlterViewTable() As String
            Get
                Return ResourceManager.GetString("CreateOrAlterViewTable")
            End Get
        End Property
    End Module
End Namespace
