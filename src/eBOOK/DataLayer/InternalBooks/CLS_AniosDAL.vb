Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.PROCNASA

Namespace eBOOK.DataLayer.InternalBooks

    Public Class CLS_AniosDAL

        ''' <summary>
        ''' Passed to GetHeaderTableName to find which table is read, so changing this value changes
        ''' the table the query reads.
        ''' </summary>
        Public Const BookName As String = "Anios"

        ''' <summary>
        ''' Reads the table of the book Anios and returns
        ''' its Anio column in ascending order. It needs [GLOBAL].CONFIG to be set.
        ''' </summary>
        Public Shared Function GetSimpleHelpTable() As DataTable
            Dim DT As DataTable
            Try

                Dim PPfx As String = Functions.GetHeaderTableName(BookName, [GLOBAL].CONFIG.SystemConnectionString)
                ' The same column name fills both the select list and the sort, giving text such
                ' as "Select Anio From <table> Order By Anio ASC", where the table name comes from
                ' the lookup above.
                Dim sql As String = String.Format("Select {0} From {1} Order By {2} ASC", _
                                                  "Anio", _
                                                  PPfx, _
                                                  "Anio")


                DT = SqlHelper.ExecuteDatatable(sql, [GLOBAL].CONFIG.SystemConnectionString)
            Catch ex As Exception
                ' Every failure, whether from the lookup or the query, is rethrown as a plain
                ' Exception that carries only the original message text.
                Dim Message As String = String.Format("Se genero el siguiente Error al OBTENER AYUDA PARA EL LIBRO [Anios] Sistema.:: {0}", ex.Message)
                Console.WriteLine(Message)
                Throw New Exception(Message)
            End Try
            ' This line is only reached after the query succeeds, because the catch block always
            ' throws.
            Return DT
        End Function


    End Class


End Namespace
