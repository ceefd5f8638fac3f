' Reads the header table of the "eTipoMovimiento" book as a lookup list with columns Codigo,
' Nombre and idRef. CLS_MAESTRA supplies the physical table name. No WHERE clause is used, so
' every row is returned. Any failure is printed to the console and rethrown as a new Exception
' whose text embeds the original message.
Imports LORVAVEX.PROCNASA
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.PROCNASA.Definitions

Namespace eBOOK.DataLayer.InternalBooks
Public Class CLS_TipoMovimientosDAL

  Public Const BookName = "eTipoMovimiento"
  Public Const HeaderTableName = "eTipoMovimiento"

  ''' <summary>
  ''' Devuelve la tabla de ayuda asociada al libro
  ''' </summary>
  ''' <returns></returns>
  Public Function GetSimpleHelpTable() As DataTable
    Try

      Dim strHeaderTableName As String = New CLS_MAESTRA With {.ConnectionString = CONFIG.SystemConnectionString}.GetHeaderTableName(BookName)
      ' Enum members become column names through ToString, so their names must match the columns
      ' of the header table.
      Dim SQLScript As String = String.Format("SELECT {0} As Codigo, {1} As Nombre, id_eBook As idRef from {2}", StandardFields.Clave.ToString, StandardFields.Name, strHeaderTableName)
      Return SqlHelper.ExecuteDatatable(SQLScript, CONFIG.SystemConnectionString)

    Catch ex As Exception

      Dim sError As String = String.Format("Error al intentar cargar la lista de valores, detalles: {0}", ex.Message)
      Console.WriteLine(sError)

      Throw New Exception(sError)

    End Try

  End Function

End Class
End Namespace
