' Reads and writes the company record (RFC, business name, fiscal address and phone) kept in a
' book built from the Sys_CompaniaTemplate template. Each read first looks up the physical table
' name through CLS_MAESTRA, then formats a resource SQL string with that name. GetCompaniaInfo
' maps the first returned row onto a CLS_CompaniaInfo. Insert and Update turn the same object back
' into a list of column/value pairs that is handed to Functions. The column list appears three
' times, in GetCompaniaInfo, Insert and Update, so a new field has to be added to all three in
' step.
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.DataLayer.eBookDefaultsBooksNames
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer
Imports System.Data.SqlClient
Imports LORVAVEX.PROCNASA.DataAccess.SqlHelper
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.DataLayer.ModEnums
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.DefaultBooks
Namespace eBook.DataLayer.DefaultBooks
Public Class CLS_CompaniaDAO
    Inherits CLS_BaseDataObject


    Public Const m_BookNamePrefix As String = "eFact_CompanyInfo"

    Public Function GetCompaniaInfo() As CLS_CompaniaInfo
        ' Stays Nothing when the query returns no table or no rows, so callers must check for
        ' Nothing before use.
        Dim Res As CLS_CompaniaInfo = Nothing
        Dim dt As DataTable
        Dim dr As DataRow
        Try
            dt = GetCompaniaInfoAsTable()
            If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
                dr = dt.Rows.Item(0)
                Res = New CLS_CompaniaInfo
                ' CInt throws on a DBNull id, which lands in the Catch below. The other columns
                ' use ToString, which turns DBNull into an empty string.
                Res.Id = CInt(dr(Sys_TemplateRowID()))
                Res.Rfc = dr(Sys_TemplateRfc_Emisor).ToString()
                Res.RazonSocial = dr(Sys_TemplateNombre_Emisor).ToString()

                ' These assignments assume a new CLS_CompaniaInfo already holds a DomicilioFical
                ' object to fill.
                Res.DomicilioFical.Calle = dr(Sys_TemplateEmisorCalle).ToString()
                Res.DomicilioFical.noExterior = dr(Sys_TemplateEmisorNoExterior).ToString()
                Res.DomicilioFical.noInterior = dr(Sys_TemplateEmisorNoInterior).ToString()
                Res.DomicilioFical.Colonia = dr(Sys_TemplateEmisorColonia).ToString()
                Res.DomicilioFical.Localidad = dr(Sys_TemplateEmisorLocalidad).ToString()
                Res.DomicilioFical.Municipio = dr(Sys_TemplateEmisorMunicipio).ToString()
                Res.DomicilioFical.Estado = dr(Sys_TemplateEmisorEstado).ToString()
                Res.DomicilioFical.Pais = dr(Sys_TemplateEmisorPais).ToString()
                Res.DomicilioFical.CodigoPostal = dr(Sys_TemplateEmisorCodigoPostal).ToString()
                Res.DomicilioFical.Referencia = dr(Sys_TemplateEmisorReferencia).ToString()

                Res.Telefono = dr(Sys_TemplateEmisorTelefono).ToString()
            End If
            Return Res
        Catch ex As Exception
            ' Every failure is rethrown with its message placed into the resource format string,
            ' including a missing column or a bad id.
            Throw New Exception(String.Format(My.Resources.Resources.MinetraPiolaDataErrorOnGet, ex.Message))
        End Try
    End Function

    Public Function GetCompaniaInfoAsTable() As DataTable
        Dim Res As DataTable
        Try
            ' The table name is resolved at run time from the template name, using a CLS_MAESTRA
            ' set to this object's connection string.
            Dim mMaestraDAO As New CLS_MAESTRA _
                 With {.ConnectionString = ConnectionString}
            Dim NombreTabla As String = mMaestraDAO.GetHeaderTableName(Sys_CompaniaTemplate)
            Res = PROCNASA.DataAccess.SqlHelper.ExecuteDatatable(String.Format(My.Resources.Resources.MinetraPiolaDataGetInfoCompania, NombreTabla), ConnectionString)
        Catch ex As Exception
            Throw ex
        End Try
        Return Res
    End Function

    Public Function GetCompaniaTableSchema() As DataTable
        ' Passes the template name itself, not the resolved table name that the queries use.
        Return Functions.getTableSchema(Sys_CompaniaTemplate)
    End Function


    Public Function GetDocumentNumber() As Integer
        Dim Res As Integer
        Dim mMaestraDAO As New CLS_MAESTRA _
            With {.ConnectionString = ConnectionString}
        Dim NombreTabla As String = mMaestraDAO.GetHeaderTableName(Sys_CompaniaTemplate)
        Dim tmp As Object = PROCNASA.DataAccess.SqlHelper.ExecuteScalar(String.Format(My.Resources.Resources.MinetraPiolaDataGetDocumentNumber, NombreTabla), ConnectionString)
        ' Anything that is not a positive number yields 0. Nothing or DBNull fails IsNumeric, and
        ' a scalar of -3 fails the > 0 test, while 12 comes back as 12. With no Try block here,
        ' query errors reach the caller unwrapped.
        If tmp IsNot Nothing AndAlso IsNumeric(tmp) AndAlso CInt(tmp) > 0 Then
            Res = CInt(tmp)
        End If
        Return Res
    End Function

    Public Function Insert(ByVal CompaniaInfo As CLS_CompaniaInfo) As Integer
        Dim Res As Integer
        Try
            ' Every value is sent as FieldType.Texto, including postal code and phone. The Id is
            ' not part of the list.
            Dim tmpList As New List(Of CLS_FieldValues)
            With CompaniaInfo
                tmpList.Add(New CLS_FieldValues(Sys_TemplateRfc_Emisor, .Rfc, FieldType.Texto))
                tmpList.Add(New CLS_FieldValues(Sys_TemplateNombre_Emisor, .RazonSocial, FieldType.Texto))

                tmpList.Add(New CLS_FieldValues(Sys_TemplateEmisorCalle, .DomicilioFical.Calle, FieldType.Texto))
                tmpList.Add(New CLS_FieldValues(Sys_TemplateEmisorNoExterior, .DomicilioFical.noExterior, FieldType.Texto))
                tmpList.Add(New CLS_FieldValues(Sys_TemplateEmisorNoInterior, .DomicilioFical.noInterior, FieldType.Texto))
                tmpList.Add(New CLS_FieldValues(Sys_TemplateEmisorColonia, .DomicilioFical.Colonia, FieldType.Texto))
                tmpList.Add(New CLS_FieldValues(Sys_TemplateEmisorLocalidad, .DomicilioFical.Localidad, FieldType.Texto))
                tmpList.Add(New CLS_FieldValues(Sys_TemplateEmisorMunicipio, .DomicilioFical.Municipio, FieldType.Texto))
                tmpList.Add(New CLS_FieldValues(Sys_TemplateEmisorEstado, .DomicilioFical.Estado, FieldType.Texto))
                tmpList.Add(New CLS_FieldValues(Sys_TemplateEmisorPais, .DomicilioFical.Pais, FieldType.Texto))
                tmpList.Add(New CLS_FieldValues(Sys_TemplateEmisorCodigoPostal, .DomicilioFical.CodigoPostal, FieldType.Texto))
                tmpList.Add(New CLS_FieldValues(Sys_TemplateEmisorReferencia, .DomicilioFical.Referencia, FieldType.Texto))

                tmpList.Add(New CLS_FieldValues(Sys_TemplateEmisorTelefono, .Telefono, FieldType.Texto))
            End With
            ' Nothing goes in as the third argument, and the integer from InsertinBook is returned
            ' unchanged.
            Res = Functions.InsertinBook(Sys_CompaniaTemplate, tmpList, Nothing)
        Catch ex As Exception
            Throw ex
        End Try
        Return Res
    End Function

    Public Function Update(ByVal CompaniaInfo As CLS_CompaniaInfo) As Integer
        Dim Res As Integer
        Try
            Dim tmpList As New List(Of CLS_FieldValues)
            With CompaniaInfo
                tmpList.Add(New CLS_FieldValues(Sys_TemplateRfc_Emisor, .Rfc, FieldType.Texto))
                tmpList.Add(New CLS_FieldValues(Sys_TemplateNombre_Emisor, .RazonSocial, FieldType.Texto))

                tmpList.Add(New CLS_FieldValues(Sys_TemplateEmisorCalle, .DomicilioFical.Calle, FieldType.Texto))
                tmpList.Add(New CLS_FieldValues(Sys_TemplateEmisorNoExterior, .DomicilioFical.noExterior, FieldType.Texto))
                tmpList.Add(New CLS_FieldValues(Sys_TemplateEmisorNoInterior, .DomicilioFical.noInterior, FieldType.Texto))
                tmpList.Add(New CLS_FieldValues(Sys_TemplateEmisorColonia, .DomicilioFical.Colonia, FieldType.Texto))
                tmpList.Add(New CLS_FieldValues(Sys_TemplateEmisorLocalidad, .DomicilioFical.Localidad, FieldType.Texto))
                tmpList.Add(New CLS_FieldValues(Sys_TemplateEmisorMunicipio, .DomicilioFical.Municipio, FieldType.Texto))
                tmpList.Add(New CLS_FieldValues(Sys_TemplateEmisorEstado, .DomicilioFical.Estado, FieldType.Texto))
                tmpList.Add(New CLS_FieldValues(Sys_TemplateEmisorPais, .DomicilioFical.Pais, FieldType.Texto))
                tmpList.Add(New CLS_FieldValues(Sys_TemplateEmisorCodigoPostal, .DomicilioFical.CodigoPostal, FieldType.Texto))
                tmpList.Add(New CLS_FieldValues(Sys_TemplateEmisorReferencia, .DomicilioFical.Referencia, FieldType.Texto))

                tmpList.Add(New CLS_FieldValues(Sys_TemplateEmisorTelefono, .Telefono, FieldType.Texto))
            End With
            ' Uses the same field list as Insert, with CompaniaInfo.Id passed as the last argument
            ' to UpdateinBook.
            Res = Functions.UpdateinBook(Sys_CompaniaTemplate, tmpList, Nothing, CompaniaInfo.Id)
        Catch ex As Exception
            Throw ex
        End Try
        Return Res
    End Function

End Class
End Namespace
