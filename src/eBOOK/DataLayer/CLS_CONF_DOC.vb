' Maps one row of the CONF_DOC table to an object and back, building every SQL statement as a
' string and running it through SqlHelper against either the system connection string or one
' passed in. The constructors fill the properties from the database through the private Load
' overloads, and each of these funnels into the DataRow version. Insert, Update, Delete and
' DeleteLogic write the current property values or key back. FindBy and SimpleHelp_FindBy build a
' WHERE clause from the fields of a template object that differ from a freshly constructed
' instance. DeleteLogic marks a row with ESTATUS 'C', while FindBy's default filter and
' GetSimpleHelpTable only return 'A' rows.
Imports LORVAVEX.PROCNASA.DataAccess
Imports Oracle.ManagedDataAccess.Client
Imports Oracle.ManagedDataAccess.Types
Namespace eBOOK.DataLayer
''' <summary>
''' Holds one CONF_DOC record, keyed by CVE_DOC.
''' </summary>
Public Class CLS_CONF_DOC

#Region " Campos "

    ''' <summary>
    ''' Backing field for Cve_Doc; the UPDATE, DELETE and logical delete statements use it as their
    ''' WHERE key, so it must hold a loaded or assigned key before they are called.
    ''' </summary>
    Protected m_cve_doc As Integer

#End Region

#Region " Constructores "
    Public Sub New()

    End Sub

    ''' <summary>
    ''' Loads by key over the system connection; if no row matches, the object keeps its default
    ''' values and Cve_Doc stays 0, with no error raised.
    ''' </summary>
    Public Sub New(ByVal Cve_Doc As Integer)
        Load(Cve_Doc)
    End Sub

    ''' <summary>
    ''' Loads the first row whose DESC_DOC equals the given text exactly; when several rows share
    ''' the description, whichever the database returns first is used.
    ''' </summary>
    Public Sub New(ByVal Desc_Doc As String)
        Load(Desc_Doc)
    End Sub

    ''' <summary>
    ''' Same as the key constructor, but reads through the given connection string.
    ''' </summary>
    Public Sub New(ByVal Cve_Doc As Integer, ByVal ConnectionString As String)
        Load(Cve_Doc, ConnectionString)
    End Sub


#End Region

#Region " Propiedades "

    Public Property Cve_Doc() As Integer
        Get
            Return m_cve_doc
        End Get
        Set(ByVal Value As Integer)
            m_cve_doc = Value
        End Set
    End Property

    Public Property Tipo_Doc As LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.CLS_TemplateInfo.eType

    Public Property Desc_Doc As String = String.Empty

    Public Property Ult_Pasw As String = String.Empty

    ''' <summary>
    ''' Defaults to today's date at midnight; FindBy relies on this, because a template left
    ''' untouched on the same day adds no ULT_ACC filter.
    ''' </summary>
    Public Property Ult_Acc As Date = Today

    ''' <summary>
    ''' The defaults here and on the other properties are the "no filter" baseline for FindBy, so a
    ''' template can never filter on ALTO_PNLENC = 256, on numeric zero, or on a blank string.
    ''' </summary>
    Public Property Alto_Pnlenc As Integer = 256

    Public Property Reporte As String = String.Empty

    Public Property PlantillaPadre As Integer

    Public Property Cve_Bloq As Integer

    ''' <summary>
    ''' 'A' is the status that FindBy and GetSimpleHelpTable treat as active; DeleteLogic writes
    ''' 'C'.
    ''' </summary>
    Public Property Estatus As Char = "A"c

    Public Property Common_Template As Integer

    Public Property Version As String = String.Empty

