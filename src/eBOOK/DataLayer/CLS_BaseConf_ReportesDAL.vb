Imports LORVAVEX.PROCNASA.Funciones

Namespace eBOOK.DataLayer
''' <summary>
''' Reads and writes report definitions in the REPORTES table by building SQL text and passing it,
''' with ConnectionString, to SqlHelper's ExecuteScalar or ExecuteDatatable. Every write method
''' returns a number taken from a trailing SELECT in the same batch. Each read path that yields full
''' report objects funnels its rows through the protected GetReport(DataRow) mapper. The two search
''' methods start from a fresh CLS_ReportInfo and add a filter for each property that differs from
''' that instance's value. The ACTIVO flag ties the methods together: DeleteLogic clears it, and
''' only the searches, GetId and HasQuestion filter on it.
''' </summary>
Public Class CLS_BaseConf_ReportesDAL


    ''' <summary>
    ''' Takes the system connection string only when the global config exists and holds a non-empty
    ''' one; otherwise ConnectionString stays Nothing and must be set before any query runs.
    ''' </summary>
    Public Sub New()
        If LORVAVEX.PROCNASA.GLOBAL.CONFIG IsNot Nothing AndAlso Not String.IsNullOrEmpty(LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString) Then
            Me.ConnectionString = LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString
        End If
    End Sub

    ''' <summary>
    ''' Used by every query in the class; Overridable so a derived class can supply its own source.
    ''' </summary>
    Public Overridable Property ConnectionString As String

    ''' <summary>
    ''' Agrega un reporte a la Base
    ''' </summary>
    ''' <param name="ReportInfo">Reporte a agregar</param>
    ''' <returns>Identificador del nuevo reporte</returns>
    Public Overridable Function Insert(ByVal ReportInfo As LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.CLS_ReportInfo) As Integer
        ' VALUES has no column list, so the values must follow the table's column order with ID
        ' left out; SCOPE_IDENTITY then returns the ID generated by this insert, and CInt turns it
        ' into the returned Integer.
        Return CInt(LORVAVEX.PROCNASA.DataAccess.SqlHelper.ExecuteScalar("INSERT INTO REPORTES VALUES(" _
        & "'" & sqlEscape(ReportInfo.Name) & "'," _
        & "'" & sqlEscape(ReportInfo.Description) & "'," _
        & CStr(ReportInfo.ReportType) & "," _
        & "'" & sqlEscape(ReportInfo.Configuration) & "'," _
        & IIf(ReportInfo.IsBasic, 1, 0) & "," _
        & "'" & sqlEscape(ReportInfo.SQLStatement) & "'," _
        & IIf(ReportInfo.ReporteX, 1, 0) & "," _
        & ReportInfo.BookWorkSpaceId & "," _
        & "'" & sqlEscape(ReportInfo.StoredProcedure) & "','" _
        & IIf(ReportInfo.IsActive, "1", "0") & "'," _
        & IIf(ReportInfo.IsCommonTemplate, 1, 0) & "," _
        & IIf(ReportInfo.GenerateXls, 1, 0) & "," _
        & IIf(ReportInfo.GenerateXml, 1, 0) & "," _
        & ReportInfo.IdMailHelp & "," _
        & IIf(ReportInfo.ActualizarPorChk, 1, 0) & ") SELECT SCOPE_IDENTITY()" _
        , Me.ConnectionString))

    End Function

    ''' <summary>
    ''' Actualiza un reporte en la BD
    ''' </summary>
    ''' <param name="ReportInfo">Reporte a actualizar</param>
    ''' <returns>Identificador interno del reporte</returns>
    Public Function Update(ByVal ReportInfo As LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.CLS_ReportInfo) As Integer
        ' The batch's final SELECT returns ReportInfo.Id only when the UPDATE touched a row; when
        ' no row has that ID it returns no row at all, so the scalar carries no Id.
        Return CInt(LORVAVEX.PROCNASA.DataAccess.SqlHelper.ExecuteScalar("UPDATE REPORTES SET " _
        & "NOMBRE = '" & sqlEscape(ReportInfo.Name) & "'," _
        & "DESCRIPCION = '" & sqlEscape(ReportInfo.Description) & "'," _
        & "TIPO_REPORTE = " & CStr(ReportInfo.ReportType) & "," _
        & "CONFIGURACION = '" & sqlEscape(ReportInfo.Configuration) & "'," _
        & "ES_BASICO = " & IIf(ReportInfo.IsBasic, 1, 0) & "," _
        & "SQL_STATEMENT = '" & sqlEscape(ReportInfo.SQLStatement) & "'," _
        & "REPORTE_EX = " & IIf(ReportInfo.ReporteX, 1, 0) & "," _
        & "BOOK_WORKSPACE_ID = " & ReportInfo.BookWorkSpaceId & "," _
        & "STORED_PROCEDURE = '" & sqlEscape(ReportInfo.StoredProcedure) & "'," _
        & "ACTIVO = " & IIf(ReportInfo.IsActive, "1", "0") & "," _
        & "TEMPLATE_COMUN = " & IIf(ReportInfo.IsCommonTemplate, 1, 0) & "," _
        & "XLS = " & IIf(ReportInfo.GenerateXls, 1, 0) & "," _
        & "XML = " & IIf(ReportInfo.GenerateXml, 1, 0) & "," _
        & "MAIL_HELP_ID = " & ReportInfo.IdMailHelp & "," _
        & "ACTUALIZAR_PORCHK = " & IIf(ReportInfo.ActualizarPorChk, 1, 0) _
        & " WHERE ID = " & ReportInfo.Id & "; SELECT " & ReportInfo.Id & " WHERE @@ROWCOUNT > 0" _
        , Me.ConnectionString))

    End Function


    ''' <summary>
    ''' Elimina físicamente un reporte de la BD
    ''' </summary>
    Public Function Delete(ByVal Id As Integer) As Integer
        ' Removes the row outright and returns @@ROWCOUNT, so the result is 1 for an existing ID
        ' and 0 when nothing matched.
        Return CInt(LORVAVEX.PROCNASA.DataAccess.SqlHelper.ExecuteScalar("DELETE FROM REPORTES WHERE ID = " & CStr(Id) & "; SELECT @@ROWCOUNT", Me.ConnectionString))
    End Function


    ''' <summary>
    ''' Elimina lógicamente un reporte
    ''' </summary>
    Public Function DeleteLogic(ByVal Id As Integer) As Integer
        ' Keeps the row but sets ACTIVO to 0, which hides it from FindBy, SimpleHelpFindBy, GetId
        ' and HasQuestion; the GetReport overloads do not filter on ACTIVO and still return it.
        ' Returns the affected row count.
        Return CInt(LORVAVEX.PROCNASA.DataAccess.SqlHelper.ExecuteScalar("UPDATE REPORTES SET ACTIVO = 0 WHERE ID = " & CStr(Id) & "; SELECT @@ROWCOUNT", Me.ConnectionString))
    End Function

    ''' <summary>
    ''' Maps one REPORTES row to a CLS_ReportInfo; the overloads taking an ID or a name, and FindBy,
    ''' all use it. Throws when Row is Nothing instead of returning Nothing.
    ''' </summary>
    Protected Function GetReport(ByVal Row As DataRow) As LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.CLS_ReportInfo
        If Row IsNot Nothing Then
            Dim Report As New LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.CLS_ReportInfo
            With Report
                ' Nullable columns are checked with IsDBNull and left at the new instance's values
                ' when empty, because CBool or CInt on DBNull would throw.
                If Not IsDBNull(Row("ES_BASICO")) Then
                    .IsBasic = CBool(Row("ES_BASICO"))
                End If
                ' ToString on DBNull gives an empty string, so NOMBRE, DESCRIPCION and
                ' CONFIGURACION need no null check.
                .Configuration = Row("CONFIGURACION").ToString.Trim
                .Description = Row("DESCRIPCION").ToString.Trim
                If Not IsDBNull(Row("TEMPLATE_COMUN")) Then
                    .IsCommonTemplate = CBool(Row("TEMPLATE_COMUN"))
                End If
                ' IsActive is only ever set to False here; any other stored value, such as "1",
                ' leaves it at whatever the new instance holds.
                If Row("ACTIVO").ToString.Trim = "0" Then
                    .IsActive = False
                End If

                If Not IsDBNull(Row("XLS")) Then
                    .GenerateXls = CBool(Row("XLS"))
                End If
                If Not IsDBNull(Row("XML")) Then
                    .GenerateXml = CBool(Row("XML"))
                End If
                If Not IsDBNull(Row("ID")) Then
                    .Id = CInt(Row("ID"))
                End If
                If Not IsDBNull(Row("MAIL_HELP_ID")) Then
                    .IdMailHelp = CInt(Row("MAIL_HELP_ID"))
                End If
                .Name = Row("NOMBRE").ToString.Trim
                If Not IsDBNull(Row("REPORTE_EX")) Then
                    .ReporteX = CBool(Row("REPORTE_EX"))
                End If
                If Not IsDBNull(Row("SQL_STATEMENT")) Then
                    .SQLStatement = CStr(Row("SQL_STATEMENT"))
                End If
                If Not IsDBNull(Row("STORED_PROCEDURE")) Then
                    .StoredProcedure = CStr(Row("STORED_PROCEDURE"))
                End If

                If Not IsDBNull(Row("BOOK_WORKSPACE_ID")) Then
                    .BookWorkSpaceId = CInt(Row("BOOK_WORKSPACE_ID"))
                End If

                If Not IsDBNull(Row("TIPO_REPORTE")) Then
                    ' The stored integer is cast straight to eReportType; a number with no
                    ' matching member still becomes an enum value.
                    .ReportType = CType(CInt(Row("TIPO_REPORTE")), LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.CLS_ReportInfo.eReportType)
                End If
                If Not IsDBNull(Row("ACTUALIZAR_PORCHK")) Then
                    .ActualizarPorChk = CBool(Row("ACTUALIZAR_PORCHK"))
                End If
            End With
            Return Report
        End If
        Throw New Exception("El argumento Row no puede ser nulo")
    End Function


    ''' <summary>
    ''' Devuelve la configuración de un reporte por identificador.
    ''' </summary>
    ''' <param name="ReportId">Identificador del registro.</param>
    ''' <returns>Instancia de la clase o nulo si no se encuentra</returns>
    Public Function GetReport(ByVal ReportId As Integer) As LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.CLS_ReportInfo
        ' Matches on ID with no ACTIVO filter and maps only the first row; returns Nothing when
        ' the table comes back empty or Nothing.
        Dim dt As DataTable = LORVAVEX.PROCNASA.DataAccess.SqlHelper.ExecuteDatatable("SELECT * FROM REPORTES WHERE ID = " & CStr(ReportId) & "", Me.ConnectionString)
        If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
            Return GetReport(dt.Rows(0))
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Devuelve la configuración de un reporte por nombre.
    ''' </summary>
    ''' <param name="ReportName">Nombre del registro.</param>
    ''' <returns>Instancia de la clase o nulo si no se encuentra</returns>
    Public Function GetReport(ByVal ReportName As String) As LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.CLS_ReportInfo
        ' Exact, escaped name match; if several rows share a name, only the first returned row is
        ' mapped.
        Dim dt As DataTable = LORVAVEX.PROCNASA.DataAccess.SqlHelper.ExecuteDatatable(String.Format("SELECT * FROM REPORTES WHERE NOMBRE = '{0}'" _
                                                                                     , sqlEscape(ReportName)),
                                                                                   Me.ConnectionString)
        If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
            Return GetReport(dt.Rows(0))
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Revisa si un reporte existe en la Base
    ''' </summary>
    Public Overloads Function HasQuestion(ByVal Id As Integer) As Boolean
        ' Counts only active rows with this ID and returns True on exactly one; otherwise the
        ' function ends without a Return and yields False, the Boolean default.
        If CInt(LORVAVEX.PROCNASA.DataAccess.SqlHelper.ExecuteScalar("SELECT COUNT(ID) FROM REPORTES WHERE ID = " & CStr(Id) & " AND ACTIVO = 1", Me.ConnectionString)) = 1 Then
            Return True
        End If
    End Function

    ''' <summary>
    ''' Devuelve los reportes que cumplen con las características dadas
    ''' </summary>
    ''' <param name="Reporte">Reporte que sirve como filtro de búsqueda - funciona con like '%'</param>
    ''' <returns>Lista de reportes</returns>
    Public Overridable Function FindBy(ByVal Reporte As LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.CLS_ReportInfo) As List(Of LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.CLS_ReportInfo)
        If Reporte IsNot Nothing Then
            ' A fresh instance supplies the default of every property, so only the fields the
            ' caller changed become filters.
            Dim NullR As New LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.CLS_ReportInfo
            ' Starting with WHERE ACTIVO = 1 lets each filter below be appended as an AND clause.
            Dim StControls As String = "SELECT * FROM REPORTES WHERE ACTIVO = 1 "

            With Reporte
                If .Id <> NullR.Id Then
                    StControls &= " AND ID = " & CStr(.Id)
                End If
                If .Name <> NullR.Name Then
                    ' Prefix match: a Name of "Ven" adds NOMBRE LIKE 'Ven%', matching any active
                    ' report whose name starts with Ven.
                    StControls &= " AND NOMBRE LIKE '" & sqlEscape(.Name) & "%'"
                End If
                ' Description is compared case-insensitively, so a value that differs from the
                ' default only in case adds no filter.
                If String.Compare(.Description, NullR.Description, True) <> 0 Then
                    StControls &= " AND DESCRIPCION LIKE '" & sqlEscape(.Description) & "%'"
                End If
                If .ReportType <> NullR.ReportType Then
                    ' The enum goes through CStr, which yields its numeric text, and is then
                    ' matched as a prefix on TIPO_REPORTE.
                    StControls &= " AND TIPO_REPORTE LIKE '" & sqlEscape(CStr(.ReportType)) & "%'"
                End If
                If .StoredProcedure <> NullR.StoredProcedure Then
                    StControls &= " AND STORED_PROCEDURE LIKE '" & sqlEscape(.StoredProcedure) & "%'"
                End If
                ' Workspace filtering exists only here; SimpleHelpFindBy has no such clause.
                If .BookWorkSpaceId <> NullR.BookWorkSpaceId Then
                    StControls &= " AND BOOK_WORKSPACE_ID = " & CStr(.BookWorkSpaceId)
                End If
            End With

            Dim dt As DataTable = LORVAVEX.PROCNASA.DataAccess.SqlHelper.ExecuteDatatable(String.Format("{0}", StControls), Me.ConnectionString)
            Dim ReportList As New List(Of LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.CLS_ReportInfo)
            If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
                For Each CRow As DataRow In dt.Rows
                    ' Every row is mapped fully; an empty result returns an empty list, never
                    ' Nothing.
                    ReportList.Add(GetReport(CRow))
                Next
            End If
            Return ReportList
        End If
        Throw New Exception("El reporte es un parámetro obligatorio y no puede ser nulo")
    End Function

    ''' <summary>
    ''' Devuelve una lista de reportes, solo con identificador y nombre, que cumplen
    ''' con las características dadas.
    ''' </summary>
    ''' <returns>Lista de reportes para mostrar el helper.</returns>
    Public Function SimpleHelpFindBy(ByVal Report As LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.CLS_ReportInfo) As List(Of LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.CLS_ReportInfo)


        If Report IsNot Nothing Then
            ' Begins empty because the fixed SELECT below already holds WHERE ACTIVO = 1, and each
            ' filter starts with AND.
            Dim StControls As String = ""
            Dim NullR As New LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.CLS_ReportInfo

            With Report
                If .Id <> NullR.Id Then
                    StControls &= " AND ID = " & CStr(.Id)
                End If
                ' Trim and ToUpper are called on both sides, so neither Name may be Nothing, and a
                ' name that differs from the default only by case or outer spaces adds no filter.
                If .Name.Trim.ToUpper <> NullR.Name.Trim.ToUpper Then
                    StControls &= " AND NOMBRE LIKE '" & sqlEscape(.Name) & "%'"
                End If
                If String.Compare(.Description, NullR.Description, True) <> 0 Then
                    StControls &= " AND DESCRIPCION LIKE '" & sqlEscape(.Description) & "%'"
                End If
                If .ReportType <> NullR.ReportType Then
                    StControls &= " AND TIPO_REPORTE LIKE '" & sqlEscape(CStr(.ReportType)) & "%'"
                End If
                If .StoredProcedure.Trim.ToUpper <> NullR.StoredProcedure.Trim.ToUpper Then
                    StControls &= " AND STORED_PROCEDURE LIKE '" & sqlEscape(.StoredProcedure) & "%'"
                End If
            End With


            ' Only ID and NOMBRE are selected, so the returned objects carry just Id and Name and
            ' the rest keep their new-instance values.
            Dim dt As DataTable = LORVAVEX.PROCNASA.DataAccess.SqlHelper.ExecuteDatatable("SELECT ID,NOMBRE FROM REPORTES WHERE ACTIVO = 1 " & StControls, Me.ConnectionString)
            Dim ReportList As New List(Of LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.CLS_ReportInfo)
            If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
                For Each CRow As DataRow In dt.Rows
                    ' CInt on ID is applied without a DBNull check.
                    ReportList.Add(New LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.CLS_ReportInfo With {.Id = CInt(CRow("ID")), .Name = CRow("NOMBRE").ToString.Trim})
                Next
            End If
            Return ReportList
        End If
        Throw New Exception("El reporte es un parámetro obligatorio y no puede ser nulo")
    End Function


    ''' <summary>
    ''' Devuelve el identificador interno de un reporte con nombre dado o -1 si no lo encuentra
    ''' </summary>
    ''' <param name="ReportName">Nombre del reporte a buscar</param>
    ''' <returns>Identificador interno del reporte o -1 si no se encuentra</returns>
    Public Function GetId(ByVal ReportName As String) As Integer
        ' MIN picks the lowest ID when several active reports share the name; ISNULL turns the
        ' empty aggregate into -1, so a name with no active match returns -1, not zero or an
        ' error.
        Dim Id As Integer = CInt(LORVAVEX.PROCNASA.DataAccess.SqlHelper.ExecuteScalar(String.Format(" SELECT ISNULL(MIN(ID),-1) FROM REPORTES WHERE NOMBRE = '{0}' AND ACTIVO = 1" _
                                                                                    , sqlEscape(ReportName)),
                                                                                  Me.ConnectionString))

        Return Id
    End Function


End Class
End Namespace
