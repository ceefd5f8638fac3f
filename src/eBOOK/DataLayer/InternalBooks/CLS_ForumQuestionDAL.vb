Imports System.Data.SqlClient
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.InternalBooks
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer
Imports LORVAVEX.PROCNASA
Imports LORVAVEX.PROCNASA.DataAccess

Namespace eBook.DataLayer.InternalBooks

    Public Class CLS_ForumQuestionDAL

#Region " Declaraciones "

        Public Const BookName As String = "iQuestions"

#End Region

#Region " Constructor "

        ''' <summary>
        ''' Llena el objeto ConnectionString utilizando la cadena de conexión de la configuración global
        ''' </summary>
        Sub New()
            ' When CONFIG is missing or has no connection string, ConnectionString stays Nothing
            ' and must be set before GetSimpleHelpTable is called.
            If Not [GLOBAL].CONFIG Is Nothing AndAlso Not String.IsNullOrEmpty([GLOBAL].CONFIG.SystemConnectionString) Then
                _strConnectionString = [GLOBAL].CONFIG.SystemConnectionString
            End If
        End Sub
#End Region

#Region " Propiedades "

        ''' <summary>
        ''' Representa la cadena de conexión desde donde se consultan los datos
        ''' </summary>
        Private _strConnectionString As String
        Public Property ConnectionString() As String
            Get
                Return _strConnectionString
            End Get
            Set(ByVal Value As String)
                _strConnectionString = Value
            End Set
        End Property

#End Region

#Region " Métodos "

        '''Retorna una tabla parcial para desplegar en ayudas emergentes
        '''Datatable con Columnas ID y Value
        Public Function GetSimpleHelpTable() As DataTable
            ' The lookup helper gets this instance's connection string, so the header table name
            ' is read from the same database the help query runs against. The name is resolved
            ' again on every call.
            Dim _mastertable As New CLS_MAESTRA With {.ConnectionString = ConnectionString}

            Dim tableName As String = _mastertable.GetHeaderTableName("iQuestions")

            Return SqlHelper.ExecuteDatatable(String.Format(My.Resources.GetSimpleHelp, tableName), Me.ConnectionString)
        End Function

#End Region

    End Class

End Namespace
