Namespace eBook.EntityObjects.DefaultBooks

    ''' <summary>
    ''' A product of the product master, book eProduct (CLS_ProductDAO).
    ''' </summary>
    Public Class CLS_ProductInfo
        ''' <summary>
        ''' A Long, while CategoryId and CurrencyId are Integers, so an Id above 2,147,483,647
        ''' cannot be stored in an Integer variable.
        ''' </summary>
        Public Property Id As Long
        Public Property Code As String = String.Empty
        Public Property Name As String = String.Empty
        Public Property Description As String = String.Empty
        Public Property CategoryId As Integer
        ''' <summary>
        ''' Price and Tax are Decimal, while PrecioMinimo, PrecioMaximo and IEPS are Double, so
        ''' checking a Price against them converts between the two types.
        ''' </summary>
        Public Property Price As Decimal
        Public Property Tax As Decimal
        Public Property CurrencyId As Integer
        Public Property AccountNumber As String = String.Empty
        Public Property BarCode As String = String.Empty
        Public Property MeasureUnit As String = String.Empty
        ''' <summary>
        ''' FactorConversion, AfectaExistencia and Descuento are Strings, so a caller parses them
        ''' before any arithmetic.
        ''' </summary>
        Public Property FactorConversion As String = String.Empty
        Public Property ClaveIngrediente As String = String.Empty
        Public Property RFCProveedor As String = String.Empty
        Public Property RazonSocialProveedor As String = String.Empty
        Public Property PrecioMinimo As Double
        Public Property PrecioMaximo As Double
        Public Property IEPS As Double
        Public Property AfectaExistencia As String = String.Empty
        Public Property ClaveProdServ As String = String.Empty
        Public Property ClaveUnidad As String = String.Empty
        Public Property Descuento As String = String.Empty
        ''' <summary>
        ''' ValidaCtaContable and Esrecurrente default to False until set.
        ''' </summary>
        Public Property ValidaCtaContable As Boolean
        ''' <summary>
        ''' CostoFijo, CuentaCompaq and impuesto_multid are Integers that start at 0.
        ''' </summary>
        Public Property CostoFijo As Integer
        Public Property CuentaCompaq As Integer
        Public Property Esrecurrente As Boolean
        Public Property impuesto_multid As Integer
        Public Property ObjetoImpuesto As String = String.Empty
    End Class

End Namespace
