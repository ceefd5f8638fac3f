Imports System.Text
Imports System.Collections
Imports LORVAVEX.PROCNASA
Imports LORVAVEX.PROCNASA.BusinessLayer.CLS_FileAccess
Namespace eBook.DataLayer

    'Clase que alamacena lininfo sobre la plantilla de un documento
    Public Class CLS_Template
        Inherits LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.CLS_CONF_DOC

        ''' <summary>
        ''' Delegates to the base CLS_CONF_DOC constructor. FindBy and SimpleHelp_FindBy build an
        ''' instance this way and treat its property values as the "no filter" baseline for each
        ''' search criterion.
        ''' </summary>
        Public Sub New()
            MyBase.New()
        End Sub
        ''' <summary>
        ''' Loads a template by its numeric id through the base constructor. FindBy calls this
        ''' overload once per result row, passing that row's cve_doc, so base construction runs once
        ''' for every match.
        ''' </summary>
        Public Sub New(ByVal TemplateId As Integer)
            MyBase.New(TemplateId)
        End Sub
        ''' <summary>
        ''' Passes the name straight to the base constructor, which decides how a template is
        ''' resolved from that name.
        ''' </summary>
        Public Sub New(ByVal TemplateName As String)
            MyBase.New(TemplateName)
        End Sub

        ''' <summary>
        ''' Same as the id overload, but the base receives an explicit connection string instead of
        ''' relying on its default.
        ''' </summary>
        Public Sub New(ByVal TemplateId As Integer, ByVal ConnectionString As String)
            MyBase.New(TemplateId, ConnectionString)
        End Sub

        ''' <summary>
        ''' Runs the check on the system connection string taken from the global configuration.
        ''' </summary>
        Public Function CheckRelatedBookStruct() As Integer
            Return CheckRelatedBookStruct(PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
        End Function
        ''' <summary>
        ''' Copies num_largo into tot for this template's doc_numsec rows whose cve_sec appears as a
        ''' cond_valor in doc_cond_agrup under cve_agrup = 4. The return value is whatever
        ''' ExecuteNonQuery reports, normally the affected-row count.
        ''' </summary>
        Public Function CheckRelatedBookStruct(ByVal ConnString As String) As Integer
            Dim sql As String
            Try
                ' The inherited key m_cve_doc filters both the outer update and the subquery.
                ' Because of that, sections grouped under 4 for other templates are not touched.
                sql = "UPDATE doc_numsec SET tot = num_largo WHERE cve_doc = " & m_cve_doc & " AND cve_sec IN (" & _
                        "SELECT cond_valor " & _
                        "FROM doc_cond_agrup " & _
                        "WHERE cve_doc = " & m_cve_doc & " AND cve_agrup = 4)"
                Return PROCNASA.DataAccess.SqlHelper.ExecuteNonQuery(sql, ConnString)
            Catch ex As Exception
                ' The new exception carries only the message text. The original exception is not
                ' attached as an inner exception, so its type and stack trace stop here.
                Dim Message As String = String.Format("Error al verificar plantilla relacionada. Detalle: {0}", ex.Message)
                Console.WriteLine(Message)
                Throw New Exception(Message)
            End Try
        End Function

        ''' <summary>
        ''' Uses the system connection string from the global configuration. This overload does not
        ''' take the byCheckaModule flag.
        ''' </summary>
        Public Function VerifyTemplateFields(ByVal Fields As System.Collections.ArrayList) As Integer
            Return VerifyTemplateFields(PROCNASA.GLOBAL.CONFIG.SystemConnectionString, Fields)
        End Function
        ''' <summary>
        ''' Builds one SQL batch covering every usable field and sends it in a single
        ''' ExecuteNonQuery call, returning that call's result. If Fields is Nothing or empty,
        ''' nothing runs and the function falls through to return 0, the Integer default.
        ''' </summary>
        Public Function VerifyTemplateFields(ByVal ConnString As String, ByVal Fields As System.Collections.ArrayList) As Integer
            Dim sql As String = String.Empty
            Try
                If Not Fields Is Nothing AndAlso Fields.Count > 0 Then
                    Dim Instructions As New System.Text.StringBuilder
                    Dim FieldType As String
                    ' Each item is dispatched by its exact runtime type. CLS_TemplateFieldInfo
                    ' items go through a CLS_DOC_CVE02 helper. Items whose immediate base type is
                    ' CLS_BaseTemplateField use their own script methods. Any other object is
                    ' skipped without error.
                    For Each Field_Obj As Object In Fields
                        ' Type.Equals matches only the exact class, so a subclass of
                        ' CLS_TemplateFieldInfo does not enter this branch.
                        If GetType(EntityObjects.CLS_TemplateFieldInfo).Equals(Field_Obj.GetType) Then
                            Dim Field As EntityObjects.CLS_TemplateFieldInfo = CType(Field_Obj, EntityObjects.CLS_TemplateFieldInfo)
                            ' Trimming and upper-casing FieldType means surrounding spaces and
                            ' letter case in the stored value do not stop it matching the GRL01
                            ' constant.
                            FieldType = Field.FieldType.Trim.ToUpper
                            Select Case FieldType
                                Case LORVAVEX.PROCNASA.Constants.Textos.eBookTemplateFieldTypes.GRL01
                                    ' A fresh helper is created per field and bound to the same
                                    ' connection string the finished batch will run on.
                                    Dim DAO As New CLS_DOC_CVE02 With {
                                        .ConnectionString = ConnString
                                    }

                                    ' Each field's block opens with an SQL comment naming
                                    ' template, section and field. When a batch fails and is
                                    ' written to LogVerify.txt, this lets the block be traced back
                                    ' to its field.
                                    Instructions.AppendLine($"/* CVE_DOC: {Field.TemplateId}; SEC: {Field.SectionType}; NOMBRE: {Field.FieldName}*/")

                                    ' For each field the insert script is emitted first, then a
                                    ' semicolon line, then the update script. Within the batch
                                    ' they therefore run as separate statements in that order.
                                    Instructions.AppendLine(DAO.GetInsertScript(CType(Field_Obj, EntityObjects.CLS_TemplateFieldInfo)))

                                    Instructions.AppendLine(";" & vbCrLf)
                                    Instructions.AppendLine(DAO.GetUpdateScript(CType(Field_Obj, EntityObjects.CLS_TemplateFieldInfo)))

                                ' Field types other than GRL01 add nothing to the batch.
                                Case Else

                            End Select
                            Field = Nothing
                        ElseIf GetType(DataLayer.CLS_BaseTemplateField).Equals(Field_Obj.GetType.BaseType) Then
                            Dim Field As DataLayer.CLS_BaseTemplateField = CType(Field_Obj, DataLayer.CLS_BaseTemplateField)
                            ' The field's Cve_Doc is overwritten with this template's key before
                            ' validation. Any key the caller set on the field is discarded, and a
                            ' template whose Cve_Doc is 0 causes every field in this branch to be
                            ' skipped.
                            Field.Cve_Doc = Cve_Doc

                            ' This empty branch acts as a filter for fields with a non-positive
                            ' key, a Nothing or blank Nombre, or an empty Tipo_Sec. Tipo_Sec is
                            ' not trimmed, so a value of spaces passes. In VB a Nothing string
                            ' equals String.Empty here, so a Nothing Tipo_Sec is filtered out.
                            If Not Field.Cve_Doc > 0 OrElse Field.Nombre Is Nothing OrElse Field.Nombre.Trim = String.Empty OrElse Field.Tipo_Sec = String.Empty Then
                            ElseIf GetType(DataLayer.CLS_DOC_GRL01).Equals(Field_Obj.GetType) Then

                                Instructions.AppendLine(String.Format("/* CVE_DOC: {0}; SEC: {1}; NOMBRE: {2}*/", Field.Cve_Doc, Field.Tipo_Sec, Field.Nombre))

                                Instructions.AppendLine(CType(Field_Obj, DataLayer.CLS_DOC_GRL01).GetInsertScript)

                                Instructions.AppendLine(";" & vbCrLf)

                                ' The update script is given the key, section and name explicitly,
                                ' after Cve_Doc has been overwritten above.
                                Instructions.AppendLine(CType(Field_Obj, DataLayer.CLS_DOC_GRL01).GetUpdateScript(Field.Cve_Doc, Field.Tipo_Sec, Field.Nombre))

                            ElseIf GetType(DataLayer.CLS_Doc_Num03).Equals(Field_Obj.GetType) Then

                                Instructions.AppendLine(String.Format("/* CVE_DOC: {0}; SEC: {1}; NOMBRE: {2}*/", Field.Cve_Doc, Field.Tipo_Sec, Field.Nombre))

                                Instructions.AppendLine(CType(Field_Obj, DataLayer.CLS_Doc_Num03).GetInsertScript)

                                Instructions.AppendLine(";" & vbCrLf)

                                Instructions.AppendLine(CType(Field_Obj, DataLayer.CLS_Doc_Num03).GetUpdateScript(Field.Cve_Doc, Field.Tipo_Sec, Field.Nombre))

                            End If
                            Field = Nothing
                        End If
                    Next
                    ' The batch text is stored in sql before execution so the Catch block can log
                    ' exactly what was sent. If the exception happens while the batch is being
                    ' built, sql is still empty and an empty statement is logged.
                    sql = Instructions.ToString
                    ' If every item was skipped, the batch is an empty string but is still passed
                    ' to ExecuteNonQuery.
                    Return PROCNASA.DataAccess.SqlHelper.ExecuteNonQuery(Instructions.ToString, ConnString)
                End If
            Catch ex As Exception
                ' The message appends the full batch after the CRLF2 separator, so it can grow as
                ' large as the whole script.
                Dim Message As String = $"Error al verificar plantilla de captura. Detalle: {ex.Message}{Constants.Caracteres.CRLF2}Statement: {sql}"
                ' The failing batch is written to LogVerify.txt before the console output and the
                ' rethrow, so the file reflects the most recent failure.
                BusinessLayer.CLS_FileAccess.WriteTextFile("LogVerify.txt", sql)
                Console.WriteLine(Message)
                Throw New Exception(Message)
            End Try
        End Function

        ''' <summary>
        ''' Follows the same flow and filtering as the two-argument overload. The difference is that
        ''' byCheckaModule is forwarded to every update-script call; insert scripts never receive
        ''' it.
        ''' </summary>
        Public Function VerifyTemplateFields(ByVal ConnString As String, ByVal Fields As System.Collections.ArrayList, ByVal byCheckaModule As Boolean) As Integer
            Dim sql As String = String.Empty
            Try
                If Not Fields Is Nothing AndAlso Fields.Count > 0 Then
                    Dim Instructions As New System.Text.StringBuilder
                    Dim FieldType As String
                    For Each Field_Obj As Object In Fields
                        ' Dispatch, validation and skipping rules match the overload above,
                        ' including the exact-type and immediate-base-type tests.
                        If GetType(EntityObjects.CLS_TemplateFieldInfo).Equals(Field_Obj.GetType) Then
                            Dim Field As EntityObjects.CLS_TemplateFieldInfo = CType(Field_Obj, EntityObjects.CLS_TemplateFieldInfo)
                            FieldType = Field.FieldType.Trim.ToUpper
                            Select Case FieldType
                                Case LORVAVEX.PROCNASA.Constants.Textos.eBookTemplateFieldTypes.GRL01
                                    Dim DAO As New CLS_DOC_CVE02 With {
                                        .ConnectionString = ConnString
                                    }

                                    Instructions.AppendLine($"/* CVE_DOC: {Field.TemplateId}; SEC: {Field.SectionType}; NOMBRE: {Field.FieldName}*/")

                                    Instructions.AppendLine(DAO.GetInsertScript(CType(Field_Obj, EntityObjects.CLS_TemplateFieldInfo)))

                                    Instructions.AppendLine(";" & vbCrLf)
                                    ' This is the point where this overload diverges: the helper's
                                    ' update script receives byCheckaModule.
                                    Instructions.AppendLine(DAO.GetUpdateScript(CType(Field_Obj, EntityObjects.CLS_TemplateFieldInfo), byCheckaModule))

                                Case Else

                            End Select
                            Field = Nothing
                        ElseIf GetType(DataLayer.CLS_BaseTemplateField).Equals(Field_Obj.GetType.BaseType) Then
                            Dim Field As DataLayer.CLS_BaseTemplateField = CType(Field_Obj, DataLayer.CLS_BaseTemplateField)
                            ' As above, the template's own key replaces any key already set on the
                            ' field.
                            Field.Cve_Doc = Cve_Doc

                            If Not Field.Cve_Doc > 0 OrElse Field.Nombre Is Nothing OrElse Field.Nombre.Trim = String.Empty OrElse Field.Tipo_Sec = String.Empty Then
                            ElseIf GetType(DataLayer.CLS_DOC_GRL01).Equals(Field_Obj.GetType) Then

                                Instructions.AppendLine(String.Format("/* CVE_DOC: {0}; SEC: {1}; NOMBRE: {2}*/", Field.Cve_Doc, Field.Tipo_Sec, Field.Nombre))

                                Instructions.AppendLine(CType(Field_Obj, DataLayer.CLS_DOC_GRL01).GetInsertScript)

                                Instructions.AppendLine(";" & vbCrLf)

                                ' The flag is passed as a fourth argument to the CLS_DOC_GRL01
                                ' update script.
                                Instructions.AppendLine(CType(Field_Obj, DataLayer.CLS_DOC_GRL01).GetUpdateScript(Field.Cve_Doc, Field.Tipo_Sec, Field.Nombre, byCheckaModule))

                            ElseIf GetType(DataLayer.CLS_Doc_Num03).Equals(Field_Obj.GetType) Then

                                Instructions.AppendLine(String.Format("/* CVE_DOC: {0}; SEC: {1}; NOMBRE: {2}*/", Field.Cve_Doc, Field.Tipo_Sec, Field.Nombre))

                                Instructions.AppendLine(CType(Field_Obj, DataLayer.CLS_Doc_Num03).GetInsertScript)

                                Instructions.AppendLine(";" & vbCrLf)

                                ' The flag is passed in the same way for CLS_Doc_Num03.
                                Instructions.AppendLine(CType(Field_Obj, DataLayer.CLS_Doc_Num03).GetUpdateScript(Field.Cve_Doc, Field.Tipo_Sec, Field.Nombre, byCheckaModule))

                            End If
                            Field = Nothing
                        End If
                    Next
                    sql = Instructions.ToString
                    Return PROCNASA.DataAccess.SqlHelper.ExecuteNonQuery(Instructions.ToString, ConnString)
                End If
            Catch ex As Exception
                Dim Message As String = $"Error al verificar plantilla de captura. Detalle: {ex.Message}{Constants.Caracteres.CRLF2}Statement: {sql}"
                ' Logging and rethrow behave as in the two-argument overload and write to the same
                ' LogVerify.txt file.
                BusinessLayer.CLS_FileAccess.WriteTextFile("LogVerify.txt", sql)
                Console.WriteLine(Message)
                Throw New Exception(Message)
            End Try
        End Function


        ''' <summary>
        ''' Reads letra_eclesial for the given id from doc_conf_doc on the system connection. It
        ''' uses the parameter, not this instance's key. The scalar Object is converted to String
        ''' implicitly on return.
        ''' </summary>
        Public Function GetLastLetter(ByVal TemplateId As Integer) As String
            Try
                Return PROCNASA.DataAccess.SqlHelper.ExecuteScalar(String.Format(" select letra_eclesial from doc_conf_doc where cve_doc = {0} ", TemplateId), PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
            Catch ex As Exception
                Dim Message As String = String.Format("Error al buscar documentos Detalle: {0}", ex.Message)
                Console.WriteLine(Message)
                Throw New Exception(Message)
            End Try
        End Function

        ''' <summary>
        ''' Performs a query by example. Each property of Template that differs from a freshly
        ''' constructed CLS_Template adds a condition on doc_conf_doc. Matching rows become fully
        ''' loaded templates. No matches returns Nothing, and a Nothing argument throws.
        ''' </summary>
        Shared Function FindBy(ByVal Template As CLS_Template) As CLS_Template()
            Dim sql As String = String.Empty
            Dim DTO As CLS_Template
            Dim DTOList As CLS_Template()
            Dim DT As DataTable
            Try
                If Not Template Is Nothing Then
                    DTO = New CLS_Template
                    ' Worked example: a Template with Cve_Doc 15, Estatus "A" and everything else
                    ' at its default produces " WHERE cve_doc = 15 AND estatus = 'A'".
                    If Template.Alto_Pnlenc <> DTO.Alto_Pnlenc Then
                        ' The empty-sql test picks WHERE for the first condition and AND for every
                        ' later one. Reordering the blocks therefore changes only the text, not
                        ' the meaning.
                        If sql.Trim = String.Empty Then
                            sql += " WHERE alto_pnlenc = " & Template.Alto_Pnlenc
                        Else
                            sql += " and alto_pnlenc = " & Template.Alto_Pnlenc
                        End If
                    End If
                    If Template.Common_Template <> DTO.Common_Template Then
                        If sql.Trim = String.Empty Then
                            sql += " WHERE common_tmplt = " & Template.Common_Template
                        Else
                            sql += " and common_tmplt = " & Template.Common_Template
                        End If
                    End If
                    If Template.Cve_Bloq <> DTO.Cve_Bloq Then
                        If sql.Trim = String.Empty Then
                            sql += " WHERE cve_bloq = " & Template.Cve_Bloq
                        Else
                            sql += " and cve_bloq = " & Template.Cve_Bloq
                        End If
                    End If
                    If Template.Cve_Doc <> DTO.Cve_Doc Then
                        If sql.Trim = String.Empty Then
                            sql += " WHERE cve_doc = " & Template.Cve_Doc
                        Else
                            sql += " AND cve_doc = " & Template.Cve_Doc
                        End If
                    End If
                    ' Text criteria are compared to the default after trimming and upper-casing,
                    ' so a value differing from the default only by case or spaces adds no filter.
                    ' Single quotes are doubled, and since LIKE is used, % and _ in the value act
                    ' as wildcards.
                    If Template.Desc_Doc.Trim.ToUpper <> DTO.Desc_Doc.Trim.ToUpper Then
                        If sql.Trim = String.Empty Then
                            sql += " WHERE desc_doc like '" & Template.Desc_Doc.Replace("'", "''") & "'"
                        Else
                            sql += " AND desc_doc like '" & Template.Desc_Doc.Replace("'", "''") & "'"
                        End If
                    End If
                    ' Estatus is the only criterion added unconditionally. Every search is limited
                    ' to the given Estatus, even when it holds the default value.
                    If sql.Trim = String.Empty Then
                        sql += " WHERE estatus = '" & Template.Estatus & "'"
                    Else
                        sql += " AND estatus = '" & Template.Estatus & "'"
                    End If
                    If Template.PlantillaPadre <> DTO.PlantillaPadre Then
                        If sql.Trim = String.Empty Then
                            sql += " WHERE PLANTILLAPADRE= " & Template.PlantillaPadre
                        Else
                            sql += " AND PLANTILLAPADRE = " & Template.PlantillaPadre
                        End If
                    End If
                    If Template.Reporte.Trim.ToUpper <> DTO.Reporte.Trim.ToUpper Then
                        If sql.Trim = String.Empty Then
                            sql += " WHERE reporte like '" & Template.Reporte.Replace("'", "''") & "'"
                        Else
                            sql += " AND reporte like '" & Template.Reporte.Replace("'", "''") & "'"
                        End If
                    End If
                    If Template.Tipo_Doc <> DTO.Tipo_Doc Then
                        If sql.Trim = String.Empty Then
                            sql += " WHERE tipo_doc = " & Template.Tipo_Doc
                        Else
                            sql += " AND tipo_doc =  " & Template.Tipo_Doc
                        End If
                    End If
                    ' The "s" format writes yyyy-MM-ddTHH:mm:ss. The literal has no fractional
                    ' seconds, so the match is made at whole-second precision.
                    If Template.Ult_Acc <> DTO.Ult_Acc Then
                        If sql.Trim = String.Empty Then
                            sql += " WHERE ult_acc = '" & Template.Ult_Acc.ToString("s") & "'"
                        Else
                            sql += " AND ult_acc = '" & Template.Ult_Acc.ToString("s") & "'"
                        End If
                    End If
                    If Template.Ult_Pasw.Trim.ToUpper <> DTO.Ult_Pasw.Trim.ToUpper Then
                        If sql.Trim = String.Empty Then
                            sql += " WHERE ult_pasw = '" & Template.Ult_Pasw.Replace("'", "''") & "'"
                        Else
                            sql += " AND ult_pasw = '" & Template.Ult_Pasw.Replace("'", "''") & "'"
                        End If
                    End If
                    ' Version is compared ignoring case and escaped through ModFunciones.sqlEscape
                    ' rather than by doubling quotes inline.
                    If String.Compare(Template.Version, DTO.Version, True) <> 0 Then
                        If sql.Trim = String.Empty Then
                            sql += String.Format(" WHERE version = '{0}'", ModFunciones.sqlEscape(Template.Version))
                        Else
                            sql += String.Format(" AND version = '{0}'", ModFunciones.sqlEscape(Template.Version))
                        End If
                    End If
                    ' Either branch leaves sql starting with a space, so it can follow the table
                    ' name directly.
                    If sql.Trim <> String.Empty Then
                        sql = String.Format(" {0}", sql)
                    Else
                        sql = " "
                    End If
                    DT = PROCNASA.DataAccess.SqlHelper.ExecuteDatatable(" SELECT * From doc_conf_doc" & sql, PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
                    If Not DT Is Nothing AndAlso DT.Rows.Count > 0 Then
                        ' ReDim to -1 creates a zero-length array. Each row then grows it by one
                        ' with ReDim Preserve, which copies the whole array every time.
                        ReDim DTOList(-1)
                        For Each Row As DataRow In DT.Rows
                            ReDim Preserve DTOList(DTOList.Length)
                            ' Each row's cve_doc feeds the id constructor, so every match costs
                            ' another load through the base class. A DBNull key makes CType throw,
                            ' and the Catch rewraps that error.
                            DTOList(DTOList.Length - 1) = New CLS_Template(CType(Row("cve_doc"), Integer))
                        Next
                        FindBy = DTOList
                    Else
                        ' Jumping to CLEAN_RETURN skips Return FindBy. The function ends with
                        ' FindBy unassigned, so callers receive Nothing, not an empty array.
                        GoTo CLEAN_RETURN
                    End If
                Else
                    ' A Nothing argument raises this exception, and the Catch below rewraps it
                    ' into the generic search-error message.
                    Throw New Exception("Template DTO es nulo")
                End If
                Return FindBy
CLEAN_RETURN:

            Catch ex As Exception
                Dim Message As String = String.Format("Error al buscar documentos Detalle: {0}", ex.Message)
                Console.WriteLine(Message)
                Throw New Exception(Message)
            End Try
BAD_RETURN:
        End Function

        ''' <summary>
        ''' Applies the same filters as FindBy, with Version and Ult_Pasw checked in the opposite
        ''' order, but selects only cve_doc and desc_doc. It fills those two properties on
        ''' parameterless instances instead of loading each template. It never throws: errors and a
        ''' Nothing argument are written to the console and Nothing is returned.
        ''' </summary>
        Shared Function SimpleHelp_FindBy(ByVal Template As CLS_Template) As CLS_Template()
            Dim sql As String = String.Empty
            Dim DTO As CLS_Template
            Dim DTOList As CLS_Template()
            Dim DT As DataTable
            Try
                If Not Template Is Nothing Then
                    DTO = New CLS_Template
                    If Template.Alto_Pnlenc <> DTO.Alto_Pnlenc Then
                        If sql.Trim = String.Empty Then
                            sql += " WHERE alto_pnlenc = " & Template.Alto_Pnlenc
                        Else
                            sql += " and alto_pnlenc = " & Template.Alto_Pnlenc
                        End If
                    End If
                    If Template.Common_Template <> DTO.Common_Template Then
                        If sql.Trim = String.Empty Then
                            sql += " WHERE common_tmplt = " & Template.Common_Template
                        Else
                            sql += " and common_tmplt = " & Template.Common_Template
                        End If
                    End If
                    If Template.Cve_Bloq <> DTO.Cve_Bloq Then
                        If sql.Trim = String.Empty Then
                            sql += " WHERE cve_bloq = " & Template.Cve_Bloq
                        Else
                            sql += " and cve_bloq = " & Template.Cve_Bloq
                        End If
                    End If
                    If Template.Cve_Doc <> DTO.Cve_Doc Then
                        If sql.Trim = String.Empty Then
                            sql += " WHERE cve_doc = " & Template.Cve_Doc
                        Else
                            sql += " AND cve_doc = " & Template.Cve_Doc
                        End If
                    End If
                    If Template.Desc_Doc.Trim.ToUpper <> DTO.Desc_Doc.Trim.ToUpper Then
                        If sql.Trim = String.Empty Then
                            sql += " WHERE desc_doc like '" & Template.Desc_Doc.Replace("'", "''") & "'"
                        Else
                            sql += " AND desc_doc like '" & Template.Desc_Doc.Replace("'", "''") & "'"
                        End If
                    End If
                    ' As in FindBy, the Estatus condition is always added.
                    If sql.Trim = String.Empty Then
                        sql += " WHERE estatus = '" & Template.Estatus & "'"
                    Else
                        sql += " AND estatus = '" & Template.Estatus & "'"
                    End If
                    If Template.PlantillaPadre <> DTO.PlantillaPadre Then
                        If sql.Trim = String.Empty Then
                            sql += " WHERE PLANTILLAPADRE= " & Template.PlantillaPadre
                        Else
                            sql += " AND PLANTILLAPADRE = " & Template.PlantillaPadre
                        End If
                    End If
                    If Template.Reporte.Trim.ToUpper <> DTO.Reporte.Trim.ToUpper Then
                        If sql.Trim = String.Empty Then
                            sql += " WHERE reporte like '" & Template.Reporte.Replace("'", "''") & "'"
                        Else
                            sql += " AND reporte like '" & Template.Reporte.Replace("'", "''") & "'"
                        End If
                    End If
                    If Template.Tipo_Doc <> DTO.Tipo_Doc Then
                        If sql.Trim = String.Empty Then
                            sql += " WHERE tipo_doc = " & Template.Tipo_Doc
                        Else
                            sql += " AND tipo_doc =  " & Template.Tipo_Doc
                        End If
                    End If
                    If Template.Ult_Acc <> DTO.Ult_Acc Then
                        If sql.Trim = String.Empty Then
                            ' The same whole-second "s" format as FindBy is used, built with
                            ' String.Format here.
                            sql += String.Format(" WHERE ult_acc = '{0}'", Template.Ult_Acc.ToString("s"))
                        Else
                            sql += String.Format(" AND ult_acc = '{0}'", Template.Ult_Acc.ToString("s"))
                        End If
                    End If
                    If String.Compare(Template.Version, DTO.Version, True) <> 0 Then
                        If sql.Trim = String.Empty Then
                            sql += String.Format(" WHERE version = '{0}'", ModFunciones.sqlEscape(Template.Version))
                        Else
                            sql += String.Format(" AND version = '{0}'", ModFunciones.sqlEscape(Template.Version))
                        End If
                    End If
                    If Template.Ult_Pasw.Trim.ToUpper <> DTO.Ult_Pasw.Trim.ToUpper Then
                        If sql.Trim = String.Empty Then
                            sql += " WHERE ult_pasw = '" & Template.Ult_Pasw.Replace("'", "''") & "'"
                        Else
                            sql += " AND ult_pasw = '" & Template.Ult_Pasw.Replace("'", "''") & "'"
                        End If
                    End If
                    If sql.Trim <> String.Empty Then
                        sql = " " & sql
                    Else
                        sql = " "
                    End If
                    ' Only two columns are read, so this avoids the per-row load that FindBy
                    ' performs.
                    DT = PROCNASA.DataAccess.SqlHelper.ExecuteDatatable(" SELECT cve_doc, desc_doc From doc_conf_doc" & sql, PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
                    If Not DT Is Nothing AndAlso DT.Rows.Count > 0 Then
                        ReDim DTOList(-1)
                        For Each Row As DataRow In DT.Rows
                            ReDim Preserve DTOList(DTOList.Length)
                            ' Built with the parameterless constructor, so every property except
                            ' Cve_Doc and Desc_Doc keeps its default value.
                            DTOList(DTOList.Length - 1) = New CLS_Template()
                            DTOList(DTOList.Length - 1).Cve_Doc = CType(Row("cve_doc"), Integer)
                            ' A DBNull desc_doc becomes an empty string through ToString, and the
                            ' value is trimmed before it is stored.
                            DTOList(DTOList.Length - 1).Desc_Doc = Row("desc_doc").ToString.Trim
                        Next
                        SimpleHelp_FindBy = DTOList
                    Else
                        ' No matching rows makes the function return Nothing.
                        GoTo CLEAN_RETURN
                    End If
                Else
                    ' A Nothing argument is only written to the console. Execution then reaches
                    ' the Return below with the result unassigned, which yields Nothing.
                    Console.WriteLine("Template DTO es nulo")
                End If
                Return SimpleHelp_FindBy
CLEAN_RETURN:

            Catch ex As Exception
                ' The exception is swallowed after the method name from TargetSite and the message
                ' are printed. Callers see Nothing and cannot tell a failure from an empty result.
                Console.WriteLine(String.Format("{0}: Error al buscar documentos Detalle: {1}", ex.TargetSite.Name, ex.Message))
            End Try
BAD_RETURN:
        End Function

    End Class

End Namespace
