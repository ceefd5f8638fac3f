' Stand-in for the maker's framework LORVAVEX.PROCNASA (not the real one): the product's hidden strings are not available here.

Public NotInheritable Class ag
    Public Shared Function ec(ByVal N As Integer) As String
        Throw New NotSupportedException(String.Format("hidden string {0} is not available in this stand-in", N))
    End Function
End Class

Public Class LanguageManager05

    Private Shared ReadOnly Instance As New LanguageManager05

    Public Shared Function GetInstance() As LanguageManager05
        Return Instance
    End Function

    Public Function GetItem(ByVal N As Integer) As String
        Throw New NotSupportedException(String.Format("hidden string {0} is not available in this stand-in", N))
    End Function

End Class
