Imports LORVAVEX.PROCNASA
Imports LORVAVEX.PROCNASA.DataAccess

Namespace eBOOK.DataLayer
Public Class CLS_FileVirtualConf
    Public Sub New()

    End Sub

    ''' <summary>
    ''' If the load fails, this constructor throws. If no row matches, the object keeps its
    ''' defaults, including Id = 0.
    ''' </summary>
    Public Sub New(ByVal Id As Integer)
        Load(Id)
    End Sub
#Region "Propiedades"
    Public Property Id As Integer
    Public Property Cve_Bloq As Integer
    Public Property Id_Doc As Integer
    Public Property Hoja_Trabajo As String = String.Empty
    Public Property Des_Bloq As String = String.Empty
    ''' <summary>
    ''' A new instance carries the current time, so Insert writes that time unless it is set first.
    ''' </summary>
    Public Property Ult_Import As DateTime = Now
    Public Property Ult_Archivo As String = String.Empty
    Public Property Inc_Col As String = String.Empty
    Public Property Nom_Col As String = String.Empty
    Public Property Tip_Col As String = String.Empty
    Public Property Key_Col As String = String.Empty
    Public Property Org_Col As String = String.Empty
#End Region

#Region "Metodos Comunes"

    ''' <summary>
    ''' Carga los datos del registro indicado
    ''' </summary>
    Private Sub Load(ByVal s As Integer)
        Try
            Dim dt As DataTable = SqlHelper.ExecuteDatatable("select * from confbloq where id = " & s, [GLOBAL].CONFIG.SystemConnectionString)
            If (dt IsNot Nothing AndAlso dt.Rows.Count > 0) Then
                With (dt.Rows(0))

                    If Not IsDBNull(.Item("Cve_Bloq")) Then Cve_Bloq = CType(.Item("Cve_Bloq"), Integer)
                    ' DBNull.ToString gives an empty string, so text columns need no null check.
                    ' Numeric and date columns keep their defaults when null.
                    Des_Bloq = .Item("Des_Bloq").ToString.Trim
                    Hoja_Trabajo = .Item("Hoja_Trabajo").ToString.Trim
                    If Not IsDBNull(.Item("id")) Then Id = CType(.Item("id"), Integer)
                    If Not IsDBNull(.Item("Id_Doc")) Then Id_Doc = CType(.Item("Id_Doc"), Integer)
                    Inc_Col = .Item("Inc_Col").ToString.Trim
                    Key_Col = .Item("Key_Col").ToString.Trim
                    Nom_Col = .Item("Nom_Col").ToString.Trim
                    Org_Col = .Item("Org_Col").ToString.Trim
                    Tip_Col = .Item("Tip_Col").ToString.Trim
                    Ult_Archivo = .Item("Ult_Archivo").ToString.Trim
                    ' If the column is null, Ult_Import keeps the time the object was created.
                    If Not IsDBNull(.Item("Ult_Import")) Then Ult_Import = CType(.Item("Ult_Import"), DateTime)
                End With
            End If
        Catch ex As Exception
            ' The original exception is replaced, so callers only get a plain Exception whose
            ' message includes the original text.
            Dim msg As String = "Error al Cargar la Columna : " & ex.Message
            Console.WriteLine(msg)
            Throw New Exception(msg)
        End Try
    End Sub

    ''' <summary>
    ''' Inserta en la base de datos un FileVirtualConf
    ''' </summary>
    Public Function Insert() As Integer
        Try
            ' The second statement makes the scalar the largest id in confbloq after the insert.
            ' That value is what gets returned.
            Dim s = SqlHelper.ExecuteScalar(GetInsertScript() & "; select max(id) from confbloq", [GLOBAL].CONFIG.SystemConnectionString)
            Return s
        Catch ex As Exception
            Dim msg As String = "Error al insertar el FileVirtualConf : " & ex.Message
            Console.WriteLine(msg)
            Throw New Exception(msg)
        End Try
    End Function

    ''' <summary>
    ''' Obtiene Script de insert
    ''' </summary>
    Public Function GetInsertScript() As String
        Try
            ' Ult_Import is written with SqlHelper.DateFormat inside quotes, so it must be a
            ' format the database can read as a date. GetInsertScript is public so the statement
            ' can be used in other batches.
            Return "insert into confbloq([Cve_Bloq], [Id_Doc], [Hoja_Trabajo], [Des_Bloq], [Ult_Import],[Ult_Archivo], [Inc_Col], [Nom_Col], [Tip_Col], [Key_Col], [Org_Col]) values(" & Me.Cve_Bloq & ", " & Id_Doc & ", '" & sqlEscape(Hoja_Trabajo) & "', '" & sqlEscape(Des_Bloq) & "', '" & Format(Ult_Import, SqlHelper.DateFormat) & "', '" & sqlEscape(Ult_Archivo) & "', '" & sqlEscape(Inc_Col) & "', '" & sqlEscape(Nom_Col) & "', '" & sqlEscape(Tip_Col) & "', '" & sqlEscape(Key_Col) & "', '" & sqlEscape(Org_Col) & "')"
        Catch ex As Exception
            Dim msg As String = "Error al obtener la consulta de insertado : " & ex.Message
            Console.WriteLine(msg)
            Throw New Exception(msg)
        End Try
    End Function

    ''' <summary>
    ''' Obtiene Script de Update
    ''' </summary>
    Public Function GetUpdateScript() As String
        Try
            ' Math.Abs means an Id of -5 updates the row with id 5.
            Return "update confbloq set Cve_Bloq = " & Me.Cve_Bloq & ", " & "Id_Doc = " & Id_Doc & ", " & "Hoja_Trabajo = '" & sqlEscape(Hoja_Trabajo) & "', " & "Des_Bloq = '" & sqlEscape(Des_Bloq) & "', " & "Ult_Import = '" & Format(Ult_Import, SqlHelper.DateFormat) & "', " & "Ult_Archivo = '" & sqlEscape(Ult_Archivo) & "', " & "Inc_Col = '" & sqlEscape(Inc_Col) & "', " & "Nom_Col = '" & sqlEscape(Nom_Col) & "', " & "Tip_Col = '" & sqlEscape(Tip_Col) & "', " & "Key_Col = '" & sqlEscape(Key_Col) & "', " & "Org_Col = '" & sqlEscape(Org_Col) & "' Where id = " & Math.Abs(Me.Id)
        Catch ex As Exception
            Dim msg As String = "Error al obtener la consulta de actualización : " & ex.Message
            Console.WriteLine(msg)
            Throw New Exception(msg)
        End Try
    End Function

    ''' <summary>
    ''' Actualiza en la base de datos un FileVirtualConf
    ''' </summary>
    Public Function Update() As Integer
        Try
            ' The returned value is the largest id in confbloq, not the updated row's id or a row
            ' count.
            Dim s = SqlHelper.ExecuteScalar(GetUpdateScript() & "; select max(id) from confbloq", [GLOBAL].CONFIG.SystemConnectionString)
            Return s
        Catch ex As Exception
            Dim msg As String = "Error al actualizar el FileVirtualConf : " & ex.Message
            Console.WriteLine(msg)
            Throw New Exception(msg)
        End Try
    End Function

    ''' <summary>
    ''' Obtiene una lista de FileVirtualConfs de acuerdo a los parametros pasados
    ''' </summary>
    ''' <param name="FileVirtualConf">FileVirtualConf con parametros</param>
    Public Shared Function FindBy(ByVal FileVirtualConf As CLS_FileVirtualConf) As List(Of CLS_FileVirtualConf)
        ' A field is filtered only when it differs from a fresh instance, so 0 and empty or blank
        ' strings mean "any value" and cannot be searched for. Ult_Import is never filtered.
        Dim sqlWhere As String = String.Empty
        Try
            If FileVirtualConf IsNot Nothing Then

                Dim FileVirtualConfDefault As New CLS_FileVirtualConf
                Dim SelectedFileVirtualConf As CLS_FileVirtualConf = FileVirtualConf
                With SelectedFileVirtualConf
                    If .Cve_Bloq <> FileVirtualConfDefault.Cve_Bloq Then
                        If sqlWhere.Trim = String.Empty Then
                            sqlWhere &= " cve_bloq = " & .Cve_Bloq
                        Else
                            sqlWhere &= "and cve_bloq = " & .Cve_Bloq
                        End If
                    End If

                    ' Text fields are compared trimmed and upper-cased against the empty defaults,
                    ' so a value of only spaces counts as not set. Des_Bloq and Hoja_Trabajo are
                    ' also trimmed before being written into the filter, while the column fields
                    ' below are written as given.
                    If .Des_Bloq.Trim.ToUpper <> FileVirtualConfDefault.Des_Bloq.Trim.ToUpper Then
                        If sqlWhere.Trim = String.Empty Then
                            sqlWhere &= " des_bloq = '" & sqlEscape(.Des_Bloq.Trim) & "' "
                        Else
                            sqlWhere &= "and des_bloq = '" & sqlEscape(.Des_Bloq.Trim) & "' "
                        End If
                    End If

                    If .Hoja_Trabajo.Trim.ToUpper <> FileVirtualConfDefault.Hoja_Trabajo.Trim.ToUpper Then
                        If sqlWhere.Trim = String.Empty Then
                            sqlWhere &= " Hoja_Trabajo = '" & sqlEscape(.Hoja_Trabajo.Trim) & "' "
                        Else
                            sqlWhere &= "and Hoja_Trabajo = '" & sqlEscape(.Hoja_Trabajo.Trim) & "' "
                        End If
                    End If

                    If .Id <> FileVirtualConfDefault.Id Then
                        If sqlWhere.Trim = String.Empty Then
                            sqlWhere &= " id = " & .Id
                        Else
                            sqlWhere &= "and id = " & .Id
                        End If
                    End If

                    If .Id_Doc <> FileVirtualConfDefault.Id_Doc Then
                        If sqlWhere.Trim = String.Empty Then
                            sqlWhere &= " Id_Doc = " & .Id_Doc
                        Else
                            sqlWhere &= "and Id_Doc = " & .Id_Doc
                        End If
                    End If

                    If .Inc_Col.Trim.ToUpper <> FileVirtualConfDefault.Inc_Col.Trim.ToUpper Then
                        If sqlWhere.Trim = String.Empty Then
                            sqlWhere &= " Inc_Col = '" & sqlEscape(.Inc_Col) & "' "
                        Else
                            sqlWhere &= "and Inc_Col = '" & sqlEscape(.Inc_Col) & "' "
                        End If
                    End If

                    If .Key_Col.Trim.ToUpper <> FileVirtualConfDefault.Key_Col.Trim.ToUpper Then
                        If sqlWhere.Trim = String.Empty Then
                            sqlWhere &= " Key_Col = '" & sqlEscape(.Key_Col) & "' "
                        Else
                            sqlWhere &= "and Key_Col = '" & sqlEscape(.Key_Col) & "' "
                        End If
                    End If

                    If .Nom_Col.Trim.ToUpper <> FileVirtualConfDefault.Nom_Col.Trim.ToUpper Then
                        If sqlWhere.Trim = String.Empty Then
                            sqlWhere &= " Nom_Col = '" & sqlEscape(.Nom_Col) & "' "
                        Else
                            sqlWhere &= "and Nom_Col = '" & sqlEscape(.Nom_Col) & "' "
                        End If
                    End If

                    If .Org_Col.Trim.ToUpper <> FileVirtualConfDefault.Org_Col.Trim.ToUpper Then
                        If sqlWhere.Trim = String.Empty Then
                            sqlWhere &= " Org_Col = '" & sqlEscape(.Org_Col) & "' "
                        Else
                            sqlWhere &= "and Org_Col = '" & sqlEscape(.Org_Col) & "' "
                        End If
                    End If

                    If .Tip_Col.Trim.ToUpper <> FileVirtualConfDefault.Tip_Col.Trim.ToUpper Then
                        If sqlWhere.Trim = String.Empty Then
                            sqlWhere &= " Tip_Col = '" & sqlEscape(.Tip_Col) & "' "
                        Else
                            sqlWhere &= "and Tip_Col = '" & sqlEscape(.Tip_Col) & "' "
                        End If
                    End If

                    If .Ult_Archivo.Trim.ToUpper <> FileVirtualConfDefault.Ult_Archivo.Trim.ToUpper Then
                        If sqlWhere.Trim = String.Empty Then
                            sqlWhere &= " Ult_Archivo = '" & sqlEscape(.Ult_Archivo) & "' "
                        Else
                            sqlWhere &= "and Ult_Archivo = '" & sqlEscape(.Ult_Archivo) & "' "
                        End If
                    End If

                    ' With no field set there is no Where clause and every row of confbloq is
                    ' returned. If only Id_Doc = 7 is set, the clause becomes "Where  Id_Doc = 7".
                    If sqlWhere.Trim <> String.Empty Then
                        sqlWhere = "Where " & sqlWhere
                    End If
                End With

                Dim dt As DataTable = SqlHelper.ExecuteDatatable("select * from confbloq " & sqlWhere, [GLOBAL].CONFIG.SystemConnectionString)
                If (dt IsNot Nothing AndAlso dt.Rows.Count > 0) Then
                    Dim ls As New List(Of CLS_FileVirtualConf)
                    For Each dr As DataRow In dt.Rows
                        If Not IsDBNull(dr.Item("id")) Then
                            ' Each match is rebuilt through the Id constructor, which runs one
                            ' more query per row.
                            ls.Add(New CLS_FileVirtualConf(CInt(dr.Item("id"))))
                        End If
                    Next
                    Return ls
                End If
            Else
                Throw New Exception("No se ha proporcionado un CLS_FileVirtualConf valido")
            End If
        Catch ex As Exception
            Console.WriteLine("Error al Obtener la Lista : " & ex.Message)
            ' Null arguments and query errors are logged to the console and rethrown to the
            ' caller.
            Throw ex
        End Try
        ' A search with no matching rows returns Nothing, not an empty list. A Nothing argument
        ' throws.
        Return Nothing
    End Function

#End Region

End Class
End Namespace
