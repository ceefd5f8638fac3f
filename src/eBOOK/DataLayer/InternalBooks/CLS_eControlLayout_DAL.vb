' Stores and reads saved control layouts (layout XML plus form name, layout name and an optional
' extra key) in the header table of the "eControlLayout" book. Each method first asks CLS_MAESTRA
' for that table's physical name. Rows fall into two groups: shared defaults (IsDefault=1) and
' per-user layouts (IsDefault=0 with a Login value). Readers build a WHERE clause by
' concatenation, with text escaped by SqlText, run it through SqlHelper and turn the first row
' into a CLS_eControlLayout_Info with the DataRow overload of MapDBRow. Insert and Update work the
' other way, through the list overload and the InsertinBook/UpdateinBook helpers.
Imports System.Text
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.EntityObjects.InternalBooks
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer
Imports LORVAVEX.PROCNASA
Imports LORVAVEX.PROCNASA.DataAccess

Namespace eBOOK.DataLayer.InternalBooks
Public Class CLS_eControlLayout_DAL

  Public Const BookName = "eControlLayout"

  ''' <summary>
  ''' ConnectionString is taken from CONFIG only when CONFIG exists and holds a non-empty system
  ''' connection string. Otherwise it stays Nothing until the caller sets it, and every query below
  ''' uses it.
  ''' </summary>
  Public Sub New()
    If CONFIG IsNot Nothing AndAlso Not String.IsNullOrEmpty(CONFIG.SystemConnectionString) Then
      ConnectionString = CONFIG.SystemConnectionString
    End If
  End Sub

  Public Property ConnectionString As String

  ''' <summary>
  ''' Carga todos los datos disponibles de la configuración de layout especificada
  ''' </summary>
  Public Function GetEntityObject(ByVal Id As Integer) As CLS_eControlLayout_Info
    Try
      Dim strHeaderTableName As String = New CLS_MAESTRA With {.ConnectionString = ConnectionString}.GetHeaderTableName(BookName)

      ' Without this guard an unregistered book would produce the query "SELECT * FROM " and fail
      ' with a less clear database error. Every public method repeats the same check.
      If String.IsNullOrWhiteSpace(strHeaderTableName) Then
        Throw New Exception($"No se ha encontrado el eBook y/o el nombre de tabla maestra ""{BookName}"".")
      End If

      Dim dt As DataTable = SqlHelper.ExecuteDatatable($"SELECT * FROM {strHeaderTableName} WHERE Id={Id}", ConnectionString)

      ' Only the first row is mapped, so if Id is not unique the other rows are ignored.
      If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then Return MapDBRow(dt.Rows(0))

      Return Nothing
    Catch ex As Exception
      Throw New Exception($"Error al intentarcargar el objeto de datos: {ex.Message}")
    End Try
  End Function

  ''' <summary>
  ''' Finds the shared default layout (IsDefault=1) for a form and layout name. ExtraKey narrows the
  ''' match only when it has text. For example, FormName "F", LayoutName "L" and ExtraKey "" against
  ''' rows whose ExtraKey is "A" and "B" returns whichever row the database yields first.
  ''' </summary>
  Public Function GetDefaultLayout(ByVal FormName As String, ByVal LayoutName As String, ByVal ExtraKey As String) As CLS_eControlLayout_Info
    Try
      Dim strHeaderTableName As String = New CLS_MAESTRA With {.ConnectionString = ConnectionString}.GetHeaderTableName(BookName)

      If String.IsNullOrWhiteSpace(strHeaderTableName) Then
        Throw New Exception($"No se ha encontrado el eBook y/o el nombre de tabla maestra ""{BookName}"".")
      End If

      Dim sbQuery As New StringBuilder
      sbQuery.AppendFormat("SELECT * FROM {0}", strHeaderTableName)
      sbQuery.AppendFormat(" WHERE {0}=1", CLS_eControlLayout_Info.EnumFields.IsDefault.ToString)
      ' SqlText doubles apostrophes, so O'Brien is written as 'O''Brien'. A null name makes
      ' AppendFormat write an empty string, giving ='' which matches only empty values.
      sbQuery.AppendFormat(" AND {0}='{1}'", CLS_eControlLayout_Info.EnumFields.FormName.ToString, SqlText(FormName))
      sbQuery.AppendFormat(" AND {0}='{1}'", CLS_eControlLayout_Info.EnumFields.LayoutName.ToString, SqlText(LayoutName))

      If Not String.IsNullOrWhiteSpace(ExtraKey) Then
        sbQuery.AppendFormat(" AND {0}='{1}'", CLS_eControlLayout_Info.EnumFields.ExtraKey.ToString, SqlText(ExtraKey))
      End If

      Dim dt As DataTable = SqlHelper.ExecuteDatatable(sbQuery.ToString, ConnectionString)

      If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then Return MapDBRow(dt.Rows(0))

      Return Nothing
    Catch ex As Exception
      Throw New Exception($"Error al intentar cargar el layout por defecto: {ex.Message}")
    End Try
  End Function

  ''' <summary>
  ''' Returns changed_date of the first matching row. isDefault picks 1 or 0 for the IsDefault
  ''' filter. Unlike GetUserLayout, there is no Login filter, so with isDefault False the row may
  ''' belong to any user. A result of 1900-01-01 stands for no date.
  ''' </summary>
  Public Function GetLayout_Fha_cambio(ByVal FormName As String, ByVal LayoutName As String, ByVal ExtraKey As String, ByVal isDefault As Boolean) As Date
    Try
      Dim strHeaderTableName As String = New CLS_MAESTRA With {.ConnectionString = ConnectionString}.GetHeaderTableName(BookName)

      If String.IsNullOrWhiteSpace(strHeaderTableName) Then
        Throw New Exception($"No se ha encontrado el eBook y/o el nombre de tabla maestra ""{BookName}"".")
      End If

      Dim sbQuery As New StringBuilder
      sbQuery.AppendFormat("SELECT changed_date,id_tipo_movimiento FROM {0}", strHeaderTableName)
      sbQuery.AppendFormat(" WHERE {0}={1}", CLS_eControlLayout_Info.EnumFields.IsDefault.ToString, If(isDefault, 1, 0))
      sbQuery.AppendFormat(" AND {0}='{1}'", CLS_eControlLayout_Info.EnumFields.FormName.ToString, SqlText(FormName))
      sbQuery.AppendFormat(" AND {0}='{1}'", CLS_eControlLayout_Info.EnumFields.LayoutName.ToString, SqlText(LayoutName))

      If Not String.IsNullOrWhiteSpace(ExtraKey) Then
        sbQuery.AppendFormat(" AND {0}='{1}'", CLS_eControlLayout_Info.EnumFields.ExtraKey.ToString, SqlText(ExtraKey))
      End If

      Dim dt As DataTable = SqlHelper.ExecuteDatatable(sbQuery.ToString, ConnectionString)

      If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
        ' Index 0 is changed_date only because it comes first in the SELECT list; reordering that
        ' list changes what CDate converts.
        If Not IsDBNull(dt.Rows(0).Item(0)) Then Return CDate(dt.Rows(0).Item(0))
        ' When changed_date is null, the same fixed date used for no match is returned.
        Return New Date(1900, 1, 1)
      End If

      ' No row matched.
      Return New Date(1900, 1, 1)
    Catch ex As Exception
      Throw New Exception($"Error al intentar cargar el layout por defecto: {ex.Message}")
    End Try
  End Function

  ''' <summary>
  ''' Finds the layout saved by one user: the Login column must equal UserLogin and IsDefault must
  ''' be 0. ExtraKey is optional, as in GetDefaultLayout. Returns Nothing when the user has none, so
  ''' a caller can then try GetDefaultLayout.
  ''' </summary>
  Public Function GetUserLayout(ByVal UserLogin As String,
                                ByVal FormName As String,
                                ByVal LayoutName As String,
                                ByVal ExtraKey As String) As CLS_eControlLayout_Info
    Try
      Dim strHeaderTableName As String = New CLS_MAESTRA With {.ConnectionString = ConnectionString}.GetHeaderTableName(BookName)

      If String.IsNullOrWhiteSpace(strHeaderTableName) Then
        Throw New Exception($"No se ha encontrado el eBook y/o el nombre de tabla maestra ""{BookName}"".")
      End If

      Dim sbQuery As New StringBuilder
      sbQuery.AppendFormat("SELECT * FROM {0}", strHeaderTableName)
      sbQuery.AppendFormat(" WHERE {0}='{1}'", Definitions.StandardFields.Login.ToString, SqlText(UserLogin))
      sbQuery.AppendFormat(" AND {0}=0", CLS_eControlLayout_Info.EnumFields.IsDefault.ToString)
      sbQuery.AppendFormat(" AND {0}='{1}'", CLS_eControlLayout_Info.EnumFields.FormName.ToString, SqlText(FormName))
      sbQuery.AppendFormat(" AND {0}='{1}'", CLS_eControlLayout_Info.EnumFields.LayoutName.ToString, SqlText(LayoutName))

      If Not String.IsNullOrWhiteSpace(ExtraKey) Then
        sbQuery.AppendFormat(" AND {0}='{1}'", CLS_eControlLayout_Info.EnumFields.ExtraKey.ToString, SqlText(ExtraKey))
      End If

      Dim dt As DataTable = SqlHelper.ExecuteDatatable(sbQuery.ToString, ConnectionString)

      If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then Return MapDBRow(dt.Rows(0))

      Return Nothing
    Catch ex As Exception
      Throw New Exception($"Error al intentar cargar el layout del usuario: {ex.Message}")
    End Try
  End Function

#Region "Métodos Privados"

  ''' <summary>
  ''' Mapea los datos del objeto de entrada al objeto de datos correspondiente
  ''' </summary>
  Private Function MapDBRow(ByVal dr As DataRow) As CLS_eControlLayout_Info

    ' Each property is set only when its column is not DBNull; a null column leaves the value set
    ' by the CLS_eControlLayout_Info constructor. All six columns must exist in the row, because
    ' reading a missing column throws. A row from a narrower SELECT, such as the one in
    ' GetLayout_Fha_cambio, cannot be mapped here.
    Try
      If dr Is Nothing Then Return Nothing
      Dim EntityObject As New CLS_eControlLayout_Info

      With EntityObject

        If Not IsDBNull(dr(CLS_eControlLayout_Info.EnumFields.Id.ToString)) Then
          .Id = CInt(dr(CLS_eControlLayout_Info.EnumFields.Id.ToString))
        End If

        If Not IsDBNull(dr(CLS_eControlLayout_Info.EnumFields.FormName.ToString)) Then
          .FormName = CStr(dr(CLS_eControlLayout_Info.EnumFields.FormName.ToString))
        End If

        If Not IsDBNull(dr(CLS_eControlLayout_Info.EnumFields.LayoutName.ToString)) Then
          .LayoutName = CStr(dr(CLS_eControlLayout_Info.EnumFields.LayoutName.ToString))
        End If

        If Not IsDBNull(dr(CLS_eControlLayout_Info.EnumFields.ExtraKey.ToString)) Then
          .ExtraKey = CStr(dr(CLS_eControlLayout_Info.EnumFields.ExtraKey.ToString))
        End If

        If Not IsDBNull(dr(CLS_eControlLayout_Info.EnumFields.LayoutXml.ToString)) Then
          .LayoutXml = CStr(dr(CLS_eControlLayout_Info.EnumFields.LayoutXml.ToString))
        End If

        If Not IsDBNull(dr(CLS_eControlLayout_Info.EnumFields.IsDefault.ToString)) Then
          ' CBool turns a bit or numeric value into a Boolean: 0 gives False and any other number
          ' gives True.
          .IsDefault = CBool(dr(CLS_eControlLayout_Info.EnumFields.IsDefault.ToString))
        End If

      End With

      Return EntityObject

    Catch ex As Exception
      Throw New Exception($"Error al mapear datos del objeto de datos: {ex.Message}")
    End Try

  End Function

  ''' <summary>
  ''' Makes text safe to place inside a single-quoted SQL literal by doubling each apostrophe.
  ''' Nothing passes through unchanged.
  ''' </summary>
  Private Shared Function SqlText(ByVal value As String) As String
    If value Is Nothing Then Return Nothing
    Return value.Replace("'", "''")
  End Function

