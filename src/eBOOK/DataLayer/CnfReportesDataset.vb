Namespace eBOOK.DataLayer

    ''' <summary>
    ''' Columns of REPT_REPORTES.
    ''' </summary>
    Public NotInheritable Class CnfReportesDataset
        ''' <summary>
        ''' These are the column names for reading REPT_REPORTES rows by name. Rept_Cadena and
        ''' Rept_Sql each come in three columns: a base one, then 2 and 3. Code that reads one of
        ''' them should decide whether it also needs the numbered columns.
        ''' </summary>
        Public Const REP_ID As String = "Rept_Id"
        Public Const REP_NOMBRE As String = "Rept_Nombre"
        Public Const REP_CADENA As String = "Rept_Cadena"
        Public Const REP_CADENA2 As String = "Rept_Cadena2"
        Public Const REP_CADENA3 As String = "Rept_Cadena3"
        Public Const REP_BASICO As String = "Rept_Basico"
        Public Const REP_SQL As String = "Rept_Sql"
        Public Const REP_SQL2 As String = "Rept_Sql2"
        Public Const REP_SQL3 As String = "Rept_Sql3"
        Public Const REP_REPORTEX As String = "Rept_ReporteX"
        Public Const REP_TABLERO As String = "Rept_Tablero"
        Public Const REP_STOREDPROC As String = "Rept_StoredProc"
        Public Const REP_ESTATUS As String = "Rept_Estatus"
        Public Const REP_COMMON_TEMPLATE As String = "Rept_Common_Template"
        Public Const REP_GENERATEXLS As String = "Rept_GenerateXLS"
        Public Const REP_GENERATEXML As String = "Rept_GenerateXML"
        Public Const REP_IDHELPMAIL As String = "Rept_IdHelpMail"
    End Class

End Namespace
