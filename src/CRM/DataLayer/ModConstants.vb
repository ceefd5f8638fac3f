Namespace CRM.DataLayer
    ''' <summary>Pieces of the CRM books' searches: the query, its conditions and the condition every search adds (records without errors).</summary>
    Public Module ModConstants
        Public Const ConstSqlSelect As String = "SELECT * FROM {0} WHERE {1}"
        Public Const ConstCampoIgual As String = "{0} = '{1}'"
        Public Const ConstCampoIgualNumero As String = "{0} = {1}"
        Public Const ConstSiguienteElemento As String = " AND "
        Public Const CondDefault As String = "HEADER_ERROR = 0"
    End Module
End Namespace
