' Reads and writes the single product information row that holds the Welravia version. The public
' GetEntityObject runs SELECT * on the table named by the entity's TABLE_NAME constant, and the
' private overload maps the first row to an entity. Insert and Update build SQL text with the
' version escaped by sqlEscape and return @@ROWCOUNT from SqlHelper.ExecuteScalar. Every query
' uses the ConnectionString property, which the constructor fills from global configuration, so it
' must be assigned before any call if that configuration is absent.
Imports System.Data
Imports System.Data.SqlClient
Imports LORVAVEX.MINETRA.CoreFoundation.Welravia.EntityObjects
Imports LORVAVEX.MINETRA.CoreFoundation.Welravia.EntityObjects.CLS_ProductInfo


Namespace Welravia.DataLayer

    Public Class CLS_ProductInfo

        Public Property ConnectionString As String

        ''' <summary>
        ''' ConnectionString stays Nothing when the global configuration is missing or its Welravia
        ''' connection string is empty, and the caller then has to assign it.
        ''' </summary>
        Public Sub New()
            If LORVAVEX.PROCNASA.GLOBAL.CONFIG Is Nothing = False AndAlso String.IsNullOrEmpty(LORVAVEX.PROCNASA.GLOBAL.CONFIG.WelraviaConnectionString) = False Then
                ConnectionString = LORVAVEX.PROCNASA.GLOBAL.CONFIG.WelraviaConnectionString
            End If
        End Sub

        Public Function GetEntityObject() As EntityObjects.CLS_ProductInfo
            Dim EntityObject As EntityObjects.CLS_ProductInfo = Nothing
            Try
                Dim Table As DataTable = LORVAVEX.PROCNASA.DataAccess.SqlHelper.ExecuteDatatable(String.Format("SELECT * FROM {0}", TABLE_NAME), ConnectionString)
                ' Only the first row is mapped; any further rows are ignored.
                If Table Is Nothing = False AndAlso Table.Rows.Count > 0 Then
                    EntityObject = GetEntityObject(Table.Rows(0))

                Else
                    ' An empty table gives an entity whose WelraviaVersion is an empty string
                    ' rather than Nothing, so callers can compare versions without a null check.
                    EntityObject = New EntityObjects.CLS_ProductInfo() With {.WelraviaVersion = String.Empty}
                End If
            Catch ex As Exception
                ' The error is written to the console and rethrown as a plain Exception carrying
                ' only the message text, so the original exception type and stack trace are not
                ' passed on.
                Dim ErrorString As String = String.Format("ERROR AL OBTENER LA INFORMACION: {0}", ex.Message)
                Console.WriteLine(ErrorString)
                Throw New Exception(ErrorString)
            End Try
            Return EntityObject
        End Function
        Private Function GetEntityObject(Row As DataRow) As EntityObjects.CLS_ProductInfo
            Dim EntityObject As New EntityObjects.CLS_ProductInfo()
            Try
                If Row Is Nothing = False Then
                    With EntityObject
                        ' A DBNull Id leaves the entity's default Id in place.
                        If (IsDBNull(Row(FieldNames.Id)) = False) Then
                            .Id = CLng(Row(FieldNames.Id))
                        End If
                        ' ToString on a DBNull version yields an empty string, and Trim drops
                        ' padding, so ' 2.1 ' becomes '2.1'.
                        .WelraviaVersion = Row(FieldNames.WelraviaVersion).ToString().Trim()
                    End With
                End If


            Catch ex As Exception
                Dim ErrorString As String = String.Format("ERROR AL OBTENER LA INFORMACION: {0}", ex.Message)
                Console.WriteLine(ErrorString)
                Throw New Exception(ErrorString)
            End Try
            Return EntityObject
        End Function
        Public Function Insert(ProductInfo As EntityObjects.CLS_ProductInfo) As Integer
            Try
                If ProductInfo Is Nothing = False Then
                    Dim Params As EntityObjects.CLS_ProductInfo = ProductInfo

                    Dim Query As New System.Text.StringBuilder
                    ' With no column list, the one value is placed by position, so the table's
                    ' insertable columns must come down to this version column; the entity's Id is
                    ' not sent.
                    Query.Append(String.Format("INSERT INTO {0} ", TABLE_NAME))
                    Query.Append(String.Format("VALUES('{0}')", LORVAVEX.PROCNASA.Funciones.sqlEscape(Params.WelraviaVersion)))
                    ' @@ROWCOUNT reports the inserted rows, 1 on success, and the scalar is
                    ' converted implicitly to the Integer return value.
                    Query.Append("; SELECT @@ROWCOUNT")

                    Return LORVAVEX.PROCNASA.DataAccess.SqlHelper.ExecuteScalar(Query.ToString, Me.ConnectionString)

                Else
                    ' This throw is caught below, so a Nothing argument surfaces as 'ERROR AL
                    ' INSERTAR INFORMACION: Invalid Parameter: ProductInfo'.
                    Throw New Exception("Invalid Parameter: ProductInfo")
                End If
            Catch ex As Exception
                Dim ErrorString As String = String.Format("ERROR AL INSERTAR INFORMACION: {0}", ex.Message)
                Console.WriteLine(ErrorString)
                Throw New Exception(ErrorString)
            End Try
        End Function
        Public Function Update(ProductInfo As EntityObjects.CLS_ProductInfo) As Integer
            Try
                If ProductInfo Is Nothing = False Then
                    Dim Params As EntityObjects.CLS_ProductInfo = ProductInfo

                    Dim Query As New System.Text.StringBuilder
                    Query.Append(String.Format("UPDATE " & TABLE_NAME & " SET {0}='{1}'", FieldNames.WelraviaVersion, LORVAVEX.PROCNASA.Funciones.sqlEscape(Params.WelraviaVersion)))
                    ' Rows are matched by the entity's Id, so the returned @@ROWCOUNT is 0 when no
                    ' row has that Id, for example for an entity built from an empty table whose
                    ' Id was never read.
                    Query.Append(String.Format(" WHERE {0}={1}", FieldNames.Id, Params.Id))
                    Query.Append("; SELECT @@ROWCOUNT")
                    Return LORVAVEX.PROCNASA.DataAccess.SqlHelper.ExecuteScalar(Query.ToString, Me.ConnectionString)
                Else
                    Throw New Exception("Invalid Parameter: ProductInfo")
                End If
            Catch ex As Exception
                Dim ErrorString As String = String.Format("ERROR AL ACTUALIZAR LA INFORMACION DEL WELRAVIA: {0}", ex.Message)
                Console.WriteLine(ErrorString)
                Throw New Exception(ErrorString)

            End Try
        End Function

    End Class

End Namespace
