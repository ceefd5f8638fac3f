Imports LORVAVEX.PROCNASA.[GLOBAL]

Namespace eBOOK.DataLayer.DefaultBooks
''' <summary>
''' Clase para acceder a los bancos
''' </summary>
Public Class CLS_BankDAL

    ''' <summary>
    ''' Book name used to look up the bank book.
    ''' </summary>
    Public Const BookName As String = "eBank"


    ''' <summary>
    ''' ConnectionString stays Nothing unless CONFIG exists and holds a non-empty system connection
    ''' string.
    ''' </summary>
    Public Sub New()
        If Not CONFIG Is Nothing AndAlso Not String.IsNullOrEmpty(CONFIG.SystemConnectionString) Then
            ConnectionString = CONFIG.SystemConnectionString
        End If
    End Sub

    Public Property ConnectionString() As String
End Class
End Namespace
