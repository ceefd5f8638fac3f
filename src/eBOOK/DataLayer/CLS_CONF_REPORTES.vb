Imports LORVAVEX.MINETRA.CoreFoundation.Common
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer
Imports LORVAVEX.EVRERA
Namespace eBOOK.DataLayer
''' <summary>
''' Each instance maps one row of REPT_REPORTES. Long text fields are stored across three columns
''' each and rebuilt on load.
''' </summary>
Public Class CLS_CONF_REPORTES

#Region "Atributos"
    Private _Id As Integer
    Private _Nombre As String = String.Empty
    Private _Cadena As String = String.Empty
    Private _Basico As Boolean = False
    Private _SentenciaSql As String = String.Empty
    Private _ReporteX As Integer
    Private _Tablero As Integer
    Private _StoredProccedure As String = String.Empty
    ''' <summary>
    ''' New instances start as ACTIVO, so an inserted report is active and a default search
    ''' criterion filters on ACTIVO.
    ''' </summary>
    Private _Estatus As String = "ACTIVO"
    Private _Common_Template As Boolean = False
    Private _GenerateXLS As Boolean
    Private _GenerateXML As Boolean
    Private _IdHelpMail As Integer
#End Region

#Region "Constructores"
    Public Sub New()
    End Sub
    ''' <summary>
    ''' Loads the active report with this id; if none is found, every field keeps its default.
    ''' </summary>
    Public Sub New(ByVal ReportId As Integer)
        ReadReport(ReportId)
    End Sub

    ''' <summary>
    ''' Loads the active report with this exact name; if none is found, every field keeps its
    ''' default.
    ''' </summary>
    Public Sub New(ByVal ReportName As String)
        ReadReport(ReportName)
    End Sub
#End Region

#Region "Propiedadades"
    Public Property Id() As Int32
        Get
            Return Me._Id
        End Get
        Set(ByVal Value As Int32)
            Me._Id = Value
        End Set
    End Property

    Public Property Nombre() As String
        Get
            Return Me._Nombre
        End Get
        Set(ByVal Value As String)
            Me._Nombre = Value
        End Set
    End Property

    Public Property Cadena() As String
        Get
            Return Me._Cadena
        End Get
        Set(ByVal Value As String)
            Me._Cadena = Value
        End Set
    End Property

    Public Property Basico() As Boolean
        Get
            Return Me._Basico
        End Get
        Set(ByVal Value As Boolean)
            Me._Basico = Value
        End Set
    End Property

    Public Property SentenciaSql() As String
        Get
            Return Me._SentenciaSql
        End Get
        Set(ByVal Value As String)
            Me._SentenciaSql = Value
        End Set
    End Property

    Public Property ReporteX() As Int32
        Get
            Return Me._ReporteX
        End Get
        Set(ByVal Value As Int32)
            Me._ReporteX = Value
        End Set
    End Property

    Public Property Tablero() As Int32
        Get
            Return Me._Tablero
        End Get
        Set(ByVal Value As Int32)
            Me._Tablero = Value
        End Set
    End Property

    Public Property StoredProc() As String
        Get
            Return Me._StoredProccedure
        End Get
        Set(ByVal Value As String)
            Me._StoredProccedure = Value
        End Set
    End Property

    Public Property Estatus() As String
        Get
            Return Me._Estatus
        End Get
        Set(ByVal Value As String)
            Me._Estatus = Value
        End Set
    End Property

    Public Property Common_Template() As Boolean
        Get
            Return Me._Common_Template
        End Get
        Set(ByVal value As Boolean)
            Me._Common_Template = value
        End Set
    End Property

    Public Property GenerateXLS() As Boolean
        Get
            Return Me._GenerateXLS
        End Get
        Set(ByVal value As Boolean)
            Me._GenerateXLS = value
        End Set
    End Property

    Public Property GenerateXML() As Boolean
        Get
            Return Me._GenerateXML
        End Get
        Set(ByVal value As Boolean)
            Me._GenerateXML = value
        End Set
    End Property

    Public Property IdHelpMail() As Integer
        Get
            Return Me._IdHelpMail
        End Get
        Set(ByVal value As Integer)
            Me._IdHelpMail = value
        End Set
    End Property


#End Region

#Region "Metodos DML"
    Public Overridable Function Insert() As Int32
        Try
            ' Cadena and SentenciaSql are each split into three 4000-character chunks because each
            ' column takes one chunk; for example, 9500 characters become 4000, 4000 and 1500, and
            ' anything past 12000 characters is not stored. The query then returns the largest
            ' Rept_Id in the table rather than an id tied to this statement.
            Return CInt(Common.DataLayer.DataAccess.SQL.SQLDisconectedSchema.ExecuteScalar("" _
            & "INSERT INTO REPT_REPORTES ( " _
            & "Rept_Nombre , " _
            & "Rept_Cadena," _
            & "Rept_Cadena2," _
            & "Rept_Cadena3," _
            & "Rept_Basico," _
            & "Rept_Sql," _
            & "Rept_Sql2," _
            & "Rept_Sql3," _
            & "Rept_ReporteX," _
            & "Rept_Tablero," _
            & "Rept_StoredProc," _
            & "Rept_Estatus," _
            & "Rept_Common_Template," _
            & "Rept_GenerateXLS," _
            & "Rept_GenerateXML) VALUES ('" _
            & Funciones.sqlEscape(Me._Nombre) & "'," _
            & "'" & (Funciones.sqlEscape(Mid(Me._Cadena, 1, 4000))) & "'," _
             & "'" & (Funciones.sqlEscape(Mid(Me._Cadena, 4001, 4000))) & "'," _
             & "'" & (Funciones.sqlEscape(Mid(Me._Cadena, 8001, 4000))) & "'," _
            & IIf(Me._Basico, 1, 0) & "," _
            & "'" & (Funciones.sqlEscape(Mid(Me._SentenciaSql, 1, 4000))) & "'," _
            & "'" & (Funciones.sqlEscape(Mid(Me._SentenciaSql, 4001, 4000))) & "'," _
            & "'" & (Funciones.sqlEscape(Mid(Me._SentenciaSql, 8001, 4000))) & "'," _
            & IIf(Me._ReporteX <> 0, 1, 0) & "," _
            & Me._Tablero & "," _
            & "'" & Funciones.sqlEscape(Me._StoredProccedure) & "'," _
            & "'" & Funciones.sqlEscape(If(Me._Estatus, String.Empty)) & "'," _
            & IIf(Me._Common_Template, 1, 0) & "," _
            & IIf(Me._GenerateXLS, 1, 0) & "," _
            & IIf(Me._GenerateXML, 1, 0) & ") SELECT MAX(RA.Rept_Id) FROM REPT_REPORTES RA", EVRERA.[GLOBAL].CONFIG.SystemConnectionString))
        Catch ex As Exception
            Console.WriteLine("Error en Insert: " & ex.TargetSite.Name & "-" & ex.Message)
            Throw ex
        End Try
    End Function

    Public Function Update() As Int32
        Try
            Return CInt(Common.DataLayer.DataAccess.SQL.SQLDisconectedSchema.ExecuteScalar("" _
            & "UPDATE REPT_REPORTES SET " _
            & "Rept_Nombre = '" & Funciones.sqlEscape(Me._Nombre) & "'," _
            & "Rept_Cadena = '" & Funciones.sqlEscape(Mid(Me.Cadena, 1, 4000)) & "'," & _
            "Rept_Cadena2 = '" & Funciones.sqlEscape(Mid(Me.Cadena, 4001, 4000)) & "'," & _
            "Rept_Cadena3 = '" & Funciones.sqlEscape(Mid(Me.Cadena, 8001, 4000)) & "'," & _
            "Rept_Basico = " & IIf(Me._Basico, 1, 0) & "," _
            & "Rept_Sql = '" & Funciones.sqlEscape(Mid(Me.SentenciaSql, 1, 4000)) & "'," & _
             "Rept_Sql2 = '" & Funciones.sqlEscape(Mid(Me.SentenciaSql, 4001, 4000)) & "'," & _
             "Rept_Sql3 = '" & Funciones.sqlEscape(Mid(Me.SentenciaSql, 8001, 4000)) & "'," & _
            "Rept_ReporteX = " & IIf(Me._ReporteX <> 0, 1, 0) & "," _
            & "Rept_Tablero = " & Me._Tablero & "," _
            & "Rept_StoredProc = '" & Funciones.sqlEscape(Me._StoredProccedure) & "'," _
            & "Rept_Estatus = '" & Funciones.sqlEscape(If(Me._Estatus, String.Empty)) & "', " _
            & "Rept_Common_template = " & IIf(Me._Common_Template, 1, 0) & "," _
            & "Rept_GenerateXLS = " & IIf(Me._GenerateXLS, 1, 0) & "," _
            & "Rept_GenerateXML = " & IIf(Me._GenerateXML, 1, 0) & " " _
            & "WHERE Rept_Id = " & Me._Id, EVRERA.[GLOBAL].CONFIG.SystemConnectionString))
        Catch ex As Exception
            Console.WriteLine("Error en Update: " & ex.TargetSite.Name & "-" & ex.Message)
            Throw ex
        End Try
    End Function

    Public Function Delete() As Int32
        Try
            Return CInt(Common.DataLayer.DataAccess.SQL.SQLDisconectedSchema.ExecuteScalar("DELETE FROM REPT_REPORTES " _
            & "WHERE Rept_Id = " & Me._Id, EVRERA.[GLOBAL].CONFIG.SystemConnectionString))
        Catch ex As Exception
            Console.WriteLine("Error en Delete: " & ex.TargetSite.Name & "-" & ex.Message)
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' This keeps the row but marks it INACTIVO, which hides it from both ReadReport lookups.
    ''' Delete removes the row outright.
    ''' </summary>
    Public Function DeleteLogic() As Int32
        Try
            Return CInt(Common.DataLayer.DataAccess.SQL.SQLDisconectedSchema.ExecuteScalar("UPDATE REPT_REPORTES SET " _
            & "Rept_Estatus='INACTIVO'" _
            & " WHERE Rept_Id = " & Me._Id, EVRERA.[GLOBAL].CONFIG.SystemConnectionString))
        Catch ex As Exception
            Console.WriteLine("Error en Delete: " & ex.TargetSite.Name & "-" & ex.Message)
            Throw ex
        End Try
    End Function
#End Region

#Region "Metodos privados"
    Private Sub ReadReport(ByVal row As DataRow)
        Try
            If row IsNot Nothing Then

                ' Id is set only when the column is not DBNull; otherwise the field keeps its
                ' previous value.
                If Not IsDBNull(row(CnfReportesDataset.REP_ID)) Then _
                    Me._Id = CInt(row(CnfReportesDataset.REP_ID))

                Me._Nombre = row(CnfReportesDataset.REP_NOMBRE).ToString.Trim
                Me._Cadena = (row(CnfReportesDataset.REP_CADENA).ToString _
                & row(CnfReportesDataset.REP_CADENA2).ToString _
                & row(CnfReportesDataset.REP_CADENA3).ToString).Trim

                If Not IsDBNull(row(CnfReportesDataset.REP_BASICO)) Then _
                    Me._Basico = CBool(row(CnfReportesDataset.REP_BASICO))

                ' The SentenciaSql chunks are joined without trimming, so whitespace that falls at
                ' a 4000-character boundary survives the round trip.
                Me._SentenciaSql = row(CnfReportesDataset.REP_SQL).ToString _
                & row(CnfReportesDataset.REP_SQL2).ToString _
                & row(CnfReportesDataset.REP_SQL3).ToString

                ' ReporteX is normalized to 0 or 1 on load, matching what Insert and Update write.
                If Not IsDBNull(row(CnfReportesDataset.REP_REPORTEX)) Then _
                    Me._ReporteX = CInt(IIf((CBool(row(CnfReportesDataset.REP_REPORTEX))), 1, 0))

                If Not IsDBNull(row(CnfReportesDataset.REP_TABLERO)) Then _
                    Me._Tablero = CType(row(CnfReportesDataset.REP_TABLERO), Int32)

                Me._StoredProccedure = row(CnfReportesDataset.REP_STOREDPROC).ToString.Trim

                Me._Estatus = row(CnfReportesDataset.REP_ESTATUS).ToString.Trim

                If Not IsDBNull(row(CnfReportesDataset.REP_COMMON_TEMPLATE)) Then _
                    Me._Common_Template = CType(row(CnfReportesDataset.REP_COMMON_TEMPLATE), Boolean)

                If Not IsDBNull(row(CnfReportesDataset.REP_GENERATEXLS)) Then _
                    Me._GenerateXLS = CType(row(CnfReportesDataset.REP_GENERATEXLS), Boolean)

                If Not IsDBNull(row(CnfReportesDataset.REP_GENERATEXML)) Then _
                    Me._GenerateXML = CType(row(CnfReportesDataset.REP_GENERATEXML), Boolean)

                If Not IsDBNull(row(CnfReportesDataset.REP_IDHELPMAIL)) Then _
                    Me._IdHelpMail = CType(row(CnfReportesDataset.REP_IDHELPMAIL), Int32)

            Else
                ' A missing row is reported as an exception, and the catch below rewraps it with
                ' the "Error en ReadReport" prefix.
                Throw New Exception("CLS_CONF_REPORTES.ReadReport: El objeto DataRow es nulo")
            End If
        Catch ex As Exception
            Dim msg As String = String.Format("Error en ReadReport: {0}", ex.Message)
            Console.WriteLine(msg)
            Throw New Exception(msg)
        End Try
    End Sub
    ''' <summary>
    ''' When no active row matches, nothing is loaded and the object keeps its defaults, so Id stays
    ''' 0. Inactive reports are never loaded by id or by name.
    ''' </summary>
    Private Sub ReadReport(ByVal Id As Int32)
        Try
            Dim dt As DataTable = _
            MINETRA.CoreFoundation.Common.DataLayer.DataAccess.SQL.SQLDisconectedSchema.ExecuteDatatable("SELECT R.* FROM REPT_REPORTES R " _
            & "WHERE R.Rept_Id = " & Id & " AND Rept_Estatus <> 'INACTIVO'", EVRERA.[GLOBAL].CONFIG.SystemConnectionString)

            ' Only the first row is used when more than one matches.
            If Not dt Is Nothing AndAlso dt.Rows.Count > 0 Then
                ReadReport(dt.Rows(0))
            End If
        Catch ex As Exception
            ' A failure in the row overload is wrapped a second time here. The caller then sees a
            ' plain Exception whose message reads "Error en ReadReport: Error en ReadReport: ...".
            Dim msg As String = String.Format("Error en ReadReport: {0}", ex.Message)
            Console.WriteLine(msg)
            Throw New Exception(msg)
        End Try
    End Sub
    Private Sub ReadReport(ByVal s As String)
        Try
            Dim dt As DataTable = _
            MINETRA.CoreFoundation.Common.DataLayer.DataAccess.SQL.SQLDisconectedSchema.ExecuteDatatable(String.Format("SELECT R.* FROM REPT_REPORTES R " _
            & "WHERE R.Rept_Nombre = '{0}' AND Rept_Estatus <> 'INACTIVO'", Funciones.sqlEscape(If(s, String.Empty))), EVRERA.[GLOBAL].CONFIG.SystemConnectionString)

            If Not dt Is Nothing AndAlso dt.Rows.Count > 0 Then
                ReadReport(dt.Rows(0))
            End If
        Catch ex As Exception
            Dim msg As String = String.Format("Error en ReadReport: {0}", ex.Message)
            Console.WriteLine(msg)
            Throw New Exception(msg)
        End Try
    End Sub
#End Region

#Region "Metodos Publicos"
    Public Function HasQuestion() As Boolean
        Try
            If 0 < CInt(MINETRA.CoreFoundation.Common.DataLayer.DataAccess.SQL.SQLDisconectedSchema.ExecuteScalar("SELECT COUNT(*) FROM PREG_PREGUNTAS " _
            & "WHERE Preg_TipoPreg_Id IN ( " _
            & "SELECT TIPOP_ID FROM TIPOP_TIPO_PREGUNTAS WHERE TIPOP_REPORTE =" & Me._Id & ")", EVRERA.[GLOBAL].CONFIG.SystemConnectionString)) Then Return True

            Return False
        Catch ex As Exception
            Console.WriteLine("Error en HasQuestion: " & ex.Message)
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Each criterion is compared against a freshly constructed instance, and only values that
    ''' differ from those defaults become filters. Searching for Basico = False, Id = 0, ReporteX =
    ''' 0 or Tablero = 0 therefore adds no condition. Estatus is always filtered, and it defaults to
    ''' ACTIVO.
    ''' </summary>
    Public Shared Function FindBy(ByVal Reporte As CLS_CONF_REPORTES) As List(Of CLS_CONF_REPORTES)
        Try
            Dim CadSql As String = String.Empty
            If Not Reporte Is Nothing Then
                Dim vReporte As New CLS_CONF_REPORTES
                With Reporte
                    If .Basico <> vReporte.Basico Then
                        If CadSql.Trim() = String.Empty Then
                            CadSql &= " Rept_Basico = " & IIf(.Basico, 1, 0)
                        Else
                            CadSql &= " AND Rept_Basico = " & IIf(.Basico, 1, 0)
                        End If
                    End If
                    If .Common_Template <> vReporte.Common_Template Then
                        If CadSql.Trim() = String.Empty Then
                            CadSql &= " Rept_common_template = " & IIf(.Common_Template, 1, 0)
                        Else
                            CadSql &= " AND Rept_common_template = " & IIf(.Common_Template, 1, 0)
                        End If
                    End If
                    If CadSql.Trim() = String.Empty Then
                        ' Estatus is added unconditionally so that every search is limited to one
                        ' status. A null Estatus compares against an empty string.
                        CadSql &= " Rept_Estatus = '" & Funciones.sqlEscape(If(.Estatus, String.Empty)) & "' "
                    Else
                        CadSql &= " AND Rept_Estatus = '" & Funciones.sqlEscape(If(.Estatus, String.Empty)) & "' "
                    End If
                    If .Id <> vReporte.Id Then
                        If CadSql.Trim() = String.Empty Then
                            CadSql &= " Rept_Id = " & .Id
                        Else
                            CadSql &= " AND Rept_Id = " & .Id
                        End If
                    End If
                    ' Nombre and StoredProc must not be Nothing here, because Trim is called on
                    ' them. They match case-insensitively against the empty default and are then
                    ' searched as substrings with LIKE.
                    If .Nombre.Trim.ToUpper <> vReporte.Nombre.Trim.ToUpper Then
                        If CadSql.Trim() = String.Empty Then
                            CadSql &= " Rept_Nombre LIKE '%" & Funciones.sqlEscape(.Nombre) & "%' "
                        Else
                            CadSql &= " AND Rept_Nombre LIKE '%" & Funciones.sqlEscape(.Nombre) & "%' "
                        End If
                    End If
                    If .ReporteX <> vReporte.ReporteX Then
                        If CadSql.Trim() = String.Empty Then
                            CadSql &= " Rept_ReporteX = " & .ReporteX
                        Else
                            CadSql &= " AND Rept_ReporteX = " & .ReporteX
                        End If
                    End If
                    If .StoredProc.Trim.ToUpper <> vReporte.StoredProc.Trim.ToUpper Then
                        If CadSql.Trim() = String.Empty Then
                            CadSql &= " Rept_StoredProc LIKE '%" & Funciones.sqlEscape(.StoredProc) & "%' "
                        Else
                            CadSql &= " AND Rept_StoredProc LIKE '%" & Funciones.sqlEscape(.StoredProc) & "%' "
                        End If
                    End If
                    If .Tablero <> vReporte.Tablero Then
                        If CadSql.Trim() = String.Empty Then
                            CadSql &= " Rept_Tablero = " & .Tablero
                        Else
                            CadSql &= " AND Rept_Tablero = " & .Tablero
                        End If
                    End If
                End With
                ' WHERE is prefixed only when some condition exists. Because Estatus always adds
                ' one, every search is filtered.
                If CadSql.Trim() <> String.Empty Then
                    CadSql = String.Format("WHERE {0}", CadSql)
                End If
                ' The search runs the assembled conditions against all columns of REPT_REPORTES.
                Dim dt As DataTable = _
                MINETRA.CoreFoundation.Common.DataLayer.DataAccess.SQL.SQLDisconectedSchema.ExecuteDatatable(String.Format("SELECT * FROM REPT_REPORTES {0}", CadSql), EVRERA.[GLOBAL].CONFIG.SystemConnectionString)
                ' An empty result returns Nothing rather than an empty list, as does a Nothing
                ' criterion.
                If Not dt Is Nothing AndAlso dt.Rows.Count > 0 Then
                    Dim lista As New List(Of CLS_CONF_REPORTES)
                    ' Each match is reloaded by id through the constructor, which costs one extra
                    ' query per row. That load skips INACTIVO rows, so matches with that status
                    ' come back holding default field values.
                    For Each rw As DataRow In dt.Rows
                        lista.Add(New CLS_CONF_REPORTES(CInt(rw(CnfReportesDataset.REP_ID))))
                    Next
                    Return lista
                End If
            Else
                Console.WriteLine("No se encontraron regitros")
            End If
        Catch ex As Exception
            Console.WriteLine("Error en FindBy: " & ex.TargetSite.Name & "-" & ex.Message)
            Throw ex
        End Try
        ' This is reached when the criterion is Nothing or no rows match.
        Return Nothing
    End Function

    ''' <summary>
    ''' This is a lighter variant of FindBy that fills only Id and Nombre on each result and has no
    ''' Tablero filter. Errors are written to the console and swallowed, so Nothing means either no
    ''' rows or a failure.
    ''' </summary>
    Public Shared Function SimpleHelp_findBy(ByVal Report As CLS_CONF_REPORTES) As CLS_CONF_REPORTES()
        Try
            Dim cadsql As String = String.Empty
            If Report IsNot Nothing Then
                Dim vReporte As New CLS_CONF_REPORTES
                With Report
                    If .Basico <> vReporte.Basico Then
                        If cadsql.Trim() = String.Empty Then
                            cadsql &= " Rept_Basico = " & IIf(.Basico, 1, 0)
                        Else
                            cadsql &= " AND Rept_Basico = " & IIf(.Basico, 1, 0)
                        End If
                    End If
                    If .Common_Template <> vReporte.Common_Template Then
                        If cadsql.Trim() = String.Empty Then
                            cadsql &= " Rept_common_template = " & IIf(.Common_Template, 1, 0)
                        Else
                            cadsql &= " AND Rept_common_template = " & IIf(.Common_Template, 1, 0)
                        End If
                    End If
                    If cadsql.Trim() = String.Empty Then
                        cadsql &= " Rept_Estatus = '" & Funciones.sqlEscape(If(.Estatus, String.Empty)) & "' "
                    Else
                        cadsql &= " AND Rept_Estatus = '" & Funciones.sqlEscape(If(.Estatus, String.Empty)) & "' "
                    End If
                    If .Id <> vReporte.Id Then
                        If cadsql.Trim() = String.Empty Then
                            cadsql &= " Rept_Id = " & .Id
                        Else
                            cadsql &= " AND Rept_Id = " & .Id
                        End If
                    End If
                    If .Nombre.Trim.ToUpper <> vReporte.Nombre.Trim.ToUpper Then
                        If cadsql.Trim() = String.Empty Then
                            cadsql &= " Rept_Nombre LIKE '%" & Funciones.sqlEscape(.Nombre) & "%' "
                        Else
                            cadsql &= " AND Rept_Nombre LIKE '%" & Funciones.sqlEscape(.Nombre) & "%' "
                        End If
                    End If
                    If .ReporteX <> vReporte.ReporteX Then
                        If cadsql.Trim() = String.Empty Then
                            cadsql &= " Rept_ReporteX = " & .ReporteX
                        Else
                            cadsql &= " AND Rept_ReporteX = " & .ReporteX
                        End If
                    End If
                    If .StoredProc.Trim.ToUpper <> vReporte.StoredProc.Trim.ToUpper Then
                        If cadsql.Trim() = String.Empty Then
                            cadsql &= " Rept_StoredProc LIKE '%" & Funciones.sqlEscape(.StoredProc) & "%' "
                        Else
                            cadsql &= " AND Rept_StoredProc LIKE '%" & Funciones.sqlEscape(.StoredProc) & "%' "
                        End If
                    End If
                End With
                If cadsql.Trim() <> String.Empty Then
                    cadsql = " WHERE " & cadsql
                End If
                Dim dt As DataTable = EVRERA.DataAccess.SqlHelper.ExecuteDatatable("SELECT * FROM REPT_REPORTES " & cadsql, EVRERA.[GLOBAL].CONFIG.SystemConnectionString)
                If Not dt Is Nothing AndAlso dt.Rows.Count > 0 Then
                    Dim arreglo_reportes() As CLS_CONF_REPORTES
                    ' Dimensioning with -1 gives a zero-length array. Each ReDim Preserve to the
                    ' current Length then adds one slot: a length of 0 becomes 1, and the new item
                    ' goes at index 0.
                    ReDim arreglo_reportes(-1)
                    For Each rw As DataRow In dt.Rows
                        ReDim Preserve arreglo_reportes(arreglo_reportes.Length)
                        arreglo_reportes(arreglo_reportes.Length - 1) = New CLS_CONF_REPORTES()
                        ' Only Id and Nombre are filled; every other field keeps its default
                        ' value.
                        arreglo_reportes(arreglo_reportes.Length - 1).Id = rw(CnfReportesDataset.REP_ID)
                        arreglo_reportes(arreglo_reportes.Length - 1).Nombre = rw(CnfReportesDataset.REP_NOMBRE).ToString.Trim
                    Next
                    Return arreglo_reportes
                End If
            Else
                Console.WriteLine("No se encontraron regitros")
            End If
        Catch ex As Exception
            Console.WriteLine("Error en findBy: " & ex.TargetSite.Name & "-" & ex.Message)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' There is no status filter here, so inactive reports still resolve to an id. If the scalar
    ''' comes back Nothing, CInt yields 0.
    ''' </summary>
    Public Shared Function GetId(ByVal ReportName As String) As Integer
        Try
            Return CInt(Common.DataLayer.DataAccess.SQL.SQLDisconectedSchema.ExecuteScalar(String.Format("SELECT Rept_Id FROM REPT_REPORTES where Rept_Nombre = '{0}'", Funciones.sqlEscape(If(ReportName, String.Empty))), EVRERA.[GLOBAL].CONFIG.SystemConnectionString))
        Catch ex As Exception
            Dim msg As String = String.Format("Error en ObtenerId: {0}", ex.Message)
            Console.WriteLine(msg)
            Throw New Exception(msg)
        End Try
    End Function
#End Region

End Class
End Namespace