#End Region

#Region "TRANSACCIONES"

  ''' <summary>
  ''' Inserta en la base de datos una nueva entrada en la tabla correspondiente según lo especificado en el argumento
  ''' </summary>
  Public Function Insert(ByVal EntityObject As CLS_eControlLayout_Info) As Integer
    ' Returns whatever InsertinBook returns. A null argument is rejected inside the Try, so it
    ' reaches the caller with the same wrapper message and console output as a database failure.
    Try
      If EntityObject IsNot Nothing Then
        Return InsertinBook(BookName, MapDBRow(EntityObject), Nothing, ConnectionString)
      Else
        Throw New Exception("Objeto de datos inválido.")
      End If
    Catch ex As Exception
      Dim msg As String = $"Ocurrió un problema al intentar insertarla nueva configuración de layout: {ex.Message}"
      Console.WriteLine(msg)
      Throw New Exception(msg)
    End Try
  End Function

  ''' <summary>
  ''' Actualiza en la base de datos una entrada existente en la tabla correspondiente según lo especificado en el argumento
  ''' </summary>
  Public Function Update(ByVal EntityObject As CLS_eControlLayout_Info) As Integer
    Try
      If EntityObject IsNot Nothing Then
        ' Id is passed separately because the field list built by MapDBRow does not include it; it
        ' selects the row to update.
        Return UpdateinBook(BookName, MapDBRow(EntityObject), Nothing, EntityObject.Id, ConnectionString)
      Else
        Throw New Exception("Objeto de datos inválido.")
      End If
    Catch ex As Exception
      Dim msg As String = $"Ocurrió un problema al intentar actualizarla configuración de layout: {ex.Message}"
      Console.WriteLine(msg)
      Throw New Exception(msg)
    End Try
  End Function

  ''' <summary>
  ''' Builds the field list for insert and update. Id is not included; Login is the session
  ''' user's. FormName, LayoutName and ExtraKey are marked FieldType.Clave.
  ''' </summary>
  Private Function MapDBRow(ByVal EntityObject As CLS_eControlLayout_Info) As List(Of CLS_FieldValues)
    ' With the list built here, Update also rewrites Login with the current session user. A saved
    ' layout therefore becomes owned by whoever last saves it.
    Try
      Dim values As New List(Of CLS_FieldValues)

      'Llenar la lista de elementos con los valores correspondientes del objeto a mapear
      'NOTA: Si se requiere asignar un valor No numérico y es requerido, no debe ser vacío, sino 'NULL'

      With EntityObject
        values.Add(New CLS_FieldValues(CLS_eControlLayout_Info.EnumFields.FormName.ToString, .FormName, FieldType.Clave))
        values.Add(New CLS_FieldValues(CLS_eControlLayout_Info.EnumFields.LayoutName.ToString, .LayoutName, FieldType.Clave))
        values.Add(New CLS_FieldValues(CLS_eControlLayout_Info.EnumFields.ExtraKey.ToString, .ExtraKey, FieldType.Clave))
        values.Add(New CLS_FieldValues(CLS_eControlLayout_Info.EnumFields.LayoutXml.ToString, .LayoutXml, FieldType.Texto))
        ' IsDefault is written as "1" or "0", matching the =1 and =0 filters used by the readers.
        values.Add(New CLS_FieldValues(CLS_eControlLayout_Info.EnumFields.IsDefault.ToString, If(.IsDefault, "1", "0"), FieldType.SiNo))
        ' The ?. operator gives a Nothing login when no session user is set, instead of a
        ' NullReferenceException.
        values.Add(New CLS_FieldValues(Definitions.StandardFields.Login.ToString, [GLOBAL].gUsuario?.Login, FieldType.Texto))
      End With

      Return values

    Catch ex As Exception
      Throw New Exception($"Error al mapear datos del objeto de datos: {ex.Message}")
    End Try
  End Function

