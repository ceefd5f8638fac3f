' Maps a single company-information record between a database table and CLS_CompanyInfo. The table
' name is not fixed: GetEntityObject and GetDocumentNumber resolve it from BookName through
' Functions.GetHeaderTableName, while Insert and Update pass BookName and a column list to
' Functions.InsertinBook and Functions.UpdateinBook. Reads go through ConvertDataRowToCompanyInfo,
' and Insert and Update build matching column lists, so the column-to-property pairing has to stay
' the same in all three places. Each method writes failures to the console before rethrowing.
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.PROCNASA.GLOBAL
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.DefaultBooks

Namespace eBOOK.DataLayer.DefaultBooks
    ''' <summary>
    ''' The class holds no instance state, only the constant below, so any instance behaves the same
    ''' as any other.
    ''' </summary>
    Public Class CLS_CompanyDAO
        ''' <summary>
        ''' Every method passes this key to Functions to find the book's table, so changing it moves
        ''' reads and writes together.
        ''' </summary>
        Public Const BookName As String = "eFact_CompanyInfo"

        ''' <summary>
        ''' Copies one row into a new CLS_CompanyInfo by fixed column names, and returns Nothing
        ''' when row is Nothing. DBNull text columns become empty strings through ToString, and each
        ''' text value is trimmed. If a column is missing from the row, the indexer throws, and the
        ''' Catch below wraps that error.
        ''' </summary>
        Private Function ConvertDataRowToCompanyInfo(ByVal row As DataRow) As CLS_CompanyInfo
            Dim response As CLS_CompanyInfo = Nothing
            Try
                If row IsNot Nothing Then
                    Dim infolist As CLS_CompanyInfo = New CLS_CompanyInfo()
                    With infolist
                        .Calle = row("PATH").ToString().Trim()
                        .CodigoPostal = row("ZIP").ToString().Trim()
                        .Colonia = row("DISTRITO").ToString().Trim()
                        .Correo = row("EMAIL").ToString().Trim()
                        .Estado = row("DEPTO").ToString().Trim()
                        .Fax = row("FAX").ToString().Trim()
                        ' When ID is DBNull, Id keeps the default of a new
                        ' CLS_CompanyInfo.
                        If Not IsDBNull(row("ID")) Then
                            .Id = CInt(row("ID"))
                        End If

                        ' Columns and properties do not line up by name here: MUNICIPIO fills
                        ' Localidad and CIUDAD fills Municipio. Insert and Update write them back
                        ' with the same pairing, so change all three together.
                        .Localidad = row("MUNICIPIO").ToString().Trim()
                        .Municipio = row("CIUDAD").ToString().Trim()
                        .NoExterior = row("NUMEXT").ToString().Trim()
                        .NoInterior = row("NUMINT").ToString().Trim()
                        .NombreComercial = row("KNAME").ToString().Trim()
                        .Pais = row("PAIS").ToString().Trim()
                        .RazonSocial = row("NAME1").ToString().Trim()
                        .Referencia = row("REF").ToString().Trim()
                        .RFC = row("RFC").ToString().Trim()
                        .Telefono1 = row("TELF1").ToString().Trim()
                        .Telefono2 = row("TELFX").ToString().Trim()
                        .Web = row("WEBADD").ToString().Trim()

                    End With
                    response = infolist
                End If
            Catch ex As Exception
                ' Only the message text goes into the new exception; the original exception object
                ' is not attached to it.
                Dim errorText As String = $"Error al convertir el renglón de tipo DataRow a Entidad CLS_CompanyInfo: {ex.Message}"
                Console.WriteLine(errorText)
                Throw New Exception(errorText)
            End Try
            Return response
        End Function

        ''' <summary>
        ''' Returns the row with the lowest ID, because of ORDER BY ID and Rows(0); any further rows
        ''' are ignored. Returns Nothing when the table name cannot be resolved or the table has no
        ''' rows, so callers must check for Nothing before using the result or passing it to Update.
        ''' </summary>
        Public Function GetEntityObject() As CLS_CompanyInfo
            Dim response As CLS_CompanyInfo = Nothing
            Try
                Dim headerName As String = Functions.GetHeaderTableName(CLS_CompanyDAO.BookName)
                If Not String.IsNullOrEmpty(headerName) Then
                    Dim dt As DataTable = SqlHelper.ExecuteDatatable($"SELECT * FROM {headerName} ORDER BY ID", CONFIG.SystemConnectionString)
                    If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
                        response = ConvertDataRowToCompanyInfo(dt.Rows(0))
                    End If
                End If
            Catch ex As Exception
                ' A failure inside ConvertDataRowToCompanyInfo arrives here already prefixed, so
                ' the final message carries both prefixes, for example "Error al obtener ...:
                ' Error al convertir ...: <original message>".
                Dim errorText = "Error al obtener el configurador de Forma Libre en la base de datos: " + ex.Message
                Console.WriteLine(errorText)
                Throw New Exception(errorText)
            End Try
            Return response
        End Function


        ''' <summary>
        ''' Builds a column list from the entity and passes it with BookName to
        ''' Functions.InsertinBook, returning whatever that call returns. ID is not in the list, so
        ''' the object's Id has no part in the insert.
        ''' </summary>
        Public Function Insert(ByVal CompanyInfo As CLS_CompanyInfo) As Integer
            Dim response As Integer
            Try
                If CompanyInfo IsNot Nothing Then
                    Dim fields As List(Of CLS_FieldValues) = New List(Of CLS_FieldValues)
                    With CompanyInfo
                        fields.Add(New CLS_FieldValues("PATH", .Calle, FieldType.Texto))
                        fields.Add(New CLS_FieldValues("DISTRITO", .Colonia, FieldType.Texto))
                        fields.Add(New CLS_FieldValues("FAX", .Fax, FieldType.Texto))
                        fields.Add(New CLS_FieldValues("MUNICIPIO", .Localidad, FieldType.Texto))
                        fields.Add(New CLS_FieldValues("CIUDAD", .Municipio, FieldType.Texto))
                        fields.Add(New CLS_FieldValues("NUMEXT", .NoExterior, FieldType.Texto))
                        fields.Add(New CLS_FieldValues("NUMINT", .NoInterior, FieldType.Texto))
                        fields.Add(New CLS_FieldValues("KNAME", .NombreComercial, FieldType.Texto))
                        fields.Add(New CLS_FieldValues("NAME1", .RazonSocial, FieldType.Texto))
                        fields.Add(New CLS_FieldValues("REF", .Referencia, FieldType.Texto))
                        fields.Add(New CLS_FieldValues("RFC", .RFC, FieldType.Texto))
                        fields.Add(New CLS_FieldValues("TELF1", .Telefono1, FieldType.Texto))
                        fields.Add(New CLS_FieldValues("TELFX", .Telefono2, FieldType.Texto))
                        ' ZIP is the only column sent as FieldType.Numero; every other column
                        ' here, and in Update, is FieldType.Texto.
                        fields.Add(New CLS_FieldValues("ZIP", .CodigoPostal, FieldType.Numero))
                        fields.Add(New CLS_FieldValues("DEPTO", .Estado, FieldType.Texto))
                        fields.Add(New CLS_FieldValues("EMAIL", .Correo, FieldType.Texto))
                        fields.Add(New CLS_FieldValues("PAIS", .Pais, FieldType.Texto))
                        fields.Add(New CLS_FieldValues("WEBADD", .Web, FieldType.Texto))
                    End With
                    response = Functions.InsertinBook(CLS_CompanyDAO.BookName, fields, Nothing)

                Else
                    ' This exception is thrown inside the Try, so the Catch below wraps it, and
                    ' the caller sees "Error al insertar ...: No se proporcionó un objeto ...".
                    Throw New Exception("No se proporcionó un objeto para la inserción de datos.")
                End If
            Catch ex As Exception
                Dim errorText = "Error al insertar el configurador de Forma Libre en la base de datos: " + ex.Message
                Console.WriteLine(errorText)
                Throw New Exception(errorText)
            End Try
            Return response
        End Function

        ''' <summary>
        ''' Builds the same columns as Insert, in the same order and with the same types, and passes
        ''' them to Functions.UpdateinBook along with the entity's Id. A Nothing argument ends up
        ''' wrapped in the update error message, just as in Insert.
        ''' </summary>
        Public Function Update(ByVal CompanyInfo As CLS_CompanyInfo) As Integer
            Dim response As Integer
            Try
                If CompanyInfo IsNot Nothing Then
                    Dim fields As List(Of CLS_FieldValues) = New List(Of CLS_FieldValues)
                    With CompanyInfo
                        fields.Add(New CLS_FieldValues("PATH", .Calle, FieldType.Texto))
                        fields.Add(New CLS_FieldValues("DISTRITO", .Colonia, FieldType.Texto))
                        fields.Add(New CLS_FieldValues("FAX", .Fax, FieldType.Texto))
                        fields.Add(New CLS_FieldValues("MUNICIPIO", .Localidad, FieldType.Texto))
                        fields.Add(New CLS_FieldValues("CIUDAD", .Municipio, FieldType.Texto))
                        fields.Add(New CLS_FieldValues("NUMEXT", .NoExterior, FieldType.Texto))
                        fields.Add(New CLS_FieldValues("NUMINT", .NoInterior, FieldType.Texto))
                        fields.Add(New CLS_FieldValues("KNAME", .NombreComercial, FieldType.Texto))
                        fields.Add(New CLS_FieldValues("NAME1", .RazonSocial, FieldType.Texto))
                        fields.Add(New CLS_FieldValues("REF", .Referencia, FieldType.Texto))
                        fields.Add(New CLS_FieldValues("RFC", .RFC, FieldType.Texto))
                        fields.Add(New CLS_FieldValues("TELF1", .Telefono1, FieldType.Texto))
                        fields.Add(New CLS_FieldValues("TELFX", .Telefono2, FieldType.Texto))
                        fields.Add(New CLS_FieldValues("ZIP", .CodigoPostal, FieldType.Numero))
                        fields.Add(New CLS_FieldValues("DEPTO", .Estado, FieldType.Texto))
                        fields.Add(New CLS_FieldValues("EMAIL", .Correo, FieldType.Texto))
                        fields.Add(New CLS_FieldValues("PAIS", .Pais, FieldType.Texto))
                        fields.Add(New CLS_FieldValues("WEBADD", .Web, FieldType.Texto))
                        ' The record to change is picked by Id. ConvertDataRowToCompanyInfo fills
                        ' Id from ID, so an object to update should come from
                        ' GetEntityObject or carry the same value.
                        response = Functions.UpdateinBook(CLS_CompanyDAO.BookName, fields, Nothing, .Id)
                    End With

                Else
                    Throw New Exception("No se proporcionó un objeto para la actualización de datos.")
                End If
            Catch ex As Exception
                Dim errorText = "Error al actualizar el configurador de Forma Libre en la base de datos: " + ex.Message
                Console.WriteLine(errorText)
                Throw New Exception(errorText)
            End Try

            Return response
        End Function

        ''' <summary>
        ''' Reads KEY_FIELD from the resolved table and converts it with CInt. If the scalar comes
        ''' back as Nothing, CInt gives 0; a DBNull or non-numeric value makes CInt throw.
        ''' </summary>
        Public Function GetDocumentNumber() As Integer
            Dim response As Integer
            Try
                Dim HeaderName As String = Functions.GetHeaderTableName(CLS_CompanyDAO.BookName)

                If Not String.IsNullOrEmpty(HeaderName) Then
                    ' The query has no WHERE or ORDER BY clause, so when the table holds more than
                    ' one row, which row supplies KEY_FIELD is not fixed.
                    response = CInt(SqlHelper.ExecuteScalar($"SELECT KEY_FIELD FROM {HeaderName}", CONFIG.SystemConnectionString))
                Else
                    ' GetEntityObject returns Nothing when the table name is missing, but here a
                    ' missing table name is an error.
                    Throw New Exception($"No se localizó el nombre del libro ({ CLS_CompanyDAO.BookName }) en las tablas de diccionario.")
                End If
            Catch ex As Exception
                Console.WriteLine("Ocurrio un error al tratar de obtener la Numeración para la información de Configurador: " + ex.Message)
                ' Unlike the other methods, this one rethrows the caught exception unchanged, so
                ' its message gets no prefix and only the console line adds context.
                Throw ex
            End Try
            Return response
        End Function

    End Class
End Namespace
