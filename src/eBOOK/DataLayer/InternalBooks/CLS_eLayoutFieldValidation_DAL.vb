' Loads, inserts and updates eLayoutFieldValidation records, each of which holds a comparator type
' and value, a regex, an alert message and a risk level for an eLayoutFieldConfigId. The book's
' physical table is resolved by name through CLS_MAESTRA before reading. The row read by
' GetEntityObject goes through ConvertDataRowToEntityObject, while writes go through
' ConvertEntityObjectToValuesList and the shared InsertinBook and UpdateinBook helpers. The shared
' state is ConnectionString, taken from CONFIG at construction when available and otherwise
' expected to be set by the caller before use.
Imports System.Data.SqlClient
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.InternalBooks
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.PROCNASA.Global

Namespace eBook.DataLayer.InternalBooks
  Public Class CLS_eLayoutFieldValidation_DAL
    ''' <summary>
    ''' Book name used both to find the header table and as the target of inserts and updates.
    ''' </summary>
    Public Const BookName As String = "eLayoutFieldValidation"

    Public Property ConnectionString As String

    Public Sub New()
      ' The property is assigned only when CONFIG exists and has a non-empty system connection
      ' string; otherwise it remains Nothing.
      If CONFIG IsNot Nothing AndAlso Not String.IsNullOrEmpty(CONFIG.SystemConnectionString) Then
        ConnectionString = CONFIG.SystemConnectionString
      End If

    End Sub

    Public Function GetEntityObject(ByVal Id As Integer) As CLS_eLayoutFieldValidation_Info
      Try
        ' A blank table name from the lookup means the book is not registered, and the next line
        ' turns that into an exception.
        Dim headerTableName = New CLS_MAESTRA() With {
            .ConnectionString = ConnectionString
          }.GetHeaderTableName(BookName)
        If String.IsNullOrWhiteSpace(headerTableName) Then Throw New Exception(String.Format("Book '{0}' does not exits.", BookName))
        ' The table name is inserted into the query text, and the integer Id follows it as a
        ' number, so Id 12 produces WHERE id=12.
        Dim dt As DataTable = SqlHelper.ExecuteDatatable(String.Format("SELECT * FROM {0} WHERE id={1}", headerTableName, Id), ConnectionString)
        If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
          ' If several rows share the id, only the first is used; an empty result makes the method
          ' return Nothing.
          Return ConvertDataRowToEntityObject(dt.Rows.Item(0))
        Else
          Return Nothing
        End If
      Catch ex As Exception
        ' The wrapper keeps the inner message text but not the original exception type.
        Throw New Exception(String.Format("Error getting the entity object: {0}", ex.Message))
      End Try
    End Function

    Private Function ConvertDataRowToEntityObject(ByVal row As DataRow) As CLS_eLayoutFieldValidation_Info
      Try
        If row Is Nothing Then Return Nothing
        Dim EntityObject As New CLS_eLayoutFieldValidation_Info
        With EntityObject
          If Not IsDBNull(row("Id")) Then .Id = CType(row("Id"), Integer)
          If Not IsDBNull(row("eLayoutFieldConfigId")) Then .eLayoutFieldConfigId = CType(row("eLayoutFieldConfigId"), Integer)
          ' LevelRisk is read as a Double, while the other numeric columns are read as Integer;
          ' CType throws if the stored value cannot convert.
          If Not IsDBNull(row("LevelRisk")) Then .LevelRisk = CType(row("LevelRisk"), Double)
          If Not IsDBNull(row("MessageAlert")) Then .MessageAlert = CType(row("MessageAlert"), String)
          If Not IsDBNull(row("ComparatorType")) Then .ComparatorType = CType(row("ComparatorType"), Integer)
          If Not IsDBNull(row("ComparatorValue")) Then .ComparatorValue = CType(row("ComparatorValue"), String)
          ' A DBNull Regex leaves the property at its default rather than assigning an empty
          ' string.
          If Not IsDBNull(row("Regex")) Then .Regex = CType(row("Regex"), String)

        End With
        Return EntityObject
      Catch ex As Exception
        Throw New Exception(String.Format("Error converting datarow to table: {0}", ex.Message))
      End Try
    End Function

    Public Function Insert(ByVal EntityObject As CLS_eLayoutFieldValidation_Info) As Integer
      Try
        ' The null check throws inside the Try, so a null entity surfaces as "Error inserting: …"
        ' after being printed to the console.
        If EntityObject IsNot Nothing Then Return InsertinBook(BookName, ConvertEntityObjectToValuesList(EntityObject), Nothing, ConnectionString) Else Throw New Exception("EntityObject catnnt be null.")
      Catch ex As Exception
        Dim strError As String = String.Format("Error inserting: {0}", ex.Message)
        Console.WriteLine(strError)
        Throw New Exception(strError)
      End Try
    End Function

    Public Function Update(ByVal EntityObject As CLS_eLayoutFieldValidation_Info) As Integer
      Try
        ' Update uses EntityObject.Id as the key and sends the other six columns as values.
        If EntityObject IsNot Nothing Then Return UpdateinBook(BookName, ConvertEntityObjectToValuesList(EntityObject), Nothing, EntityObject.Id, ConnectionString) Else Throw New Exception("EntityObject catnnt be null.")
      Catch ex As Exception
        Dim strError As String = String.Format("Error updating: {0}", ex.Message)
        Console.WriteLine(strError)
        Throw New Exception(strError)
      End Try
    End Function

    ''' <summary>
    ''' The list covers every mapped column except Id, in a fixed order. The column names must stay
    ''' in step with the reads in ConvertDataRowToEntityObject.
    ''' </summary>
    Private Function ConvertEntityObjectToValuesList(ByVal EntityObject As CLS_eLayoutFieldValidation_Info) As List(Of CLS_FieldValues)
      Try
        Dim FieldValues As New List(Of CLS_FieldValues)
        With EntityObject
          FieldValues.Add(New CLS_FieldValues("eLayoutFieldConfigId", .eLayoutFieldConfigId, ModEnums.FieldType.Numero))
          ' The Double LevelRisk is tagged Numero, the same type tag used for the integer columns.
          FieldValues.Add(New CLS_FieldValues("LevelRisk", .LevelRisk, ModEnums.FieldType.Numero))
          FieldValues.Add(New CLS_FieldValues("MessageAlert", .MessageAlert, ModEnums.FieldType.Texto))
          FieldValues.Add(New CLS_FieldValues("ComparatorType", .ComparatorType, ModEnums.FieldType.Numero))
          FieldValues.Add(New CLS_FieldValues("ComparatorValue", .ComparatorValue, ModEnums.FieldType.Texto))
          FieldValues.Add(New CLS_FieldValues("Regex", .Regex, ModEnums.FieldType.Texto))

        End With
        Return FieldValues
      Catch ex As Exception
        Throw New Exception(String.Format("Error converting entity object to list of values: {0}", ex.Message))
      End Try
    End Function
  End Class
End Namespace
