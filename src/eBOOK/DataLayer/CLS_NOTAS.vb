' Maps one row of the CON_NOTAS table onto an object: a note keyed by a table name plus a document
' number. The key constructor reads that row into the properties through loadData. Insert and
' Update then write the current property values back by building SQL text. Every database error is
' caught, printed to the console and turned into either a -1 result or properties left at their
' defaults.
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.PROCNASA.[GLOBAL]

Namespace eBook.DataLayer
Public Class CLS_NOTAS
    Public Property Id As Integer
    Public Property TabName As String = String.Empty
    Public Property Num_Doc As Integer
    Public Property Nota As String


    Public Sub New()

    End Sub


    ''' <summary>
    ''' If no row matches the pair, every property keeps its default, so a caller cannot tell a
    ''' missing note from an empty one.
    ''' </summary>
    Public Sub New(ByVal TabName As String, ByVal Num_doc As Integer)
        loadData(TabName, Num_doc)
    End Sub


    Public Function Insert() As Integer
        Try
            Return (SqlHelper.ExecuteScalar("INSERT INTO CON_NOTAS (TabName, Num_Doc, Nota) VALUES ('" & Replace(_TabName, "'", "''") & "'," & Num_doc & ", '" & sqlEscape(_Nota) & "')", CONFIG.SystemConnectionString))
        Catch ex As Exception
            Console.WriteLine("Error al insertar el documento: " + ex.TargetSite.Name + CHR(13) + ex.Message)
            Return -1
        End Try
    End Function

    Public Function Update() As Integer
        Try
            Return (SqlHelper.ExecuteScalar("UPDATE CON_NOTAS SET Nota = '" & sqlEscape(_Nota) & "' WHERE TabName ='" & Replace(_TabName, "'", "''") & "' and Num_doc=" & Num_doc & "; SELECT @@ROWCOUNT", CONFIG.SystemConnectionString))
        Catch ex As Exception
            Console.WriteLine("Error al actualizar el documento: " + ex.TargetSite.Name + CHR(13) + ex.Message)
            Return -1
        End Try
    End Function

    Private Sub loadData(ByVal tabla As String, ByVal Num_doc As Integer)
        Try
            Dim dtable As DataTable = SqlHelper.ExecuteDatatable("SELECT * FROM CON_NOTAS WHERE TabName='" & Replace(tabla, "'", "''") & "' and Num_Doc=" & Num_doc, CONFIG.SystemConnectionString)
            If (Not dtable Is Nothing) AndAlso (dtable.Rows.Count > 0) Then
                Me._Id = CInt(dtable.Rows(0)("Id"))
                Me._TabName = dtable.Rows(0)("TabName").ToString().Trim()
                If Not IsDBNull(dtable.Rows(0)("Num_Doc")) Then Me._Num_Doc = CInt(dtable.Rows(0)("Num_Doc"))
                Me._Nota = dtable.Rows(0)("Nota").ToString().Trim()
            End If
        Catch ex As Exception
            Console.WriteLine("Error al cargar datos: " + ex.TargetSite.Name + CHR(13) + ex.Message)
        End Try
    End Sub

End Class


End Namespace
