Namespace eBOOK.DataLayer.InternalBooks

    ''' <summary>
    ''' Pieces of the WHERE clauses that CLS_IntegradorPestanasDAL.FindBy builds.
    ''' </summary>
    Public NotInheritable Class SqlConstants
        ''' <summary>
        ''' These pieces join as WHERE [column] = 'value', with AND between conditions. The brackets
        ''' enclose the column name and Apostrophe quotes text values.
        ''' </summary>
        Public Const wheretext As String = " WHERE "
        Public Const Union As String = " AND "
        Public Const BracketOpen As String = "["
        Public Const BracketClose As String = "]"
        Public Const OperatorEqual As String = " = "
        Public Const OperatorSimilar As String = " LIKE "
        Public Const OperatorDistinct As String = " <> "
        Public Const Apostrophe As String = "'"
    End Class

End Namespace
