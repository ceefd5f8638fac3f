' Holds the descriptive settings of one template field as plain properties, and because the class
' is MustInherit only subclasses can be created. The backing fields are Protected, so subclasses
' may change them directly without going through the properties. No setter validates or converts
' its input.
Namespace eBOOK.DataLayer
Public MustInherit Class CLS_BaseTemplateField
    Protected m_Cve_Doc As Integer
    ''' <summary>
    ''' Starts as the null character, so an unassigned section type differs from any letter code.
    ''' </summary>
    Protected m_Tipo_Sec As Char = ChrW(0)
    Protected m_Nombre As String = String.Empty
    ''' <summary>
    ''' Typed Object and left Nothing until set, so it can hold a default of any type.
    ''' </summary>
    Protected m_DefValue As Object
    Protected m_EnvironmentVariable As Integer
    ''' <summary>
    ''' Defaults to the character "0", not to a Boolean.
    ''' </summary>
    Protected m_Unico As Char = "0"c
    ''' <summary>
    ''' The string members start empty rather than Nothing, but their setters accept Nothing
    ''' unchecked.
    ''' </summary>
    Protected m_DisplayFormat As String = String.Empty
    Public Property Cve_Doc() As Integer
        Get
            Return m_Cve_Doc
        End Get
        Set(ByVal Value As Integer)
            m_Cve_Doc = Value
        End Set
    End Property
    Public Property Tipo_Sec() As Char
        Get
            Return m_Tipo_Sec
        End Get
        Set(ByVal Value As Char)
            m_Tipo_Sec = Value
        End Set
    End Property

    Public Property Nombre() As String
        Get
            Return m_Nombre
        End Get
        Set(ByVal Value As String)
            m_Nombre = Value
        End Set
    End Property
    Public Property DefValue() As Object
        Get
            Return m_DefValue
        End Get
        Set(ByVal Value As Object)
            m_DefValue = Value
        End Set
    End Property
    Public Property EnvironmentVariable() As Integer
        Get
            Return m_EnvironmentVariable
        End Get
        Set(ByVal Value As Integer)
            m_EnvironmentVariable = Value
        End Set
    End Property
    Public Property Unico() As Char
        Get
            Return m_Unico
        End Get
        Set(ByVal Value As Char)
            m_Unico = Value
        End Set
    End Property
    Public Property DisplayFormat() As String
        Get
            Return m_DisplayFormat
        End Get
        Set(ByVal Value As String)
            m_DisplayFormat = Value
        End Set
    End Property

    Public Property FunctionInParameters As String = String.Empty
    Public Property FunctionOutParameters As String = String.Empty
    ''' <summary>
    ''' The initial value is the result of ag.ec passed through CBool, computed when each instance
    ''' is constructed.
    ''' </summary>
    Public Property ActualizaChecka As Boolean = CBool(ag.ec(1335869042))

End Class
End Namespace
