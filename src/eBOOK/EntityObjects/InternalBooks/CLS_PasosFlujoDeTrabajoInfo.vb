Namespace eBook.EntityObjects.InternalBooks

    ''' <summary>
    ''' A step of the workflow of a signing cycle (internal book iPasosFlujoDeTrabajo), with the
    ''' names of its columns.
    ''' </summary>
    Public Class CLS_PasosFlujoDeTrabajoInfo

        ''' <summary>
        ''' Each constant is the column name of the property with the same name below, so code that
        ''' reads a DataRow through these constants fills the matching property. Renaming a property
        ''' does not rename its column, so the two must be changed together.
        ''' </summary>
        Public Const IdFieldName As String = "Id"
        Public Const IdCicloFieldName As String = "IdCiclo"
        Public Const ClavePasoFieldName As String = "ClavePaso"
        Public Const NombreFieldName As String = "Nombre"
        Public Const DescripcionFieldName As String = "Descripcion"
        Public Const OrdenDelPasoFieldName As String = "OrdenDelPaso"
        Public Const PermiteImportarDoctoFieldName As String = "PermiteImportarDocto"
        Public Const DigitalizaParaFirmarFieldName As String = "DigitalizaParaFirmar"
        Public Const ReglasPasoFieldName As String = "ReglasPaso"

        Public Property Id As Integer
        Public Property IdCiclo As Integer
        Public Property ClavePaso As String = String.Empty
        Public Property Nombre As String = String.Empty
        Public Property Descripcion As String = String.Empty
        ''' <summary>
        ''' OrdenDelPaso is a plain Integer that starts at 0. Nothing in this class keeps it unique
        ''' within a cycle or makes it start at a particular number.
        ''' </summary>
        Public Property OrdenDelPaso As Integer
        Public Property PermiteImportarDocto As Boolean
        Public Property DigitalizaParaFirmar As Boolean
        Public Property ReglasPaso As String = String.Empty

    End Class

End Namespace