#End Region

    'Returna el script de inserción 
    Protected Friend Overridable Function GetInsertScript() As String
        ' String values pass through ModFunciones.sqlEscape and are wrapped in quotes, while
        ' numeric values and the enum are inserted bare. CStr on the enum writes its numeric
        ' value. CVE_DOC is left out, so the key comes from the database.
        Return "INSERT INTO CONF_DOC" & _
               " (" & _
                    "TIPO_DOC" & _
                    ",DESC_DOC" & _
                    ",ULT_PASW" & _
                    ",ALTO_PNLENC" & _
                    ",REPORTE" & _
                    ",PLANTILLA_PADRE" & _
                    ",CVE_BLOQ" & _
                    ",ESTATUS" & _
                    ",COMMON_TEMPLATE" & _
                    ",VERSION" & _
               ")" & _
               "VALUES(" & _
                    CStr(Me.Tipo_Doc) & _
                    ",'" & ModFunciones.sqlEscape(Me.Desc_Doc) & "'" & _
                    ",'" & ModFunciones.sqlEscape(Me.Ult_Pasw) & "'" & _
                    "," & Me.Alto_Pnlenc & _
                    ",'" & ModFunciones.sqlEscape(Me.Reporte) & "'" & _
                    "," & Me.PlantillaPadre & _
                    "," & Me.Cve_Bloq & _
                    ",'" & CStr(Me.Estatus) & "'" & _
                    "," & Me.Common_Template & _
                    ",'" & ModFunciones.sqlEscape(Me.Version) & "'" & _
             ")"
    End Function

    'Inserta el registro de CLS_CONF_DOC
    Public Overridable Function Insert() As Integer
        ' Uses the system connection string from the global configuration.
        Return Insert(PROCNASA.Global.Config.SystemConnectionString)
    End Function

    'Inserta el registro de CLS_CONF_DOC
    Public Overridable Function Insert(ByVal ConnString As String) As Integer
        ' Appends SELECT SCOPE_IDENTITY() so the scalar returned is the key generated for the new
        ' row. That key is only returned: Cve_Doc on this object is not updated, so a caller that
        ' needs it must assign it.
        Return SqlHelper.ExecuteScalar(String.Format("{0}; SELECT SCOPE_IDENTITY();", GetInsertScript()), ConnString)
    End Function

    'Actualiza el registro de CLS_CONF_DOC
    Public Overridable Function Update() As Integer
        Return Update(PROCNASA.Global.Config.SystemConnectionString)
    End Function

    'Actualiza el registro de CLS_CONF_DOC
    Public Overridable Function Update(ByVal ConnString As String) As Integer
        ' The trailing SELECT @@ROWCOUNT makes the return value the number of rows changed, so 0
        ' means no row had this object's CVE_DOC.
        Return SqlHelper.ExecuteScalar("UPDATE CONF_DOC" & _
                " SET " & _
                      "TIPO_DOC = " & CStr(Me.Tipo_Doc) & _
                      ",DESC_DOC = '" & ModFunciones.sqlEscape(Me.Desc_Doc) & "'" & _
                      ",ULT_PASW = '" & ModFunciones.sqlEscape(Me.Ult_Pasw) & "'" & _
                      ",ALTO_PNLENC = " & Me.Alto_Pnlenc & _
                      ",REPORTE = '" & ModFunciones.sqlEscape(Me.Reporte) & "'" & _
                      ",PLANTILLA_PADRE = " & Me.PlantillaPadre & _
                      ",CVE_BLOQ = " & Me.Cve_Bloq & _
                      ",ESTATUS = '" & CStr(Me.Estatus) & "'" & _
                      ",COMMON_TEMPLATE = " & Me.Common_Template & _
                      ",VERSION = '" & ModFunciones.sqlEscape(Me.Version) & "'" & _
                " WHERE " & _
                      "CVE_DOC = " & Me.m_cve_doc & "; SELECT @@ROWCOUNT", ConnString)
    End Function

    'Elimina el registro de CLS_CONF_DOC 
    Function Delete() As Integer
        ' The result of the DELETE is not used, and the function returns -1 whatever happened.
        SqlHelper.ExecuteScalar(String.Format("DELETE FROM CONF_DOC" & _
                " WHERE " & _
                      "CVE_DOC = {0}", Me.m_cve_doc), PROCNASA.Global.Config.SystemConnectionString)
        Return -1
    End Function

    'Elimina Logicamente el registro de CLS_CONF_DOC 
    Public Function DeleteLogic() As Boolean
        ' A soft delete: the row stays in the table with ESTATUS set to 'C', and the function
        ' returns True once the statement has run without throwing.
        SqlHelper.ExecuteScalar(String.Format("UPDATE CONF_DOC" & _
                " SET ESTATUS = 'C' " & _
                " WHERE " & _
                      "CVE_DOC = {0}", Me.m_cve_doc), PROCNASA.Global.Config.SystemConnectionString)
        Return True
    End Function

    'Cargar datos con base en una clave
    Private Sub Load(ByVal s As Integer)
        ' The integer key is formatted straight into the SQL text, and only the first returned row
        ' is used.
        Dim dtCLS_CONF_DOC As DataTable = SqlHelper.ExecuteDatatable(String.Format("SELECT * FROM CONF_DOC WHERE CVE_DOC = {0}", s), PROCNASA.Global.Config.SystemConnectionString)

        ' A null table or no rows leaves the object unchanged, which is why the key constructors
        ' give a blank object for an unknown key.
        If Not dtCLS_CONF_DOC Is Nothing AndAlso dtCLS_CONF_DOC.Rows.Count > 0 Then
            Load(dtCLS_CONF_DOC.Rows(0))
        End If

    End Sub

    'Cargar datos con base en una clave
    Private Sub Load(ByVal s As Integer, ByVal connString As String)
        Dim dtCLS_CONF_DOC As DataTable = SqlHelper.ExecuteDatatable(String.Format("SELECT * FROM CONF_DOC WHERE CVE_DOC = {0}", s), connString)

        If Not dtCLS_CONF_DOC Is Nothing AndAlso dtCLS_CONF_DOC.Rows.Count > 0 Then
            Load(dtCLS_CONF_DOC.Rows(0))
        End If
    End Sub

    'Cargar datos con base en una clave
    Private Sub Load(ByVal s As String)
        ' Single quotes are doubled so a description such as O'Brien produces DESC_DOC =
        ' 'O''Brien'.
        Dim dtCLS_CONF_DOC As DataTable = SqlHelper.ExecuteDatatable(String.Format("SELECT * FROM CONF_DOC WHERE DESC_DOC = '{0}'", Replace(s, "'", "''")), PROCNASA.Global.Config.SystemConnectionString)

        If Not dtCLS_CONF_DOC Is Nothing AndAlso dtCLS_CONF_DOC.Rows.Count > 0 Then
            Load(dtCLS_CONF_DOC.Rows(0))
        End If
    End Sub


    ' Cargar datos en el objeto actual
    Private Sub Load(ByVal s As System.Data.DataRow)
        If s Is Nothing Then
            Throw (New System.Exception("DataRow no puede ser un objeto NULL([Nothing]); objeto no se inicializo."))
        End If
        ' Numeric, date and enum columns are only assigned when they are not DBNull, so null
        ' columns keep the property defaults, for example Alto_Pnlenc stays 256.
        If Not IsDBNull(s.Item("CVE_DOC")) Then m_cve_doc = CInt(s.Item("CVE_DOC"))
        If Not IsDBNull(s.Item("TIPO_DOC")) Then Me.Tipo_Doc = s.Item("TIPO_DOC")
        ' String columns are read through ToString().Trim(), so a DBNull becomes an empty string
        ' and any padding in the stored value is removed.
        Me.Desc_Doc = s.Item("DESC_DOC").ToString().Trim()
        Me.Ult_Pasw = s.Item("ULT_PASW").ToString().Trim()
        If Not IsDBNull(s.Item("ULT_ACC")) Then Me.Ult_Acc = s.Item("ULT_ACC")
        If Not IsDBNull(s.Item("ALTO_PNLENC")) Then Me.Alto_Pnlenc = s.Item("ALTO_PNLENC")
        Me.Reporte = s.Item("REPORTE").ToString().Trim()
        If Not IsDBNull(s.Item("PLANTILLA_PADRE")) Then Me.PlantillaPadre = s.Item("PLANTILLA_PADRE")
        If Not IsDBNull(s.Item("CVE_BLOQ")) Then Me.Cve_Bloq = s.Item("CVE_BLOQ")
        ' The trimmed text is assigned to a Char property, so only its first character is kept.
        Me.Estatus = s.Item("ESTATUS").ToString().Trim()
        If Not IsDBNull(s.Item("COMMON_TEMPLATE")) Then Me.Common_Template = s.Item("COMMON_TEMPLATE")
        Me.Version = s.Item("VERSION").ToString().Trim()
    End Sub

    'Método estático que devuelve un arreglo de objetos de tipo CLS_CONF_DOC, según el modelo recibido
    Shared Function FindBy(ByVal Template As CLS_CONF_DOC) As CLS_CONF_DOC()
        ' Every field of Template that differs from a new CLS_CONF_DOC becomes an equality filter
        ' joined by AND. For example, a template with Cve_Bloq = 3 and Desc_Doc = "Acta" and
        ' nothing else changed gives WHERE CVE_BLOQ = 3 AND DESC_DOC = 'Acta' AND ESTATUS = 'A'.
        ' The method returns Nothing when Template is null or no rows match.
        Try
            Dim strWhere As String = String.Empty

            If Not Template Is Nothing Then
                ' Fresh instance used only as the baseline of defaults to compare the template
                ' against.
                Dim TB As New CLS_CONF_DOC()

                ' Each block checks whether strWhere is still empty, so that only the first
                ' condition added is written without a leading AND.
                If Template.Alto_Pnlenc <> TB.Alto_Pnlenc Then
                    If strWhere.Trim() = String.Empty Then
                        strWhere &= " ALTO_PNLENC = " & Template.Alto_Pnlenc & ""
                    Else
                        strWhere &= " AND ALTO_PNLENC = " & Template.Alto_Pnlenc & ""
                    End If
                End If
                If Template.Common_Template <> TB.Common_Template Then
                    If strWhere.Trim() = String.Empty Then
                        strWhere &= " COMMON_TEMPLATE = " & Template.Common_Template & ""
                    Else
                        strWhere &= " AND COMMON_TEMPLATE = " & Template.Common_Template & ""
                    End If
                End If
                If Template.Cve_Bloq <> TB.Cve_Bloq Then
                    If strWhere.Trim() = String.Empty Then
                        strWhere &= " CVE_BLOQ = " & Template.Cve_Bloq & ""
                    Else
                        strWhere &= " AND CVE_BLOQ = " & Template.Cve_Bloq & ""
                    End If
                End If
                If Template.Cve_Doc <> TB.Cve_Doc Then
                    If strWhere.Trim() = String.Empty Then
                        strWhere &= " CVE_DOC = " & Template.Cve_Doc & ""
                    Else
                        strWhere &= " AND CVE_DOC = " & Template.Cve_Doc & ""
                    End If
                End If
                ' String fields are compared trimmed and case-insensitively with the baseline, so
                ' a description of only spaces adds no filter. When a filter is added, it uses the
                ' untrimmed value with quotes doubled.
                If Template.Desc_Doc.Trim().ToUpper() <> TB.Desc_Doc.Trim().ToUpper() Then
                    If strWhere.Trim() = String.Empty Then
                        strWhere &= " DESC_DOC = '" & Replace(Template.Desc_Doc, "'", "''") & "'"
                    Else
                        strWhere &= " AND DESC_DOC = '" & Replace(Template.Desc_Doc, "'", "''") & "'"
                    End If
                End If
                ' ESTATUS is always added, even when Template.Estatus was never changed, so the
                ' default template only returns active 'A' rows. After this point strWhere is
                ' never empty, and every later condition takes the AND form.
                If strWhere.Trim() = String.Empty Then
                    strWhere &= " ESTATUS = '" & Template.Estatus & "'"
                Else
                    strWhere &= " AND ESTATUS = '" & Template.Estatus & "'"
                End If
                If Template.PlantillaPadre <> TB.PlantillaPadre Then
                    If strWhere.Trim() = String.Empty Then
                        strWhere &= " PLANTILLA_PADRE = " & Template.PlantillaPadre & ""
                    Else
                        strWhere &= " AND PLANTILLA_PADRE = " & Template.PlantillaPadre & ""
                    End If
                End If
                If Template.Reporte.Trim().ToUpper() <> TB.Reporte.Trim().ToUpper() Then
                    If strWhere.Trim() = String.Empty Then
                        strWhere &= " REPORTE = '" & Replace(Template.Reporte, "'", "''") & "'"
                    Else
                        strWhere &= " AND REPORTE = '" & Replace(Template.Reporte, "'", "''") & "'"
                    End If
                End If
                If Template.Tipo_Doc <> TB.Tipo_Doc Then
                    If strWhere.Trim() = String.Empty Then
                        strWhere &= " TIPO_DOC = " & CStr(Template.Tipo_Doc) & ""
                    Else
                        strWhere &= " AND TIPO_DOC = " & CStr(Template.Tipo_Doc) & ""
                    End If
                End If
                ' The "s" format writes the date as yyyy-MM-ddTHH:mm:ss, so the match is against
                ' that exact date and time and not against the day alone.
                If Template.Ult_Acc <> TB.Ult_Acc Then
                    If strWhere.Trim() = String.Empty Then
                        strWhere &= " ULT_ACC = '" & Template.Ult_Acc.ToString("s") & "'"
                    Else
                        strWhere &= " AND ULT_ACC = '" & Template.Ult_Acc.ToString("s") & "'"
                    End If

                End If
                If Template.Ult_Pasw.Trim().ToUpper() <> TB.Ult_Pasw.Trim().ToUpper() Then
                    If strWhere.Trim() = String.Empty Then
                        strWhere &= " ULT_PASW = '" & Replace(Template.Ult_Pasw, "'", "''") & "'"
                    Else
                        strWhere &= " AND ULT_PASW = '" & Replace(Template.Ult_Pasw, "'", "''") & "'"
                    End If
                End If
                ' String.Compare with True ignores case, but unlike the other string checks it
                ' does not trim, so a Version made only of spaces still adds a filter.
                If String.Compare(Template.Version, TB.Version, True) <> 0 Then
                    If strWhere.Trim() = String.Empty Then
                        strWhere &= String.Format(" VERSION = '{0}'", ModFunciones.sqlEscape(Template.Version))
                    Else
                        strWhere &= String.Format(" AND VERSION = '{0}'", ModFunciones.sqlEscape(Template.Version))
                    End If
                End If

                ' Because ESTATUS is always appended when there is a template, this check always
                ' passes in practice.
                If strWhere.Trim() <> String.Empty Then
                    strWhere = " WHERE" + strWhere
                End If
                Dim dt As DataTable = SqlHelper.ExecuteDatatable("SELECT " &
                                                                    "CVE_DOC," &
                                                                    "TIPO_DOC," &
                                                                    "DESC_DOC," &
                                                                    "ULT_PASW," &
                                                                    "ULT_ACC," &
                                                                    "ALTO_PNLENC," &
                                                                    "REPORTE," &
                                                                    "PLANTILLA_PADRE," &
                                                                    "CVE_BLOQ," &
                                                                    "ESTATUS," &
                                                                    "COMMON_TEMPLATE," &
                                                                    "VERSION" &
                                                                " FROM CONF_DOC" & strWhere,
                                                                    PROCNASA.Global.Config.SystemConnectionString)

                If Not dt Is Nothing AndAlso dt.Rows.Count > 0 Then

                    ' The array starts empty and grows by one slot per row.
                    Dim result As CLS_CONF_DOC() = New CLS_CONF_DOC() {}

                    For Each dr As System.Data.DataRow In dt.Rows
                        ' ReDim Preserve to the current Length adds exactly one element and keeps
                        ' the earlier ones, for example going from 2 elements (indexes 0 to 1) to
                        ' 3 (indexes 0 to 2).
                        ReDim Preserve result(result.Length)
                        ' Each match is loaded again through the key constructor, which runs one
                        ' extra SELECT per returned row over the system connection.
                        result(result.Length - 1) = New CLS_CONF_DOC(CInt(dr.Item("CVE_DOC")))
                    Next

                    Return result

                End If
            Else
                Console.WriteLine("método sobrecargado no permite modelo nulo")
            End If

        Catch ex As Exception
            ' Any failure, including one inside the per-row loads, is rethrown as a plain
            ' Exception whose message carries the failing method's name and the original message.
            Throw New Exception(String.Format("FindBy {0}  -->  {1}", ex.TargetSite.Name, ex.Message))
        End Try
        ' Reached when Template is Nothing or the query found no rows, so callers must check for
        ' Nothing rather than an empty array.
        Return Nothing
    End Function

    'Método estático que devuelve un arreglo de objetos de tipo CLS_CONF_DOC, según el modelo recibido
    Shared Function SimpleHelp_FindBy(ByVal Template As CLS_CONF_DOC) As CLS_CONF_DOC()
        Try
            Dim strWhere As String = String.Empty

            If Not Template Is Nothing Then
                Dim TB As New CLS_CONF_DOC()

                If Template.Alto_Pnlenc <> TB.Alto_Pnlenc Then
                    If strWhere.Trim() = String.Empty Then
                        strWhere &= " ALTO_PNLENC = " & Template.Alto_Pnlenc & ""
                    Else
                        strWhere &= " AND ALTO_PNLENC = " & Template.Alto_Pnlenc & ""
                    End If
                End If
                If Template.Common_Template <> TB.Common_Template Then
                    If strWhere.Trim() = String.Empty Then
                        strWhere &= " COMMON_TEMPLATE = " & Template.Common_Template & ""
                    Else
                        strWhere &= " AND COMMON_TEMPLATE = " & Template.Common_Template & ""
                    End If
                End If
                If Template.Cve_Bloq <> TB.Cve_Bloq Then
                    If strWhere.Trim() = String.Empty Then
                        strWhere &= " CVE_BLOQ = " & Template.Cve_Bloq & ""
                    Else
                        strWhere &= " AND CVE_BLOQ = " & Template.Cve_Bloq & ""
                    End If
                End If
                If Template.Cve_Doc <> TB.Cve_Doc Then
                    If strWhere.Trim() = String.Empty Then
                        strWhere &= " CVE_DOC = " & Template.Cve_Doc & ""
                    Else
                        strWhere &= " AND CVE_DOC = " & Template.Cve_Doc & ""
                    End If
                End If
                If Template.Desc_Doc.Trim().ToUpper() <> TB.Desc_Doc.Trim().ToUpper() Then
                    If strWhere.Trim() = String.Empty Then
                        strWhere &= " DESC_DOC = '" & Replace(Template.Desc_Doc, "'", "''") & "'"
                    Else
                        strWhere &= " AND DESC_DOC = '" & Replace(Template.Desc_Doc, "'", "''") & "'"
                    End If
                End If
                If strWhere.Trim() = String.Empty Then
                    strWhere &= " ESTATUS = '" & Template.Estatus & "'"
                Else
                    strWhere &= " AND ESTATUS = '" & Template.Estatus & "'"
                End If
                If Template.PlantillaPadre <> TB.PlantillaPadre Then
                    If strWhere.Trim() = String.Empty Then
                        strWhere &= " PLANTILLA_PADRE = " & Template.PlantillaPadre & ""
                    Else
                        strWhere &= " AND PLANTILLA_PADRE = " & Template.PlantillaPadre & ""
                    End If
                End If
                If Template.Reporte.Trim().ToUpper() <> TB.Reporte.Trim().ToUpper() Then
                    If strWhere.Trim() = String.Empty Then
                        strWhere &= " REPORTE = '" & Replace(Template.Reporte, "'", "''") & "'"
                    Else
                        strWhere &= " AND REPORTE = '" & Replace(Template.Reporte, "'", "''") & "'"
                    End If
                End If
                If Template.Tipo_Doc <> TB.Tipo_Doc Then
                    If strWhere.Trim() = String.Empty Then
                        strWhere &= " TIPO_DOC = " & CStr(Template.Tipo_Doc) & ""
                    Else
                        strWhere &= " AND TIPO_DOC = " & CStr(Template.Tipo_Doc) & ""
                    End If
                End If
                If Template.Ult_Acc <> TB.Ult_Acc Then
                    If strWhere.Trim() = String.Empty Then
                        strWhere &= " ULT_ACC = '" & Template.Ult_Acc.ToString("s") & "'"
                    Else
                        strWhere &= String.Format(" AND ULT_ACC = '{0}'", Template.Ult_Acc.ToString("s"))
                    End If
                End If
                If Template.Ult_Pasw.Trim().ToUpper() <> TB.Ult_Pasw.Trim().ToUpper() Then
                    If strWhere.Trim() = String.Empty Then
                        strWhere &= String.Format(" ULT_PASW = '{0}'", Replace(Template.Ult_Pasw, "'", "''"))
                    Else
                        strWhere &= String.Format(" AND ULT_PASW = '{0}'", Replace(Template.Ult_Pasw, "'", "''"))
                    End If
                End If
                If String.Compare(Template.Version, TB.Version, True) <> 0 Then
                    If strWhere.Trim() = String.Empty Then
                        strWhere &= String.Format(" VERSION = '{0}'", ModFunciones.sqlEscape(Template.Version))
                    Else
                        strWhere &= String.Format(" AND VERSION = '{0}'", ModFunciones.sqlEscape(Template.Version))
                    End If
                End If
                If strWhere.Trim() <> String.Empty Then
                    strWhere = " WHERE" + strWhere
                End If
                ' Builds the same WHERE clause as FindBy but selects only CVE_DOC and DESC_DOC,
                ' for lookup lists.
                Dim dt As DataTable = SqlHelper.ExecuteDatatable("SELECT " &
                                                                    "CVE_DOC," &
                                                                    "DESC_DOC" &
                                                                " FROM CONF_DOC" & strWhere,
                                                                 PROCNASA.Global.Config.SystemConnectionString)

                If Not dt Is Nothing AndAlso dt.Rows.Count > 0 Then

                    Dim result As CLS_CONF_DOC() = New CLS_CONF_DOC() {}

                    For Each dr As System.Data.DataRow In dt.Rows
                        ReDim Preserve result(result.Length)
                        ' Filled straight from the row instead of reloaded by key, so there is no
                        ' extra query per row, and every property except Cve_Doc and Desc_Doc
                        ' keeps its default.
                        result(result.Length - 1) = New CLS_CONF_DOC()
                        result(result.Length - 1).Cve_Doc = dr.Item("CVE_DOC")
                        result(result.Length - 1).Desc_Doc = dr.Item("DESC_DOC").ToString().Trim()
                    Next

                    Return result

                End If
            Else
                Console.WriteLine("método sobrecargado no permite modelo nulo")
            End If

        Catch ex As Exception
            Throw New Exception(String.Format("SimpleHelp_FindBy {0}  -->  {1}", ex.TargetSite.Name, ex.Message))
        End Try
        Return Nothing
    End Function

    'Método estático que retorna un datatable con la información mínima
    Shared Function GetSimpleHelpTable() As DataTable
        Dim dtResults As DataTable = Nothing

        Try
            ' Returns only active rows, with just the key and the description. Errors are written
            ' to the console and then rethrown to the caller.
            dtResults = SqlHelper.ExecuteDatatable(
                                    "SELECT " &
                                         "CVE_DOC," &
                                         "DESC_DOC" &
                                    " FROM CONF_DOC where estatus='A'",
                                          PROCNASA.Global.Config.SystemConnectionString)
        Catch ex As Exception
            Console.WriteLine("Error al buscar objetos de tipo CLS_CONF_DOC;" + ex.Message)
            Throw ex
        End Try

        Return dtResults

    End Function

End Class

End Namespace
