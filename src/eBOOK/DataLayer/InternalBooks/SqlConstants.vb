Namespace eBOOK.DataLayer.InternalBooks

    ''' <summary>
    ''' Pieces of the WHERE clauses that CLS_IntegradorPestanasDAL.FindBy builds.
    ''' </summary>
    Public NotInheritable Class SqlConstants
        Public Const wheretext As String = " WHERE "
        Public Const Union As String = " AND "
        Public Const BracketOpen As String = "["
        Public Const BracketClose As String = "]"
        Public Const OperatorEqual As String = " = "
        Public Const OperatorSimilar As String = " LIKE "
        Public Const OperatorDistinct As String = " <> "
        Public Const Apostrophe As String = "'"
    End Class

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
