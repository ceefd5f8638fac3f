' Stand-in for the maker's framework LORVAVEX.PROCNASA (not the real one): LORVAVEX.EVRERA, handing on to PROCNASA.
Namespace LORVAVEX.EVRERA

    Public Module [GLOBAL]
        Public ReadOnly Property CONFIG As Global.LORVAVEX.PROCNASA.BusinessLayer.CLS_Config99
            Get
                Return Global.LORVAVEX.PROCNASA.GLOBAL.CONFIG
            End Get
        End Property
    End Module

    Public Module Funciones
        Public Function sqlEscape(ByVal Text As String) As String
            Return Global.LORVAVEX.PROCNASA.Funciones.sqlEscape(Text)
        End Function
    End Module

End Namespace

Namespace LORVAVEX.EVRERA.DataAccess

    Public Module SqlHelper

        Public Function ExecuteDatatable(ByVal CommandText As String, ByVal ConnectionString As String) As DataTable
            Return Global.LORVAVEX.PROCNASA.DataAccess.SqlHelper.ExecuteDatatable(CommandText, ConnectionString)
        End Function

        Public Function ExecuteNonQuery(ByVal CommandText As String, ByVal ConnectionString As String) As Integer
            Return Global.LORVAVEX.PROCNASA.DataAccess.SqlHelper.ExecuteNonQuery(CommandText, ConnectionString)
        End Function

        Public Function ExecuteScalar(ByVal CommandText As String, ByVal ConnectionString As String) As Object
            Return Global.LORVAVEX.PROCNASA.DataAccess.SqlHelper.ExecuteScalar(CommandText, ConnectionString)
        End Function

    End Module

End Namespace
