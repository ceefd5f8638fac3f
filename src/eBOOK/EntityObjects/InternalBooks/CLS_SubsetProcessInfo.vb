Namespace eBook.EntityObjects.InternalBooks

    ''' <summary>
    ''' A process of a subset, a detail row of SubSet_Sist.
    ''' </summary>
    Public Class CLS_SubsetProcessInfo

        ''' <summary>
        ''' Columns of the detail table.
        ''' </summary>
        Public NotInheritable Class Columnas
            Public Const ProcessName As String = "Nom_Proceso"
            Public Const FullPath As String = "Ruta_Proceso"
            Public Const Parameters As String = "Par_Proceso"
            Public Const UpdateAfterExecution As String = "Act_Despues"
            Public Const Visible As String = "Visible"
        End Class

        Public Property ProcessName As String = String.Empty
        Public Property FullPath As String = String.Empty
        Public Property Parameters As String = String.Empty
        Public Property UpdateAfterExecution As Boolean
        Public Property Visible As Boolean

    End Class

End Namespace
