' Stand-in for the maker's framework LORVAVEX.PROCNASA (not the real one): text helpers and the book functions.
Namespace LORVAVEX.PROCNASA

    Public Module Funciones

        ' Doubles single quotes; the caller writes the surrounding quotes.
        Public Function sqlEscape(ByVal Text As String) As String
            Return If(Text, String.Empty).Replace("'", "''")
        End Function

        ' A plain reversible encoding (Base64 of UTF-8) of a stored password.
        Public Function Codifica_(ByVal Text As String) As String
            Return Convert.ToBase64String(Encoding.UTF8.GetBytes(If(Text, String.Empty)))
        End Function

        Public Function Decodifica_(ByVal Text As String) As String
            Return Encoding.UTF8.GetString(Convert.FromBase64String(Text))
        End Function

    End Module

    ' These belong to the library's own book functions (eBOOK.DataLayer.Functions), which this assembly cannot reach.
    Public NotInheritable Class Functions

        Public Shared Function GetHeaderTableName(ByVal Book As Services.ModuleBasics.CLS_Constantes.BooksNames, ByVal ConnectionString As String) As String
            Throw New NotImplementedException("PROCNASA.Functions.GetHeaderTableName: call the library's eBOOK.DataLayer.Functions")
        End Function

        Public Shared Function InsertinBook(ByVal BookName As String, ByVal Fields As Object, ByVal DetailFields As Object, ByVal ConnectionString As String) As Integer
            Throw New NotImplementedException("PROCNASA.Functions.InsertinBook: call the library's eBOOK.DataLayer.Functions")
        End Function

        Public Shared Function UpdateinBook(ByVal BookName As String, ByVal Fields As Object, ByVal DetailFields As Object, ByVal Id As Long, ByVal ConnectionString As String) As Integer
            Throw New NotImplementedException("PROCNASA.Functions.UpdateinBook: call the library's eBOOK.DataLayer.Functions")
        End Function

    End Class

End Namespace
