' Reads the header table of the "TiposDeCuenta" book as a lookup list with columns Codigo,
' Descripcion, Nombre and idRef. CLS_MAESTRA resolves the physical table name. The query has no
' filter, so every row comes back. Errors are written to the console and rethrown as a new
' Exception carrying the original message text.
Imports LORVAVEX.PROCNASA
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.PROCNASA.Definitions


Namespace eBOOK.DataLayer.InternalBooks
Public Class CLS_TiposDeCuentaDAL

  Public Const BookName = "TiposDeCuenta"

  ''' <summary>
  ''' Devuelve la tabla de ayuda asociada al libro
  ''' </summary>
  ''' <returns></returns>
  Public Function GetSimpleHelpTable() As DataTable
    Try

      Dim strHeaderTableName As String = New CLS_MAESTRA With {.ConnectionString = CONFIG.SystemConnectionString}.GetHeaderTableName(BookName)
      ' Column names come from StandardFields via ToString, so the enum member names must equal
      ' the real column names.
      Dim SQLScript As String = String.Format("SELECT {0} As Codigo, {1} As Descripcion, {2} As Nombre, id_eBook As idRef from {3}", StandardFields.Clave.ToString, StandardFields.Description.ToString, StandardFields.Name.ToString, strHeaderTableName)
      Return SqlHelper.ExecuteDatatable(SQLScript, CONFIG.SystemConnectionString)

    Catch ex As Exception

      Dim sError As String = String.Format("Error al intentar cargar la lista de valores, detalles: {0}", ex.Message)
      Console.WriteLine(sError)

      Throw New Exception(sError)

    End Try

  End Function

End Class
End Namespace
