Namespace eBOOK.DataLayer.InternalBooks

    ''' <summary>
    ''' Columns of the book dbCONF_CAPTURAScampos (CLS_PolicyFieldConfigDAL); each is written by its name.
    ''' </summary>
    Public Enum CmpPolicyFieldConfig
        Id
        ConfigurationId
        FieldName
        FieldType
        SectionType
        IsCharge
        IsCredit
        IsGroup
        IsIdCaptura
    End Enum

End Namespace
