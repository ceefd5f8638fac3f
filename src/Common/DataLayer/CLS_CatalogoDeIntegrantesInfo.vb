Namespace Common.DataLayer

    ''' <summary>
    ''' The catalogue of the members who sign in a cycle: its table and column names.
    ''' </summary>
    Public Class CLS_CatalogoDeIntegrantesInfo

        Public Const TableName As String = "iCatalogoDeIntegrantes"
        Public Const ClaveFieldName As String = "Clave"
        Public Const NombreFieldName As String = "Nombre"

    End Class

End Namespace
