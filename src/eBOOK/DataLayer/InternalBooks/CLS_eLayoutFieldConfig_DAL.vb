' Reads, inserts and updates eLayoutFieldConfig records, mapping each table row to a
' CLS_eLayoutFieldConfig_Info and back. GetEntityObject resolves the book's physical table through
' CLS_MAESTRA, queries it by id and hands the first row to ConvertDataRowToEntityObject. Insert
' and Update flatten the entity with ConvertEntityObjectToValuesList and pass that list to
' InsertinBook or UpdateinBook. Every call uses the ConnectionString property, which the
' constructor fills from CONFIG when it can, so a caller must set it whenever CONFIG provides
' none.
Imports System.Data.SqlClient
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.InternalBooks
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.PROCNASA.Global

Namespace eBook.DataLayer.InternalBooks
  Public Class CLS_eLayoutFieldConfig_DAL
    ''' <summary>
    ''' Logical book name; the table lookup and the insert and update helpers are all keyed by this
    ''' name rather than by a table name.
    ''' </summary>
    Public Const BookName As String = "eLayoutFieldConfig"

    Public Property ConnectionString As String

    Public Sub New()
      ' When CONFIG is missing or its system connection string is empty, ConnectionString stays
      ' Nothing until a caller assigns it.
      If CONFIG IsNot Nothing AndAlso Not String.IsNullOrEmpty(CONFIG.SystemConnectionString) Then
        ConnectionString = CONFIG.SystemConnectionString
      End If

    End Sub

    Public Function GetEntityObject(ByVal Id As Integer) As CLS_eLayoutFieldConfig_Info
      Try
        ' The physical table is resolved again on every call, so the book must be registered under
        ' BookName for any read to work.
        Dim headerTableName = New CLS_MAESTRA() With {
            .ConnectionString = ConnectionString
          }.GetHeaderTableName(BookName)
        If String.IsNullOrWhiteSpace(headerTableName) Then Throw New Exception(String.Format("Book '{0}' does not exits.", BookName))
        ' Id is an Integer, so it formats as a plain number: Id 5 against a resolved table T gives
        ' SELECT * FROM T WHERE id=5.
        Dim dt As DataTable = SqlHelper.ExecuteDatatable(String.Format("SELECT * FROM {0} WHERE id={1}", headerTableName, Id), ConnectionString)
        If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
          ' Only the first returned row is mapped; when no row matches, the method returns Nothing
          ' rather than throwing.
          Return ConvertDataRowToEntityObject(dt.Rows.Item(0))
        Else
          Return Nothing
        End If
      Catch ex As Exception
        ' Any failure, including the missing-book case above, is rethrown as a new Exception that
        ' carries only the original message.
        Throw New Exception(String.Format("Error getting the entity object: {0}", ex.Message))
      End Try
    End Function

    Private Function ConvertDataRowToEntityObject(ByVal row As DataRow) As CLS_eLayoutFieldConfig_Info
      Try
        If row Is Nothing Then Return Nothing
        Dim EntityObject As New CLS_eLayoutFieldConfig_Info
        With EntityObject
          ' DBNull columns are skipped, so the property keeps its default value; a column missing
          ' from the row throws and is rewrapped below.
          If Not IsDBNull(row("Id")) Then .Id = CType(row("Id"), Integer)
          If Not IsDBNull(row("eLayoutBookConfigId")) Then .eLayoutBookConfigId = CType(row("eLayoutBookConfigId"), Integer)
          If Not IsDBNull(row("FieldName")) Then .FieldName = CType(row("FieldName"), String)
          If Not IsDBNull(row("ValueIndex")) Then .ValueIndex = CType(row("ValueIndex"), Integer)
          If Not IsDBNull(row("ValueLenght")) Then .ValueLenght = CType(row("ValueLenght"), Integer)
          If Not IsDBNull(row("IsMandatory")) Then .IsMandatory = CType(row("IsMandatory"), Boolean)

        End With
        Return EntityObject
      Catch ex As Exception
        Throw New Exception(String.Format("Error converting datarow to table: {0}", ex.Message))
      End Try
    End Function

    Public Function Insert(ByVal EntityObject As CLS_eLayoutFieldConfig_Info) As Integer
      Try
        ' A null entity throws inside the Try, so the caller receives it wrapped as an insert
        ' error. Id is not part of the values list.
        If EntityObject IsNot Nothing Then Return InsertinBook(BookName, ConvertEntityObjectToValuesList(EntityObject), Nothing, ConnectionString) Else Throw New Exception("EntityObject catnnt be null.")
      Catch ex As Exception
        Dim strError As String = String.Format("Error inserting: {0}", ex.Message)
        ' The message is written to the console before the rethrow, so it is printed even when the
        ' caller handles the exception.
        Console.WriteLine(strError)
        Throw New Exception(strError)
      End Try
    End Function

    Public Function Update(ByVal EntityObject As CLS_eLayoutFieldConfig_Info) As Integer
      Try
        ' The row to change is identified by EntityObject.Id, which is passed separately because
        ' the values list never contains Id.
        If EntityObject IsNot Nothing Then Return UpdateinBook(BookName, ConvertEntityObjectToValuesList(EntityObject), Nothing, EntityObject.Id, ConnectionString) Else Throw New Exception("EntityObject catnnt be null.")
      Catch ex As Exception
        Dim strError As String = String.Format("Error updating: {0}", ex.Message)
        Console.WriteLine(strError)
        Throw New Exception(strError)
      End Try
    End Function

    ''' <summary>
    ''' The column names here must match the ones read in ConvertDataRowToEntityObject. Each value
    ''' is tagged with a ModEnums.FieldType (Numero, Texto or SiNo) for the book helpers.
    ''' </summary>
    Private Function ConvertEntityObjectToValuesList(ByVal EntityObject As CLS_eLayoutFieldConfig_Info) As List(Of CLS_FieldValues)
      Try
        Dim FieldValues As New List(Of CLS_FieldValues)
        With EntityObject
          FieldValues.Add(New CLS_FieldValues("eLayoutBookConfigId", .eLayoutBookConfigId, ModEnums.FieldType.Numero))
          FieldValues.Add(New CLS_FieldValues("FieldName", .FieldName, ModEnums.FieldType.Texto))
          FieldValues.Add(New CLS_FieldValues("ValueIndex", .ValueIndex, ModEnums.FieldType.Numero))
          FieldValues.Add(New CLS_FieldValues("ValueLenght", .ValueLenght, ModEnums.FieldType.Numero))
          FieldValues.Add(New CLS_FieldValues("IsMandatory", .IsMandatory, ModEnums.FieldType.SiNo))

        End With
        Return FieldValues
      Catch ex As Exception
        Throw New Exception(String.Format("Error converting entity object to list of values: {0}", ex.Message))
      End Try
    End Function
  End Class
End Namespace
