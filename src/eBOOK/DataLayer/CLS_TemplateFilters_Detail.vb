Imports Microsoft.VisualBasic
Imports System

Namespace eBOOK.DataLayer
    ''' <summary>
    ''' One filter condition row of CONTROL_VARIABLE_DET. Every string property starts as
    ''' String.Empty rather than Nothing, so it can be trimmed or compared without a null check
    ''' unless a caller assigns Nothing. Ask and Obligatorio start False. Id, EnvironmentVariable
    ''' and FieldHelpId start at 0. SoloLectura starts False. Nothing here checks the values or the
    ''' links between them.
    ''' </summary>
    Public Class CLS_TemplateFilters_Detail
#Region "Propiedades de la tabla CONTROL_VARIABLE_DET"
        ''' <summary>
        ''' Identifies the record
        ''' </summary>
        Public Property Id As Integer
        ''' <summary>
        ''' Name of the filter variable {0}
        ''' </summary>
        Public Property VariableName As String = String.Empty
        ''' <summary>
        ''' Previous link between fields
        ''' </summary>
        Public Property Concatena As String = String.Empty
        ''' <summary>
        ''' Variable Field or Value
        ''' </summary>
        Public Property FieldName As String = String.Empty
        ''' <summary>
        ''' Descriptive caption of the field
        ''' </summary>
        Public Property FieldDescription As String = String.Empty
        ''' <summary>
        ''' Document type to which the field belongs
        ''' </summary>
        Public Property FieldBookType As String = String.Empty
        ''' <summary>
        ''' Variable Field or Value
        ''' </summary>
        Public Property SectionType As String = String.Empty
        ''' <summary>
        ''' previous relation between conditions
        ''' </summary>
        Public Property [Operator] As String = String.Empty
        ''' <summary>
        ''' Default value for search
        ''' </summary>
        Public Property DefValue As String = String.Empty
        ''' <summary>
        ''' Does the condition not apply
        ''' </summary>
        Public Property Ask As Boolean = False
        ''' <summary>
        ''' Environment variable If the value can be obtained from the current project
        ''' </summary>
        Public Property EnvironmentVariable As Integer
        ''' <summary>
        ''' For reports that are shared, the fields cannot be edited
        ''' </summary>
        Public Property SoloLectura As Boolean
        ''' <summary>
        ''' Required Condition
        ''' </summary>
        Public Property Obligatorio As Boolean = False

        ''' <summary>
        ''' Help History with Field, Table or Book History
        ''' </summary>
        Public Property FieldHelpId As Integer
#End Region
    End Class
End Namespace
