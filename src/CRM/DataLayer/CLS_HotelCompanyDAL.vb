' Returns, as a raw DataTable, the companies linked to one hotel by querying two eBOOK header
' tables whose book ids come from the general configuration. The query is built from ag.ec
' templates with Append, which adds no separator between fragments, so any spacing must come from
' the templates themselves.
Imports LORVAVEX.PROCNASA
Imports LORVAVEX.MINETRA.CoreFoundation.CRM.EntityObjects
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.DataAccess.SQL
Imports LORVAVEX.PROCNASA.GLOBAL
Imports System.Text

Namespace CRM.DataLayer
    Public Class CLS_HotelCompanyDAL

        ''' <summary>
        ''' HotelId must be positive. Zero or a negative value throws, and the Catch wraps that
        ''' exception like any other failure.
        ''' </summary>
        Public Shared Function GetLocalHotelCompanies(HotelId As Integer) As DataTable
            Dim Result As DataTable = Nothing
            Try
                If HotelId > 0 Then
                    ' The configuration is read on every call. Tab_EstBookId and Tabcia73BookId
                    ' select the two books whose header table names feed the query.
                    Dim GeneralCfg As Front.EntityObjects.CLS_GeneralConfigInfo = Front.DataLayer.CLS_GeneralConfigDAL.GetEntityObject()
                    Dim AddInfoTName As String = eBOOK.DataLayer.Functions.GetHeaderTableName(GeneralCfg.Tab_EstBookId)
                    Dim CompaniesTName As String = eBOOK.DataLayer.Functions.GetHeaderTableName(GeneralCfg.Tabcia73BookId)
                    ' Both table names must resolve; one exception covers either table being
                    ' missing.
                    If Not String.IsNullOrEmpty(AddInfoTName) AndAlso Not String.IsNullOrEmpty(CompaniesTName) Then
                        Dim sQry As New StringBuilder
                        sQry.Append(String.Format(ag.ec(1335821871), ag.ec(1335821934), ag.ec(1335821919), ag.ec(1335821904)))
                        sQry.Append(String.Format(ag.ec(1335821891), ag.ec(1335821977), ag.ec(1335821962), ag.ec(1335822075)))
                        sQry.Append(String.Format(ag.ec(1335821891), ag.ec(1335822060), ag.ec(1335822045), ag.ec(1335822030)))
                        sQry.Append(String.Format(ag.ec(1335822655), ag.ec(1335822730), ag.ec(1335822843), ag.ec(1335822830)))
                        sQry.Append(String.Format(ag.ec(1335822817), CompaniesTName))
                        sQry.Append(String.Format(ag.ec(1335822794), AddInfoTName, ag.ec(1335822349), ag.ec(1335821934)))
                        ' HotelId is formatted into the query text as an integer, together with
                        ' another column key.
                        sQry.Append(String.Format(ag.ec(1335822337), HotelId, ag.ec(1335822549)))
                        sQry.Append(ag.ec(1335822534))
                        Result = SQLDisconectedSchema.ExecuteDatatable(sQry.ToString, SystemConnectionString)
                    Else
                        Throw New Exception(String.Format(ag.ec(1335823143), ag.ec(1335823212)))
                    End If
                Else
                    Throw New Exception(ag.ec(1335823198))
                End If
            Catch ex As Exception
                ' Only the original message is carried into the new exception; its type and stack
                ' trace are not attached.
                Dim ErrMsg As String = String.Format(ag.ec(1335823294), ex.Message)
                Console.WriteLine(ErrMsg)
                Throw New Exception(ErrMsg)
            End Try
            Return Result
        End Function

    End Class
End Namespace
