' Maps rows of the CRM_RelHotel book, which links a company to a hotel, to
' CLS_HotelCompanyRelationInfo objects and writes those objects back through the eBOOK layer's
' book functions. Insert and Update turn the object's properties into a list of CLS_FieldValues
' and pass it to InsertinBook or UpdateinBook. FindBy builds a filter from the properties that
' differ from a freshly constructed object, runs a SELECT on the book's header table and converts
' each row with GetEntityObject. Every method catches any exception, writes a message prefixed
' with the class and method name to the console and throws a new exception carrying that message.
Imports System.Text
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.CRM.EntityObjects
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer

Namespace CRM.DataLayer

    Public Class CLS_HotelCompanyRelationDAL

#Region "Campos de la tabla"

        ''' <summary>
        ''' Nombre del libro de la tabla CRM_RelHotel
        ''' </summary>
        Public Const BookName As String = "CRM_RelHotel"


        ''' <summary>
        ''' Nombre del campo que contiene la Id de la empresa
        ''' </summary>
        Public Const CompanyIdField As String = "IdEmpresa"

        ''' <summary>
        ''' Nombre del campo que contien la eBook Id del hotel
        ''' </summary>
        Public Const HotelIdField As String = "IdHotel"

        ''' <summary>
        ''' Nombre del campo que contien la clave de la empresa
        ''' </summary>
        Public Const CompanyCodeField As String = "ClaveHotel"

#End Region

