Namespace eBook.EntityObjects.DefaultBooks

    ''' <summary>
    ''' The issuing company's fiscal profile of the book Sys_CompaniaTemplate (CLS_CompaniaDAO).
    ''' </summary>
    Public Class CLS_CompaniaInfo
        ''' <summary>
        ''' Starts at 0 until assigned; the String properties start as String.Empty.
        ''' </summary>
        Public Property Id As Integer
        Public Property Rfc As String = String.Empty
        Public Property RazonSocial As String = String.Empty
        Public Property Telefono As String = String.Empty
        ''' <summary>
        ''' Initialized with New, so each profile gets its own address object and
        ''' DomicilioFical.Calle can be set at once; assigning the property replaces that object
        ''' rather than copying into it.
        ''' </summary>
        Public Property DomicilioFical As New CLS_Domicilio

        ''' <summary>
        ''' The fiscal address.
        ''' </summary>
        Public Class CLS_Domicilio
            ''' <summary>
            ''' Every address part starts as String.Empty, so an address with nothing set reads as
            ''' all empty strings.
            ''' </summary>
            Public Property Calle As String = String.Empty
            Public Property noExterior As String = String.Empty
            Public Property noInterior As String = String.Empty
            Public Property Colonia As String = String.Empty
            Public Property Localidad As String = String.Empty
            Public Property Municipio As String = String.Empty
            Public Property Estado As String = String.Empty
            Public Property Pais As String = String.Empty
            Public Property CodigoPostal As String = String.Empty
            Public Property Referencia As String = String.Empty
        End Class
    End Class

End Namespace
