Namespace eBook.EntityObjects.InternalBooks

    ''' <summary>
    ''' A field setting of a capture configuration (internal book dbCONF_CAPTURAScampos).
    ''' </summary>
    Public Class CLS_PolicyFieldConfigInfo

        Public Property Id As Integer
        Public Property ConfigurationId As Integer
        ''' <summary>
        ''' FieldType and SectionType are free text, and no enum limits their values.
        ''' </summary>
        Public Property FieldName As String = String.Empty
        Public Property FieldType As String = String.Empty
        Public Property SectionType As String = String.Empty
        ''' <summary>
        ''' These four Booleans are independent and all start as False. Nothing in this class stops
        ''' a field from being both a charge and a credit.
        ''' </summary>
        Public Property IsCharge As Boolean
        Public Property IsCredit As Boolean
        Public Property IsGroup As Boolean
        Public Property IsIdCaptura As Boolean

    End Class

End Namespace
