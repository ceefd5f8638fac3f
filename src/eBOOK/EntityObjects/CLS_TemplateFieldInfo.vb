Namespace eBook.EntityObjects

    ''' <summary>
    ''' One field of a template (a row of CVE02, DATO_GRL_01 or Num03; FieldType names which).
    ''' </summary>
    Public Class CLS_TemplateFieldInfo

        ''' <summary>
        ''' Integer properties such as Id, Coord_X, Coord_Y, TabIndex, Width and PageIndex start at
        ''' 0 until assigned.
        ''' </summary>
        Public Property Id As Integer
        Public Property FieldType As String = String.Empty
        Public Property TemplateId As Integer
        Public Property Description As String = String.Empty
        Public Property HelpId As Integer
        ''' <summary>
        ''' IsMandatory and the other Booleans default to False until set.
        ''' </summary>
        Public Property IsMandatory As Boolean
        Public Property Coord_X As Integer
        Public Property Coord_Y As Integer
        ''' <summary>
        ''' A Char with no initializer holds Chr(0), not a space or a letter, so a comparison such
        ''' as SectionType = "H"c fails until a value is set.
        ''' </summary>
        Public Property SectionType As Char
        Public Property TabIndex As Integer
        Public Property Width As Integer
        Public Property FieldName As String = String.Empty
        Public Property ParentField As String = String.Empty
        Public Property FilterField As String = String.Empty
        Public Property BindingField As String = String.Empty
        Public Property IsKeyField As Boolean
        Public Property BindingTable As Integer
        Public Property IsPassword As Boolean
        Public Property Hide As Boolean
        Public Property PasswordTable As Integer
        Public Property WebService As String = String.Empty
        Public Property Unique As Boolean
        ''' <summary>
        ''' The brackets are needed because ReadOnly is a Visual Basic keyword; after a dot, callers
        ''' write obj.ReadOnly without them.
        ''' </summary>
        Public Property [ReadOnly] As Boolean
        ''' <summary>
        ''' A Double, unlike the other numeric properties here, so it can hold fractions such as
        ''' 0.5.
        ''' </summary>
        Public Property BaseField As Double
        Public Property Definitive As Boolean
        Public Property Documentation As String = String.Empty
        Public Property SpecialValidation As String = String.Empty
        Public Property SpecialFunction As String = String.Empty
        Public Property AutomaticSpecialFunction As Boolean
        ''' <summary>
        ''' Kept as a String, so a caller converts it to the field's type itself.
        ''' </summary>
        Public Property DefaultValue As String = String.Empty
        Public Property PageIndex As Integer
        Public Property EnvironmentVariable As Integer
        Public Property DisplayFormat As String = String.Empty
        Public Property ActualizaChecka As Boolean
        Public Property FunctionInParameters As String = String.Empty
        Public Property FunctionOutParameters As String = String.Empty

    End Class

End Namespace