#End Region

#Region "Métodos Añadidos"

  ''' <summary>
  ''' Returns the id of the first shared default layout matching the keys, or 0 when none is found.
  ''' ExecuteScalar returns Nothing when no row matches.
  ''' </summary>
  Public Function GetDefaultLayoutId(ByVal FormName As String, ByVal LayoutName As String, ByVal ExtraKey As String) As Integer
    Try
      Dim strHeaderTableName As String = New CLS_MAESTRA With {.ConnectionString = ConnectionString}.GetHeaderTableName(BookName)

      If String.IsNullOrWhiteSpace(strHeaderTableName) Then
        Throw New Exception($"No se ha encontrado el eBook y/o el nombre de tabla maestra ""{BookName}"".")
      End If

      Dim sbScript As New StringBuilder
      sbScript.AppendFormat("SELECT id FROM {0}", strHeaderTableName)
      sbScript.AppendFormat(" WHERE {0}=1", CLS_eControlLayout_Info.EnumFields.IsDefault.ToString)
      sbScript.AppendFormat(" AND {0}='{1}'", CLS_eControlLayout_Info.EnumFields.FormName.ToString, SqlText(FormName))
      sbScript.AppendFormat(" AND {0}='{1}'", CLS_eControlLayout_Info.EnumFields.LayoutName.ToString, SqlText(LayoutName))

      If Not String.IsNullOrWhiteSpace(ExtraKey) Then
        sbScript.AppendFormat(" AND {0}='{1}'", CLS_eControlLayout_Info.EnumFields.ExtraKey.ToString, SqlText(ExtraKey))
      End If

      Dim result As Object = SqlHelper.ExecuteScalar(sbScript.ToString, ConnectionString)

      ' AndAlso evaluates left to right, so CInt runs only after the null, DBNull and numeric
      ' checks pass. For example, DBNull gives 0, 17 gives 17, and 0 or a negative id also gives
      ' 0, so 0 always means not found.
      If result IsNot Nothing AndAlso Not IsDBNull(result) AndAlso IsNumeric(result) AndAlso CInt(result) > 0 Then Return CInt(result)

      Return 0
    Catch ex As Exception
      Throw New Exception($"Error al intentar cargar el Id del layout por defecto: {ex.Message}")
    End Try
  End Function

  ''' <summary>
  ''' Same filters as GetUserLayout, but only the id is read. The method returns 0 when the user has
  ''' no matching layout, using the same checks as GetDefaultLayoutId.
  ''' </summary>
  Public Function GetUserLayoutId(ByVal UserLogin As String, ByVal FormName As String, ByVal LayoutName As String, ByVal ExtraKey As String) As Integer
    Try
      Dim strHeaderTableName As String = New CLS_MAESTRA With {.ConnectionString = ConnectionString}.GetHeaderTableName(BookName)

      If String.IsNullOrWhiteSpace(strHeaderTableName) Then
        Throw New Exception($"No se ha encontrado el eBook y/o el nombre de tabla maestra ""{BookName}"".")
      End If

      Dim sbScript As New StringBuilder
      sbScript.AppendFormat("SELECT id FROM {0}", strHeaderTableName)
      sbScript.AppendFormat(" WHERE {0}='{1}'", Definitions.StandardFields.Login.ToString, SqlText(UserLogin))
      sbScript.AppendFormat(" AND {0}=0", CLS_eControlLayout_Info.EnumFields.IsDefault.ToString)
      sbScript.AppendFormat(" AND {0}='{1}'", CLS_eControlLayout_Info.EnumFields.FormName.ToString, SqlText(FormName))
      sbScript.AppendFormat(" AND {0}='{1}'", CLS_eControlLayout_Info.EnumFields.LayoutName.ToString, SqlText(LayoutName))

      If Not String.IsNullOrWhiteSpace(ExtraKey) Then
        sbScript.AppendFormat(" AND {0}='{1}'", CLS_eControlLayout_Info.EnumFields.ExtraKey.ToString, SqlText(ExtraKey))
      End If

      Dim result As Object = SqlHelper.ExecuteScalar(sbScript.ToString, ConnectionString)

      If result IsNot Nothing AndAlso Not IsDBNull(result) AndAlso IsNumeric(result) AndAlso CInt(result) > 0 Then Return CInt(result)

      Return 0
    Catch ex As Exception
      Throw New Exception($"Error al intentar cargar el Id del layout del usuario: {ex.Message}")
    End Try
  End Function

  ''' <summary>
  ''' Deletes every row for the form and layout name, whether default or user-owned, because neither
  ''' IsDefault nor Login is filtered. With a blank ExtraKey it also removes rows under every
  ''' ExtraKey value.
  ''' </summary>
  Public Sub DeleteLayoutForms(ByVal FormName As String,
                               ByVal LayoutName As String,
                               ByVal ExtraKey As String)
    Try
      Dim strHeaderTableName As String = New CLS_MAESTRA With {.ConnectionString = ConnectionString}.GetHeaderTableName(BookName)

      If String.IsNullOrWhiteSpace(strHeaderTableName) Then
        Throw New Exception($"No se ha encontrado el eBook y/o el nombre de tabla maestra ""{BookName}"".")
      End If

      Dim sbScript As New StringBuilder
      sbScript.AppendFormat("DELETE FROM {0}", strHeaderTableName)
      sbScript.AppendFormat(" WHERE {0}='{1}'", CLS_eControlLayout_Info.EnumFields.FormName.ToString, SqlText(FormName))
      sbScript.AppendFormat(" AND {0}='{1}'", CLS_eControlLayout_Info.EnumFields.LayoutName.ToString, SqlText(LayoutName))

      If Not String.IsNullOrWhiteSpace(ExtraKey) Then
        sbScript.AppendFormat(" AND {0}='{1}'", CLS_eControlLayout_Info.EnumFields.ExtraKey.ToString, SqlText(ExtraKey))
      End If

      ' The count of affected rows is discarded, so the caller cannot tell whether anything was
      ' deleted.
      SqlHelper.ExecuteNonQuery(sbScript.ToString, ConnectionString)

    Catch ex As Exception
      Throw New Exception($"Error al intentar eliminar los perfiles de layout: {ex.Message}")
    End Try
  End Sub

#End Region

End Class
End Namespace
