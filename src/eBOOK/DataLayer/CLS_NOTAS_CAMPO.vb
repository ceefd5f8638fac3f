' Maps rows of CON_NOTAS_CAMPO onto objects and offers insert, update, delete and a
' query-by-example search. Each row is a note tied to a field, block and line of a document. The
' Id constructor loads one row through loadData, and Update and Delete target the row by Id, so
' they need an object that was loaded or had Id set. findBy turns each property that differs from
' a new instance's default into a WHERE condition, then rebuilds every matching row through the Id
' constructor. Errors are caught and printed, and methods return -1 or Nothing instead of
' throwing.
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.PROCNASA.[GLOBAL]

Namespace eBook.DataLayer
Public Class CLS_NOTAS_CAMPO

    Public Property Id As Integer
    Public Property Cve_Bloq As Integer
    Public Property Num_Doc As Integer
    Public Property Campo As String = String.Empty
    ''' <summary>
    ''' Defaults to the null character, which findBy reads as no Tipo_Sec filter.
    ''' </summary>
    Public Property Tipo_Sec As Char = Nothing
    Public Property Renglon As Integer
    Public Property Nota As String = String.Empty

    Public Sub New()

    End Sub


    Public Sub New(ByVal Id As Integer)
        loadData(Id)
    End Sub


    Public Function Insert() As Integer
        Try
            Return (SqlHelper.ExecuteScalar("INSERT INTO CON_NOTAS_CAMPO (CVE_BLOQ, Num_Doc, Campo, Tipo_Sec, Renglon, Nota) VALUES (" & _Cve_Bloq & "," & Num_Doc & ", '" & LORVAVEX.PROCNASA.Funciones.sqlEscape(_Campo) & "', '" & Tipo_sec & "'," & _Renglon & ", '" & LORVAVEX.PROCNASA.Funciones.sqlEscape(_Nota) & "')", CONFIG.SystemConnectionString))
        Catch ex As Exception
            Console.WriteLine("Error al insertar el documento: " + ex.TargetSite.Name & CHR(13) + ex.Message)
            Return -1
        End Try
    End Function

    Public Function Update() As Integer
        Try
            ' Only Renglon and Nota change; the other columns stay as stored. The trailing SELECT
            ' @@ROWCOUNT makes the scalar the number of updated rows, which is 0 when Id matches
            ' nothing.
            Return (SqlHelper.ExecuteScalar("UPDATE CON_NOTAS_CAMPO SET Renglon = " & _Renglon & ", Nota = '" & LORVAVEX.PROCNASA.Funciones.sqlEscape(_Nota) & "' WHERE Id =" & _Id & "; SELECT @@ROWCOUNT", CONFIG.SystemConnectionString))
        Catch ex As Exception
            Console.WriteLine("Error al actualizar el documento: " + ex.TargetSite.Name & CHR(13) + ex.Message)
            Return -1
        End Try
    End Function

    Public Function Delete() As Integer
        Try
            ' The scalar is the deleted-row count from @@ROWCOUNT, so 0 means no row had this Id.
            Return (SqlHelper.ExecuteScalar("DELETE FROM CON_NOTAS_CAMPO WHERE Id=" & _Id & "; SELECT @@ROWCOUNT", CONFIG.SystemConnectionString))
        Catch ex As Exception
            Console.WriteLine("Error al borrar la nota: " + ex.TargetSite.Name & CHR(13) + ex.Message)
            Return -1
        End Try
    End Function

    ''' <summary>
    ''' Reads the first row for the Id. Nullable numeric columns are skipped when DBNull, so those
    ''' properties keep 0, and text columns become trimmed strings.
    ''' </summary>
    Private Sub loadData(ByVal idNota As Integer)
        Try
            Dim dtable As DataTable = LORVAVEX.PROCNASA.DataAccess.SqlHelper.ExecuteDatatable("SELECT * FROM CON_NOTAS_CAMPO WHERE Id=" & idNota, CONFIG.SystemConnectionString)
            If (Not dtable Is Nothing) AndAlso (dtable.Rows.Count > 0) Then
                If Not IsDBNull(dtable.Rows(0)("Id")) Then Me._Id = CInt(dtable.Rows(0)("Id"))
                If Not IsDBNull(dtable.Rows(0)("CVE_BLOQ")) Then Me._Cve_Bloq = CInt(dtable.Rows(0)("CVE_BLOQ"))
                If Not IsDBNull(dtable.Rows(0)("Num_Doc")) Then Me._Num_Doc = CInt(dtable.Rows(0)("Num_Doc"))
                Me._Campo = dtable.Rows(0)("Campo").ToString().Trim()
                ' CChar keeps only the first character of the trimmed text.
                Me._Tipo_Sec = CChar(dtable.Rows(0)("Tipo_Sec").ToString().Trim())
                If Not IsDBNull(dtable.Rows(0)("Renglon")) Then Me._Renglon = CInt(dtable.Rows(0)("Renglon"))
                Me._Nota = dtable.Rows(0)("Nota").ToString().Trim()
            End If
        Catch ex As Exception
            Console.WriteLine("Error al cargar datos: " + ex.TargetSite.Name & CHR(13) + ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' A property counts as a condition only when it differs from a fresh instance's default, so
    ''' searching for Id 0, Renglon 0 or an empty Campo is impossible, and an all-default object
    ''' selects the whole table. Returns Nothing for a null argument, for no matching rows or on
    ''' error, never an empty array.
    ''' </summary>
    Public Shared Function findBy(ByVal NotaCampo As CLS_NOTAS_CAMPO) As CLS_NOTAS_CAMPO()
        Dim filter As String = String.Empty
        Try
            If Not NotaCampo Is Nothing Then
                Dim temp As New CLS_NOTAS_CAMPO
                ' Campo is compared with its default trimmed and case-insensitively, and it is
                ' matched with LIKE, so % and _ in the value act as wildcards; Nota and Tipo_Sec
                ' use exact equality.
                If NotaCampo.Campo.Trim.ToUpper <> temp.Campo.Trim.ToUpper Then
                    If filter.Trim = String.Empty Then
                        filter += " Campo like '" & Replace(NotaCampo.Campo, "'", "''") & "' "
                    Else
                        filter += " and Campo like '" & Replace(NotaCampo.Campo, "'", "''") & "' "
                    End If
                End If
                If NotaCampo.Cve_Bloq <> temp.Cve_Bloq Then

                    If filter.Trim = String.Empty Then
                        filter += " Cve_Bloq=" & NotaCampo.Cve_Bloq
                    Else
                        filter += " and Cve_Bloq=" & NotaCampo.Cve_Bloq
                    End If
                End If
                If NotaCampo.Id <> temp.Id Then

                    If filter.Trim = String.Empty Then
                        filter += " Id=" & NotaCampo.Id
                    Else
                        filter += " and Id=" & NotaCampo.Id
                    End If
                End If
                ' In Visual Basic, Nothing compares equal to an empty string, so a Nota of Nothing
                ' adds no condition.
                If NotaCampo.Nota <> temp.Nota Then
                    If filter.Trim = String.Empty Then
                        filter += " Nota='" & Replace(NotaCampo.Nota, "'", "''") & "' "
                    Else
                        filter += " and Nota='" & Replace(NotaCampo.Nota, "'", "''") & "' "
                    End If
                End If
                If NotaCampo.Num_Doc <> temp.Num_Doc Then
                    If filter.Trim = String.Empty Then
                        filter += " Num_Doc=" & NotaCampo.Num_Doc
                    Else
                        filter += " and Num_Doc=" & NotaCampo.Num_Doc
                    End If
                End If
                If NotaCampo.Renglon <> temp.Renglon Then
                    If filter.Trim = String.Empty Then
                        filter += " Renglon=" & NotaCampo.Renglon
                    Else
                        filter += " and Renglon=" & NotaCampo.Renglon
                    End If
                End If
                If NotaCampo.Tipo_Sec <> temp.Tipo_Sec Then
                    If filter.Trim = String.Empty Then
                        filter += " Tipo_Sec='" & Replace(NotaCampo.Tipo_Sec, "'", "''") & "' "
                    Else
                        filter += " and Tipo_Sec='" & Replace(NotaCampo.Tipo_Sec, "'", "''") & "' "
                    End If
                End If
                ' Example: Campo "TOTAL" and Cve_Bloq 3, with everything else at its default,
                ' produce " where  Campo like 'TOTAL'  and Cve_Bloq=3".
                If filter.Trim <> String.Empty Then
                    filter = " where " & filter
                End If
                Dim dt As DataTable = LORVAVEX.PROCNASA.DataAccess.SqlHelper.ExecuteDatatable("SELECT * FROM CON_NOTAS_CAMPO" & filter, CONFIG.SystemConnectionString)
                If (Not dt Is Nothing) AndAlso (dt.Rows.Count > 0) Then
                    Dim notasRes As CLS_NOTAS_CAMPO()
                    notasRes = New CLS_NOTAS_CAMPO() {}
                    ' The array grows by one slot per row with ReDim Preserve. Each element runs
                    ' its own query through the Id constructor, so n matches take n+1 queries.
                    For Each row As DataRow In dt.Rows
                        ReDim Preserve notasRes(notasRes.Length)
                        notasRes(notasRes.Length - 1) = New CLS_NOTAS_CAMPO(CInt(row("Id")))
                    Next
                    Return notasRes
                End If
            Else
                Console.WriteLine("No se encontro informacion")
            End If
        Catch ex As Exception
            Console.WriteLine("Ocurrio un error al buscar la informacion: " + ex.TargetSite.Name + CHR(13) + ex.Message)
        End Try
        Return Nothing
    End Function

End Class

End Namespace
