Namespace eBook.EntityObjects.InternalBooks

    ''' <summary>
    ''' A parameter of a program or procedure, a record of the internal book ProgramParameters.
    ''' </summary>
    Public Class CLS_ProgramParametersInfo

        Public Property Id As Integer
        Public Property ProcedureId As Integer
        Public Property Name As String = String.Empty
        Public Property Description As String = String.Empty
        Public Property Comparator As String = String.Empty
        Public Property DefaultValue As String = String.Empty
        ''' <summary>
        ''' EnvironmentVariable and IdHelp are Integers, while DefaultValue, Comparator, FieldType
        ''' and Type are strings. Any conversion of a default value to the field's type therefore
        ''' happens outside this class.
        ''' </summary>
        Public Property EnvironmentVariable As Integer
        Public Property FieldType As String = String.Empty
        Public Property IdHelp As Integer
        Public Property Mandatory As Boolean
        ''' <summary>
        ''' The underscore keeps this name apart from the Visual Basic keyword ReadOnly.
        ''' </summary>
        Public Property Read_Only As Boolean
        Public Property Type As String = String.Empty
        Public Property FatherField As String = String.Empty

    End Class

End Namespace