#Region "Métodos de la clase"

        ''' <summary>
        ''' Returns Nothing when Row is Nothing. CompanyCode goes through ToString, so a DBNull
        ''' becomes an empty string. The two ids and Id are assigned only when the column is not
        ''' DBNull, so a null column keeps whatever value the new object's constructor gave it. The
        ''' row must contain all three field columns and the frozen field column, or the indexer
        ''' throws and the error is rewrapped below.
        ''' </summary>
        Public Shared Function GetEntityObject(ByVal Row As System.Data.DataRow) As CLS_HotelCompanyRelationInfo
            Dim Relation As CLS_HotelCompanyRelationInfo = Nothing
            Try
                If Row IsNot Nothing Then
                    Relation = New CLS_HotelCompanyRelationInfo
                    With Relation
                        .CompanyCode = Row(CompanyCodeField).ToString.Trim 'Clave de la empresa
                        If Not IsDBNull(Row(CompanyIdField)) Then
                            .CompanyId = Row(CompanyIdField) 'Numero identificador de la empresa
                        End If
                        If Not IsDBNull(Row(HotelIdField)) Then
                            .HotelId = Row(HotelIdField) 'Numero identificador del hotel
                        End If
                        ' The column named by eBOOK.DataLayer.Functions.GetFrozenFieldName supplies Id.
                        If Not IsDBNull(Row(eBOOK.DataLayer.Functions.GetFrozenFieldName)) Then
                            .Id = Row(eBOOK.DataLayer.Functions.GetFrozenFieldName)
                        End If
                    End With
                End If
            Catch ex As Exception
                Dim ErrDesc As String = String.Format("CLS_HotelCompanyRelationDAL.GetEntityObject -> {0}", ex.Message)
                Console.WriteLine(ErrDesc)
                Throw New Exception(ErrDesc)
            End Try
            Return Relation
        End Function


        ''' <summary>
        ''' Sends the code as a Clave field and both ids as Numero fields. Id is not sent, and the
        ''' integer from InsertinBook is returned unchanged.
        ''' </summary>
        Public Shared Function Insert(ByVal Relation As CLS_HotelCompanyRelationInfo) As Integer
            Try
                If Relation IsNot Nothing Then
                    Dim FieldList As New List(Of CLS_FieldValues)
                    With Relation
                        FieldList.Add(New CLS_FieldValues(CompanyCodeField, .CompanyCode, ModEnums.FieldType.Clave))
                        FieldList.Add(New CLS_FieldValues(CompanyIdField, .CompanyId, ModEnums.FieldType.Numero))
                        FieldList.Add(New CLS_FieldValues(HotelIdField, .HotelId, ModEnums.FieldType.Numero))
                    End With
                    Return eBOOK.DataLayer.Functions.InsertinBook(BookName, FieldList)
                Else
                    ' This is thrown inside the Try, so the catch below wraps it again and the
                    ' final message carries the method prefix twice.
                    Throw New Exception("CLS_HotelCompanyRelationDAL.Insert -> El objeto donde se guardara la información es nulo.")
                End If
            Catch ex As Exception
                Dim ErrDesc As String = String.Format("CLS_HotelCompanyRelationDAL.Insert -> {0}", ex.Message)
                Console.WriteLine(ErrDesc)
                Throw New Exception(ErrDesc)
            End Try
        End Function

        ''' <summary>
        ''' An Id of zero is rejected the same way as a Nothing object, so the object must carry the
        ''' frozen-field Id that GetEntityObject reads. That Id is sent first in the field list and
        ''' is also passed as the record key argument of UpdateinBook.
        ''' </summary>
        Public Shared Function Update(ByVal Relation As CLS_HotelCompanyRelationInfo) As Integer
            Try
                If Relation IsNot Nothing AndAlso Relation.Id <> 0 Then
                    Dim FieldList As New List(Of CLS_FieldValues)
                    With Relation
                        FieldList.Add(New CLS_FieldValues(eBOOK.DataLayer.Functions.GetFrozenFieldName, .Id, ModEnums.FieldType.Numero))
                        FieldList.Add(New CLS_FieldValues(CompanyCodeField, .CompanyCode, ModEnums.FieldType.Clave))
                        FieldList.Add(New CLS_FieldValues(CompanyIdField, .CompanyId, ModEnums.FieldType.Numero))
                        FieldList.Add(New CLS_FieldValues(HotelIdField, .HotelId, ModEnums.FieldType.Numero))
                    End With
                    Return eBOOK.DataLayer.Functions.UpdateinBook(BookName, FieldList, , Relation.Id)
                Else
                    Throw New Exception("CLS_HotelCompanyRelationDAL.Insert -> El objeto donde se guardara la información es nulo.")
                End If
            Catch ex As Exception
                Dim ErrDesc As String = String.Format("CLS_HotelCompanyRelationDAL.Update -> {0}", ex.Message)
                Console.WriteLine(ErrDesc)
                Throw New Exception(ErrDesc)
            End Try
        End Function

        ''' <summary>
        ''' Works as query-by-example. A property becomes an equality condition only when it differs
        ''' from the value on a new object, so a property left at its default, or set to that
        ''' default on purpose, does not filter. For example, CompanyId 5 and HotelId 12 with
        ''' everything else at its default give the IdEmpresa condition, ConstSiguienteElemento, the
        ''' IdHotel condition, ConstSiguienteElemento and then CondDefault. Returns Nothing, not an
        ''' empty list, when no row matches.
        ''' </summary>
        Public Shared Function FindBy(ByVal Relation As CLS_HotelCompanyRelationInfo) As List(Of CLS_HotelCompanyRelationInfo)
            Dim RetList As List(Of CLS_HotelCompanyRelationInfo) = Nothing
            Try
                If Relation IsNot Nothing Then
                    Dim SearchObj As CLS_HotelCompanyRelationInfo = Nothing
                    Dim WhereStr As StringBuilder = Nothing
                    SearchObj = New CLS_HotelCompanyRelationInfo
                    WhereStr = New StringBuilder()
                    'Preparacion del filtro
                    With Relation

                        If .CompanyCode <> SearchObj.CompanyCode Then
                            ' The separator is added only once a condition already exists, so it
                            ' sits between conditions and never before the first one.
                            If Not String.IsNullOrEmpty(WhereStr.ToString.Trim) Then WhereStr.Append(ConstSiguienteElemento)
                            ' The text value is passed through sqlEscape before it is formatted
                            ' in; the numeric values below are formatted directly.
                            WhereStr.Append(String.Format(ConstCampoIgual, CompanyCodeField, PROCNASA.Funciones.sqlEscape(.CompanyCode)))
                        End If

                        If .CompanyId <> SearchObj.CompanyId Then
                            If Not String.IsNullOrEmpty(WhereStr.ToString.Trim) Then WhereStr.Append(ConstSiguienteElemento)
                            WhereStr.Append(String.Format(ConstCampoIgualNumero, CompanyIdField, .CompanyId))
                        End If

                        If .HotelId <> SearchObj.HotelId Then
                            If Not String.IsNullOrEmpty(WhereStr.ToString.Trim) Then WhereStr.Append(ConstSiguienteElemento)
                            WhereStr.Append(String.Format(ConstCampoIgualNumero, HotelIdField, .HotelId))
                        End If

                        If .Id <> SearchObj.Id Then
                            If Not String.IsNullOrEmpty(WhereStr.ToString.Trim) Then WhereStr.Append(ConstSiguienteElemento)
                            WhereStr.Append(String.Format(ConstCampoIgual, eBOOK.DataLayer.Functions.GetFrozenFieldName, .Id))
                        End If

                    End With
                    ' CondDefault is always appended, so the filter is never empty even when no
                    ' property was set. A separator comes before it only if earlier conditions
                    ' were written.
                    If Not String.IsNullOrEmpty(WhereStr.ToString) Then WhereStr.Append(ConstSiguienteElemento)
                    WhereStr.Append(CondDefault)
                    'Ejecucion de la consulta
                    Dim dt As Data.DataTable = DataAccess.SQL.SQLDisconectedSchema.ExecuteDatatable(String.Format(ConstSqlSelect, eBOOK.DataLayer.Functions.GetHeaderTableName(BookName), WhereStr.ToString), PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
                    If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
                        RetList = New List(Of CLS_HotelCompanyRelationInfo)
                        For Each Row As System.Data.DataRow In dt.Rows
                            ' Each row is mapped with GetEntityObject, so its DBNull handling
                            ' applies to every result.
                            RetList.Add(GetEntityObject(Row))
                        Next
                    End If
                Else
                    Throw New Exception("CLS_HotelCompanyRelationDAL.FindBy -> El objeto que se utilizara para la búsqueda está nulo.")
                End If
            Catch ex As Exception
                Dim ErrDesc As String = String.Format("CLS_HotelCompanyRelationDAL.FindBy -> {0}", ex.Message)
                Console.WriteLine(ErrDesc)
                Throw New Exception(ErrDesc)
            End Try
            Return RetList
        End Function

#End Region

    End Class

End Namespace
