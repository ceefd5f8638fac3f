' Returns the help rows of the AyudaTablerosCrystal book for one filter, limited to the evaluation
' code that DAOSGD.DAO.EvaluacionCodigo.codigoAyudaTableros supplies. It is Shared and reads the
' global system connection string directly, so that global configuration must be loaded before any
' call.
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.PROCNASA

Namespace eBOOK.DataLayer.InternalBooks

    Public Class CLS_AyudaTableroslCrystalDAL

        Public Const BookName As String = "AyudaTablerosCrystal"

        Public Shared Function GetSimpleHelpTable(idfiltro As Integer) As DataTable
            Dim DT As DataTable
            Try

                Dim pfx As String = Functions.GetHeaderTableName("AyudaTablerosCrystal", [GLOBAL].CONFIG.SystemConnectionString)

                If Not (String.IsNullOrEmpty(pfx)) Then
                    ' The filter is an Integer and is formatted as is, while the evaluation code
                    ' is quoted as a string literal.
                    Dim sql As String = String.Format("Select * From {0} WHERE Filtro={1} AND cod_eva='{2}'", pfx, idfiltro, DAOSGD.DAO.EvaluacionCodigo.codigoAyudaTableros)
                    DT = SqlHelper.ExecuteDatatable(sql, [GLOBAL].CONFIG.SystemConnectionString)
                Else
                    ' This is caught below and rethrown with the help-retrieval prefix.
                    Throw New Exception("El libro no existe")
                End If
            Catch ex As Exception
                Dim Message As String = String.Format("Se genero el siguiente Error al OBTENER LA AYUDA DEL LIBRO [AyudaTablerosCrystal] Sistema.:: {0}", ex.Message)
                Console.WriteLine(Message)
                Throw New Exception(Message)
            End Try
            Return DT
        End Function

    End Class

End Namespace
