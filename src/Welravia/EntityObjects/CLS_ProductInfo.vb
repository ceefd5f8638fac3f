Namespace Welravia.EntityObjects

    ''' <summary>
    ''' The product-version row of the Welravia database.
    ''' </summary>
    Public Class CLS_ProductInfo

        ''' <summary>
        ''' The table that holds the single product-version row; FieldNames below gives its column
        ''' names, which match the two properties.
        ''' </summary>
        Public Const TABLE_NAME As String = "PRODUCTINFO"

        Public Class FieldNames
            Public Const Id As String = "Id"
            Public Const WelraviaVersion As String = "WelraviaVersion"
        End Class

        Public Property Id As Long
        Public Property WelraviaVersion As String

    End Class

End Namespace
