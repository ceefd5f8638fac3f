' Looks up document views by turning the fields of a template view object into a SQL filter and
' reading matching rows through the shared helper classes with the global system connection
' string. FindBy and SimpleHelp_FindBy compare each field of the probe against a freshly
' constructed view, so only fields the caller changed become conditions, plus Estatus, which is
' always added. FindBy returns full views built from each row's Cve_Doc, while SimpleHelp_FindBy
' returns light views holding only Cve_Doc and Desc_Doc. The remaining shared functions return raw
' DataTables or a single id for helper lists and name lookups.
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.DataAccess
Imports RIS = LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer

Imports System.Data.SqlClient
Imports LORVAVEX.PROCNASA.DataAccess
Imports System.Text.Encoding

Namespace eBOOK.DataLayer
    ''' <summary>
    ''' A view is a CLS_CONF_DOC; every field the search methods read (Cve_Doc, Desc_Doc, Estatus
    ''' and the rest) is inherited from that base class.
    ''' </summary>
    Public Class CLS_VIEW
        Inherits LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.CLS_CONF_DOC
        Public Property ConnectionString As String

        Sub New()
            MyBase.New()
        End Sub
        ''' <summary>
        ''' Forwards the view id to the base constructor; FindBy relies on this overload to
        ''' materialise each matching row from its Cve_Doc.
        ''' </summary>
        Sub New(ViewId As Integer)
            MyBase.New(ViewId)
        End Sub
        ''' <summary>
        ''' Searches for records in the <em>Configuration Doc Generator Realm</em> table of the <strong>Generator.dbo schema</strong>. 
        ''' </summary>
        ''' <param name="View">A View Object, it will take the value of the attributes to concatenate the query, if a value does not correspond to the default value of the attribute
        ''' it will be added as a search parameter.
        ''' </param>
        ''' <returns>A Collection of View Objects <see cref="CLS_VIEW">View</see>  corresponding to the searched conditions.
        ''' </returns>
        Public Function FindBy(View As RIS.CLS_VIEW) As RIS.CLS_VIEW()
            ' The clause is built as a plain string, and each field block checks whether it is
            ' still blank to choose between starting with WHERE or chaining with AND, so the first
            ' active condition always opens the clause.
            Dim sb_Condiciones As String = String.Empty
            Dim Result As RIS.CLS_VIEW() = Nothing
            Try
                ' A missing probe only writes a console message; nothing is queried and the method
                ' falls through to return Nothing.
                If View Is Nothing Then
                    Console.WriteLine("There is no search by material criteria for locations")
                Else
                    ' A new view supplies the default value of every field, so any field still
                    ' equal to its default is treated as "no filter" and left out of the query.
                    Dim NewView As New RIS.CLS_VIEW
                    ' Numeric fields are appended as bare literals with equality, for example
                    ' Alto_Pnlenc 40 becomes WHERE Alto_Pnlenc = 40.
                    If View.Alto_Pnlenc <> NewView.Alto_Pnlenc Then
                        If sb_Condiciones.Trim = String.Empty Then
                            sb_Condiciones &= "  WHERE Alto_Pnlenc = " & View.Alto_Pnlenc
                        Else
                            sb_Condiciones &= "  AND Alto_Pnlenc = " & View.Alto_Pnlenc
                        End If

                    End If

                    If View.Common_Template <> NewView.Common_Template Then
                        If sb_Condiciones.Trim = String.Empty Then
                            sb_Condiciones &= "  WHERE Common_Template = " & View.Common_Template
                        Else
                            sb_Condiciones &= "  AND Common_Template = " & View.Common_Template
                        End If

                    End If

                    If View.Cve_Bloq <> NewView.Cve_Bloq Then
                        If sb_Condiciones.Trim = String.Empty Then
                            sb_Condiciones &= "  WHERE Cve_Bloq = " & View.Cve_Bloq
                        Else
                            sb_Condiciones &= "  AND Cve_Bloq = " & View.Cve_Bloq
                        End If

                    End If

                    If View.Cve_Doc <> NewView.Cve_Doc Then
                        If sb_Condiciones.Trim = String.Empty Then
                            sb_Condiciones &= "  WHERE Cve_Doc = " & View.Cve_Doc
                        Else
                            sb_Condiciones &= "  AND Cve_Doc = " & View.Cve_Doc
                        End If

                    End If

                    ' Text fields are compared trimmed and upper-cased against the default, so a
                    ' value differing only in case or surrounding spaces adds no condition; when
                    ' it does differ, the untrimmed value is used as a prefix LIKE pattern with
                    ' single quotes doubled, e.g. Ab'c becomes LIKE 'Ab''c%'.
                    If View.Desc_Doc.Trim.ToUpper <> NewView.Desc_Doc.Trim.ToUpper Then
                        If sb_Condiciones.Trim = String.Empty Then
                            sb_Condiciones &= "  WHERE Desc_Doc LIKE '" & View.Desc_Doc.Replace("'", "''") & "%'"
                        Else
                            sb_Condiciones &= " AND Desc_Doc LIKE '" & View.Desc_Doc.Replace("'", "''") & "%'"
                        End If
                    End If

                    ' Estatus is added unconditionally, even when it still holds its default, so
                    ' every search filters on status; from this point the clause is never blank.
                    If sb_Condiciones.Trim = String.Empty Then
                        sb_Condiciones &= "  WHERE Estatus = '" & View.Estatus & "'"
                    Else
                        sb_Condiciones &= " AND Estatus = '" & View.Estatus & "'"
                    End If

                    If View.PlantillaPadre <> NewView.PlantillaPadre Then
                        If sb_Condiciones.Trim = String.Empty Then
                            sb_Condiciones &= "  WHERE PlantillaPadre = " & View.PlantillaPadre
                        Else
                            sb_Condiciones &= "  AND PlantillaPadre = " & View.PlantillaPadre
                        End If

                    End If

                    If View.Reporte.Trim.ToUpper <> NewView.Reporte.Trim.ToUpper Then
                        If sb_Condiciones.Trim = String.Empty Then
                            sb_Condiciones &= "  WHERE Reporte LIKE '" & View.Reporte.Replace("'", "''") & "%'"
                        Else
                            sb_Condiciones &= " AND Reporte LIKE '" & View.Reporte.Replace("'", "''") & "%'"
                        End If
                    End If

                    If View.Tipo_Doc <> NewView.Tipo_Doc Then
                        If sb_Condiciones.Trim = String.Empty Then
                            sb_Condiciones &= "  WHERE Tipo_Doc = " & View.Tipo_Doc
                        Else
                            sb_Condiciones &= "  AND Tipo_Doc = " & View.Tipo_Doc
                        End If

                    End If

                    ' The date is written in the sortable "s" pattern (yyyy-MM-ddTHH:mm:ss) and
                    ' matched exactly, so a stored value carrying fractional seconds will not
                    ' compare equal.
                    If View.Ult_Acc <> NewView.Ult_Acc Then
                        If sb_Condiciones.Trim = String.Empty Then
                            sb_Condiciones &= "  WHERE Ult_Acc = '" & View.Ult_Acc.ToString("s") & "'"
                        Else
                            sb_Condiciones &= " AND Ult_Acc = '" & View.Ult_Acc.ToString("s") & "'"
                        End If
                    End If

                    If View.Ult_Pasw.Trim.ToUpper <> NewView.Ult_Pasw.Trim.ToUpper Then
                        If sb_Condiciones.Trim = String.Empty Then
                            sb_Condiciones &= "  WHERE Ult_Pasw LIKE '" & View.Ult_Pasw.Replace("'", "''") & "%'"
                        Else
                            sb_Condiciones &= " AND Ult_Pasw LIKE '" & View.Ult_Pasw.Replace("'", "''") & "%'"
                        End If
                    End If

                    ' Ordering goes last because it must follow the WHERE clause; for a probe with
                    ' Cve_Doc 5 and Estatus A the tail becomes WHERE Cve_Doc = 5 AND Estatus = 'A'
                    ' ORDER BY Common_Template.
                    If sb_Condiciones.Trim <> String.Empty Then
                        sb_Condiciones = sb_Condiciones & " ORDER BY Common_Template"
                    Else
                        sb_Condiciones = " ORDER BY Common_Template"
                    End If

                    ' The built clause is appended to a SELECT over the Filters table and run with
                    ' the global connection string, not the instance's ConnectionString.
                    Dim dt As DataTable = LORVAVEX.PROCNASA.DataAccess.SqlHelper.ExecuteDatatable("SELECT * FROM Filters" & " " & sb_Condiciones, LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString)

                    If (dt IsNot Nothing AndAlso dt.Rows.Count > 0) Then
                        ' Starts from an empty array, then each row grows it by one: length 0
                        ' becomes upper bound 0 (one slot), then upper bound 1 (two slots), and
                        ' the new last slot receives the row.
                        ReDim Result(-1)
                        For Each dtRow As DataRow In dt.Rows
                            ReDim Preserve Result(Result.Length)
                            ' Only Cve_Doc is read from the row; the rest of the returned view's
                            ' state comes from whatever the id-taking base constructor does, not
                            ' from the selected columns.
                            Result(Result.Length - 1) = New eBOOK.DataLayer.CLS_VIEW(CInt(dtRow("Cve_Doc")))
                        Next
                        Return Result
                    End If

                End If
            Catch ex As Exception
                ' Any failure in building or running the query is logged with the failing method's
                ' name and swallowed, so callers see Nothing rather than an exception.
                Console.WriteLine("An erros has occurred [" & ex.TargetSite.Name & "] " & ex.Message)
            End Try
            ' Reached when the probe is Nothing, when no rows match, or after a logged exception;
            ' callers must check for Nothing instead of an empty array.
            Return Nothing
        End Function
        ''' <summary>
        ''' Records are searched in the <em>Configuration Doc Generator Realm</em> table of the <strong>Generator.dbo schema</strong> for Complex Query Helps. 
        ''' </summary>
        ''' <param name="View">A View Object, it will take the value of the attributes to concatenate the query, if a value does not correspond to the default value of the attribute
        ''' it will be added as a search parameter.
        ''' </param>
        ''' <returns>A Collection of View Objects <see cref="CLS_VIEW">View</see>  corresponding to the searched conditions.
        ''' </returns>
        Public Shared Function SimpleHelp_FindBy(View As RIS.CLS_VIEW) As RIS.CLS_VIEW()
            Dim sb_Condiciones As String = String.Empty
            Dim Result As RIS.CLS_VIEW() = Nothing
            ' Builds the same conditions as FindBy, but is shared and returns only id and
            ' description pairs suited to a help or pick list.
            Try
                If View Is Nothing Then
                    Console.WriteLine("There is no search by material criteria for locations")
                Else
                    Dim NewView As New RIS.CLS_VIEW
                    If View.Alto_Pnlenc <> NewView.Alto_Pnlenc Then
                        If sb_Condiciones.Trim = String.Empty Then
                            sb_Condiciones &= "  WHERE Alto_Pnlenc = " & View.Alto_Pnlenc
                        Else
                            sb_Condiciones &= "  AND Alto_Pnlenc = " & View.Alto_Pnlenc
                        End If

                    End If

                    If View.Common_Template <> NewView.Common_Template Then
                        If sb_Condiciones.Trim = String.Empty Then
                            sb_Condiciones &= "  WHERE Common_Template = " & View.Common_Template
                        Else
                            sb_Condiciones &= "  AND Common_Template = " & View.Common_Template
                        End If

                    End If

                    If View.Cve_Bloq <> NewView.Cve_Bloq Then
                        If sb_Condiciones.Trim = String.Empty Then
                            sb_Condiciones &= "  WHERE Cve_Bloq = " & View.Cve_Bloq
                        Else
                            sb_Condiciones &= "  AND Cve_Bloq = " & View.Cve_Bloq
                        End If

                    End If

                    If View.Cve_Doc <> NewView.Cve_Doc Then
                        If sb_Condiciones.Trim = String.Empty Then
                            sb_Condiciones &= "  WHERE Cve_Doc = " & View.Cve_Doc
                        Else
                            sb_Condiciones &= "  AND Cve_Doc = " & View.Cve_Doc
                        End If

                    End If

                    If View.Desc_Doc.Trim.ToUpper <> NewView.Desc_Doc.Trim.ToUpper Then
                        If sb_Condiciones.Trim = String.Empty Then
                            sb_Condiciones &= "  WHERE Desc_Doc LIKE '" & View.Desc_Doc.Replace("'", "''") & "%'"
                        Else
                            sb_Condiciones &= " AND Desc_Doc LIKE '" & View.Desc_Doc.Replace("'", "''") & "%'"
                        End If
                    End If

                    If sb_Condiciones.Trim = String.Empty Then
                        sb_Condiciones &= "  WHERE Estatus = '" & View.Estatus & "'"
                    Else
                        sb_Condiciones &= " AND Estatus = '" & View.Estatus & "'"
                    End If

                    If View.PlantillaPadre <> NewView.PlantillaPadre Then
                        If sb_Condiciones.Trim = String.Empty Then
                            sb_Condiciones &= "  WHERE PlantillaPadre = " & View.PlantillaPadre
                        Else
                            sb_Condiciones &= "  AND PlantillaPadre = " & View.PlantillaPadre
                        End If

                    End If

                    If View.Reporte.Trim.ToUpper <> NewView.Reporte.Trim.ToUpper Then
                        If sb_Condiciones.Trim = String.Empty Then
                            sb_Condiciones &= "  WHERE Reporte LIKE '" & View.Reporte.Replace("'", "''") & "%'"
                        Else
                            sb_Condiciones &= " AND Reporte LIKE '" & View.Reporte.Replace("'", "''") & "%'"
                        End If
                    End If

                    If View.Tipo_Doc <> NewView.Tipo_Doc Then
                        If sb_Condiciones.Trim = String.Empty Then
                            sb_Condiciones &= "  WHERE Tipo_Doc = " & View.Tipo_Doc
                        Else
                            sb_Condiciones &= "  AND Tipo_Doc = " & View.Tipo_Doc
                        End If

                    End If

                    If View.Ult_Acc <> NewView.Ult_Acc Then
                        If sb_Condiciones.Trim = String.Empty Then
                            sb_Condiciones &= "  WHERE Ult_Acc = '" & View.Ult_Acc.ToString("s") & "'"
                        Else
                            sb_Condiciones &= " AND Ult_Acc = '" & View.Ult_Acc.ToString("s") & "'"
                        End If
                    End If

                    If View.Ult_Pasw.Trim.ToUpper <> NewView.Ult_Pasw.Trim.ToUpper Then
                        If sb_Condiciones.Trim = String.Empty Then
                            sb_Condiciones &= "  WHERE Ult_Pasw LIKE '" & View.Ult_Pasw.Replace("'", "''") & "%'"
                        Else
                            sb_Condiciones &= " AND Ult_Pasw LIKE '" & View.Ult_Pasw.Replace("'", "''") & "%'"
                        End If
                    End If

                    If sb_Condiciones.Trim <> String.Empty Then
                        ' Help lists are ordered by description, unlike FindBy, which orders by
                        ' Common_Template.
                        sb_Condiciones = sb_Condiciones & " ORDER BY Desc_Doc"
                    Else
                        sb_Condiciones = " ORDER BY Desc_Doc"
                    End If

                    ' Only the two columns copied into the results are selected, which keeps the
                    ' row set narrow.
                    Dim dt As DataTable = LORVAVEX.PROCNASA.DataAccess.SqlHelper.ExecuteDatatable("SELECT Cve_Doc,Desc_Doc FROM Filters" & " " & sb_Condiciones, LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString)

                    If (dt IsNot Nothing AndAlso dt.Rows.Count > 0) Then
                        ReDim Result(-1)
                        For Each dtRow As DataRow In dt.Rows
                            ReDim Preserve Result(Result.Length)
                            ' Uses the parameterless constructor and fills just Cve_Doc and the
                            ' trimmed Desc_Doc, so no per-row work goes through the id-taking
                            ' constructor.
                            Result(Result.Length - 1) = New eBOOK.DataLayer.CLS_VIEW
                            Result(Result.Length - 1).Cve_Doc = CInt(dtRow("Cve_Doc"))
                            Result(Result.Length - 1).Desc_Doc = dtRow("Desc_Doc").ToString.Trim
                        Next
                        Return Result
                    End If

                End If
            Catch ex As Exception
                Console.WriteLine("An erros has occurred [" & ex.TargetSite.Name & "] " & ex.Message)
            End Try
            Return Nothing
        End Function
        ''' <summary>
        ''' Returns every row of Filters without conditions; there is no Try block, so any database
        ''' error reaches the caller unchanged.
        ''' </summary>
        Public Shared Function GetSimpleHelpTable() As DataTable
            Return SQL.SQLDisconectedSchema.ExecuteDatatable("SELECT * FROM Filters" & " ",
                                                    LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
        End Function
        Public Shared Function GetSimpleHelpTable(BookId As Integer) As DataTable
            Dim Result As DataTable = Nothing
            Try
                ' BookId is formatted straight into the text as an integer and matched against
                ' Cve_Bloq in the Views table, returning all columns of that block's views.
                Result = SQL.SQLDisconectedSchema.ExecuteDatatable(String.Format("SELECT * FROM Views WHERE Cve_Bloq = {0}", BookId),
                                                        LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
            Catch ex As Exception
                Dim msg As String = String.Format("CLS_VIEW.GetSimpleHelpTable {0}", ex.Message)
                Console.WriteLine(msg)
                ' The failure is logged and rethrown as a new plain Exception carrying only the
                ' message, so the original exception type and stack trace are not passed on.
                Throw New Exception(msg)
            End Try

            Return Result
        End Function
        ''' <summary>
        ''' Runs exactly the same Views query on Cve_Bloq as GetSimpleHelpTable(BookId), and its
        ''' error message names that method as well.
        ''' </summary>
        Public Shared Function GetSimpleHelpTableExternalBook(BookId As Integer) As DataTable
            Dim Result As DataTable = Nothing
            Try
                Result = SQL.SQLDisconectedSchema.ExecuteDatatable(String.Format("SELECT * FROM Views WHERE Cve_Bloq = {0}", BookId),
                                                        LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
            Catch ex As Exception
                Dim msg As String = String.Format("CLS_VIEW.GetSimpleHelpTable {0}", ex.Message)
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try

            Return Result
        End Function
        ''' <summary>
        ''' Looks up a view's Cve_Doc by an exact match on Reporte, trimming the given name and
        ''' doubling single quotes; the scalar result is converted with CInt.
        ''' </summary>
        Public Shared Function GetViewId(ViewName As String) As Integer
            Try
                Return CInt(LORVAVEX.PROCNASA.DataAccess.SqlHelper.ExecuteScalar("SELECT Cve_Doc FROM Views" & " WHERE Reporte = '" & ViewName.Trim.Replace("'", "''") & "'",
                                                    LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString))
            Catch ex As Exception
                ' Any failure, including a conversion error on the scalar, is reported as a
                ' missing view and rethrown as a plain Exception with the original message
                ' appended.
                Dim msg As String = String.Format("No exist view with name request variable CLS_VIEW.GetViewId() {0}", ex.Message)
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try

        End Function
        Public Shared Function GetSimpleHelpTableActualizarProyectobyBiblioteca() As DataTable
            ' Returns every view's NOMBRE_TEMP together with PlantillaPadre renamed to
            ' ID_TEMP_Bib, so callers read the parent template under that alias; errors propagate.
            Return SQL.SQLDisconectedSchema.ExecuteDatatable("SELECT NOMBRE_TEMP,PlantillaPadre as ID_TEMP_Bib  FROM Views",
                                                    LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
        End Function

    End Class
End Namespace
