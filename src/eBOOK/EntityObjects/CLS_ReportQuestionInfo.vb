Namespace eBook.EntityObjects

    ''' <summary>
    ''' A prompt (question) of a report, in TRP_REPORTS_QUESTIONS.
    ''' </summary>
    Public Class CLS_ReportQuestionInfo

        Public Property Id As Integer
        ''' <summary>
        ''' Starts at 0 until set, as do HelpId and EnvironmentVariable.
        ''' </summary>
        Public Property ReportId As Integer
        ''' <summary>
        ''' String properties start as String.Empty, never Nothing.
        ''' </summary>
        Public Property FieldName As String = String.Empty
        Public Property FilterName As String = String.Empty
        Public Property FilterPrompt As String = String.Empty
        Public Property FieldType As String = String.Empty
        Public Property FieldTable As String = String.Empty
        Public Property CompareOperator As String = String.Empty
        ''' <summary>
        ''' Kept as a String whatever FieldType holds, so a caller converts it to the field's type
        ''' itself.
        ''' </summary>
        Public Property DefaultValue As String = String.Empty
        Public Property FiltroPadre As String = String.Empty
        Public Property HelpId As Integer
        Public Property EnvironmentVariable As Integer
        ''' <summary>
        ''' Obligatorio, SoloLectura and AyudaMultiple default to False until set.
        ''' </summary>
        Public Property Obligatorio As Boolean
        Public Property SoloLectura As Boolean
        Public Property AyudaMultiple As Boolean

    End Class

End Namespace
