' Builds a help lookup table for the iForumTopic book. GetSimpleHelpTable asks CLS_MAESTRA, using
' this instance's connection string, for the book's header table, then runs the shared
' GetSimpleHelp query against that table.
Imports System.Data.SqlClient
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.InternalBooks
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer
Imports LORVAVEX.PROCNASA
Imports LORVAVEX.PROCNASA.DataAccess

Namespace eBook.DataLayer.InternalBooks

    Public Class CLS_ForumTopic

#Region " Declaraciones "

        Public Const BookName As String = "iForumTopic"

#End Region

#Region " Constructor "

        ''' <summary>
        ''' Constructor from class
        ''' </summary>
        Sub New()
            If Not [GLOBAL].CONFIG Is Nothing AndAlso Not String.IsNullOrEmpty([GLOBAL].CONFIG.SystemConnectionString) Then
                ' This assigns through the property. Without configuration or with an empty system
                ' connection string, ConnectionString stays Nothing, so callers must set it before
                ' calling GetSimpleHelpTable.
                ConnectionString = [GLOBAL].CONFIG.SystemConnectionString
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

        Public Function GetSimpleHelpTable() As DataTable
            Dim _mastertable As New CLS_MAESTRA With {.ConnectionString = ConnectionString}

            Dim tableName As String = _mastertable.GetHeaderTableName("iForumTopic")

            ' This stops before a query is formatted with a null or empty table name, and throws
            ' the NoBookName message for this book instead.
            If String.IsNullOrEmpty(tableName) Then
                Throw New Exception(String.Format(My.Resources.NoBookName, "iForumTopic"))
            End If

            ' The resolved table name fills the query's first placeholder, and the query runs on
            ' the same connection used for the lookup.
            Return SqlHelper.ExecuteDatatable(String.Format(My.Resources.GetSimpleHelp, tableName), Me.ConnectionString)
        End Function

#End Region

    End Class

End Namespace
