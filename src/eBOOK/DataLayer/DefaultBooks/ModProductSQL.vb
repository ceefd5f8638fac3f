Namespace eBOOK.DataLayer.DefaultBooks

    ''' <summary>
    ''' Columns of the master books: their key and name.
    ''' </summary>
    Public NotInheritable Class ModMaster
        ''' <summary>
        ''' Id and Nombre are shared by the master books. The classes below reuse Name through these
        ''' constants, so the column is named in one place.
        ''' </summary>
        Public Const Id As String = "Id"
        Public Const Name As String = "Nombre"
    End Class

    ''' <summary>
    ''' An alias that resolves to the same Nombre column as ModMaster.Name.
    ''' </summary>
    Public NotInheritable Class ModMAESTRA
        Public Const Name As String = ModMaster.Name
    End Class

    ''' <summary>
    ''' The product master: its book and columns.
    ''' </summary>
    Public NotInheritable Class ModProduct
        ''' <summary>
        ''' The product table name is the product DAO's BookName, so this constant changes with it.
        ''' </summary>
        Public Const TableName As String = CLS_ProductDAO.BookName
        Public Const Name As String = ModMaster.Name
        Public Const Code As String = "Codigo"
        Public Const Description As String = "Descripcion"
        Public Const CategoryId As String = "IdCategoria"
        Public Const Price As String = "Precio"
        ''' <summary>
        ''' UnitPrice is Precio too, so a query that uses both names selects the same column twice.
        ''' </summary>
        Public Const UnitPrice As String = Price
        Public Const Tax As String = "Impuesto"
        Public Const CurrencyId As String = "IdMoneda"
        Public Const AccountNumber As String = "CuentaContable"
        Public Const Barcode As String = "CodigoBarras"
        Public Const MeasureUnit As String = "UnidadMedida"
        Public Const FactorConversion As String = "FactorConversion"
        Public Const ClaveIngrediente As String = "ClaveIngrediente"
        Public Const RFCProveedor As String = "RFCProveedor"
        Public Const RazonSocialProveedor As String = "RazonSocialProveedor"
        Public Const PrecioMinimo As String = "PrecioMinimo"
        Public Const PrecioMaximo As String = "PrecioMaximo"
        Public Const IEPS As String = "IEPS"
        Public Const AfectaExistencia As String = "AfectaExistencia"
        Public Const ClaveProdServ As String = "ClaveProdServ"
        Public Const ClaveUnidad As String = "ClaveUnidad"
        Public Const Descuento As String = "Descuento"
        Public Const CostoFijo As String = "CostoFijo"
        Public Const CuentaCompaq As String = "CuentaCompaq"
        Public Const Esrecurrente As String = "Esrecurrente"
        ''' <summary>
        ''' Unlike the other names, this value is lower case with an underscore; use it exactly as
        ''' given.
        ''' </summary>
        Public Const ImpuestoMultid As String = "impuesto_multid"
        Public Const ObjetoImpuesto As String = "ObjetoImpuesto"
    End Class

    ''' <summary>
    ''' The category table name comes from the category DAO's BookName.
    ''' </summary>
    Public NotInheritable Class ModCategory
        Public Const TableName As String = CLS_ProductCategoryDAO.BookName
    End Class

    Public NotInheritable Class ModCurrency
        Public Const TableName As String = "eCurrency"
    End Class

    ''' <summary>
    ''' Pieces of the SQL that the master books build their searches from.
    ''' </summary>
    Public NotInheritable Class SqlLiterals
        ''' <summary>
        ''' A WHERE made only of FilterByDummy matches every row. For example, SelectByFilters with
        ''' table T, {1} = "1 = 1" and {2} Nombre gives SELECT * FROM T WHERE 1 = 1 ORDER BY Nombre.
        ''' </summary>
        Public Const LogicalOperatorAND As String = " AND "
        ''' <summary>Between the alternatives of a list, which FilterByListOfStringsInc puts in an IN (…).</summary>
        Public Const LogicalOperatorOR As String = ", "
        Public Const FilterByDummy As String = "1 = 1"
    End Class

    Public NotInheritable Class ModMASTERSQL
        ''' <summary>
        ''' FilterById writes the number unquoted (Id = 5). FilterByString quotes its value: with
        ''' Codigo and P01 it gives Codigo = 'P01'.
        ''' </summary>
        Public Const FilterById As String = ModMaster.Id & " = {0}"
        Public Const FilterByAddressNumber As String = "{0} = {1}"
        Public Const FilterByString As String = "{0} = '{1}'"
        ''' <summary>
        ''' Its {1} is SearchString items joined by LogicalOperatorOR. For example, A and B become
        ''' 'A', 'B', giving Codigo IN ('A', 'B').
        ''' </summary>
        Public Const FilterByListOfStringsInc As String = "{0} IN ({1})"
        Public Const SearchString As String = "'{0}'"
        ''' <summary>
        ''' {0} is the table, {1} the joined conditions and {2} the ORDER BY column list.
        ''' </summary>
        Public Const SelectByFilters As String = "SELECT * FROM {0} WHERE {1} ORDER BY {2}"
    End Class

    ''' <summary>
    ''' The product master's SQL; its index scripts are harmless to run again.
    ''' </summary>
    Public Module ModProductSQL
        ''' <summary>
        ''' {0} is the product table and {1} a numeric id. For example, SELECT * FROM T WHERE Id =
        ''' 7.
        ''' </summary>
        Public Const SelectProduct As String = "SELECT * FROM {0} WHERE " & ModMaster.Id & " = {1}"
        Public Const SelectByCode As String = "SELECT * FROM {0} WHERE {1} = '{2}'"
        Public Const SelectByFilters As String = ModMASTERSQL.SelectByFilters
        ''' <summary>
        ''' {0} is both the first selected column and the sort key; {3} is the table.
        ''' </summary>
        Public Const SelectSimpleHelp As String = "SELECT {0}, {1}, {2} FROM {3} ORDER BY {0}"
        ''' <summary>
        ''' Both index scripts check sys.indexes by name first, so running them again creates
        ''' nothing new. For table T with {1} Id and {2} Codigo, the second creates IX_T_Id_Codigo
        ''' on ([Id], [Codigo]).
        ''' </summary>
        Public Const SqlCreateCodeIndex As String = "IF NOT EXISTS (SELECT * FROM sys.indexes WHERE name = 'IX_{0}_NUM_DOC') CREATE INDEX [IX_{0}_NUM_DOC] ON [{0}] (NUM_DOC);"
        Public Const SqlCreateMaestraIdCodeIndex As String = "IF NOT EXISTS (SELECT * FROM sys.indexes WHERE name = 'IX_{0}_{1}_{2}') CREATE INDEX [IX_{0}_{1}_{2}] ON [{0}] ([{1}], [{2}]);"

        ''' <summary>
        ''' The product report: {0} unit price, {1} name and {2} code columns, then the product ({0}),
        ''' category and currency tables.
        ''' </summary>
        Public NotInheritable Class SelectProducto
            ''' <summary>
            ''' Select and Where take the column placeholders while FromInnerJoin takes the product
            ''' table as its own {0}, so each piece must be formatted separately. The category and
            ''' currency table names go as plain text after FromInnerJoin and InnerJoin. The joined
            ''' result reads: SELECT P.Codigo, P.Nombre, P.Precio, CAT.Nombre AS Categoria,
            ''' MON.Nombre AS Moneda FROM T P INNER JOIN C CAT ON CAT.Id = P.IdCategoria INNER JOIN
            ''' M MON ON MON.Id = P.IdMoneda ORDER BY P.Codigo.
            ''' </summary>
            Public Const [Select] As String = "SELECT P.{2}, P.{1}, P.{0}, CAT.{1} AS Categoria, MON.{1} AS Moneda"
            Public Const FromInnerJoin As String = " FROM {0} P INNER JOIN "
            Public Const InnerJoin As String = " CAT ON CAT." & ModMaster.Id & " = P." & ModProduct.CategoryId & " INNER JOIN "
            ''' <summary>
            ''' Despite its name, this piece holds the currency join condition and the ORDER BY; the
            ''' statement has no WHERE clause.
            ''' </summary>
            Public Const Where As String = " MON ON MON." & ModMaster.Id & " = P." & ModProduct.CurrencyId & " ORDER BY P.{2}"
        End Class
    End Module

    Public NotInheritable Class ModMAESTRAStrings
        ''' <summary>
        ''' {0} is the book whose table was not found.
        ''' </summary>
        Public Const ExceptionObjectIsRequired As String = "No se encontró la tabla del libro {0}."
        Public Const ExceptionInvalidArg As String = "El renglón es requerido."
    End Class

    Public NotInheritable Class ModProductStrings
        Public Const EntityObjectIsRequiered As String = "El producto es requerido."
        Public Const ExceptionErrorUpdating As String = "Error al actualizar el producto: {0}"
        Public Const ExceptionProductTableNameNotFound As String = "No se encontró la tabla de productos."
        ''' <summary>
        ''' The book name is joined in at compile time from ModProduct.TableName, so this message
        ''' needs no String.Format.
        ''' </summary>
        Public Const ExceptionProductTableNameNotFoundFormated As String = "No se encontró la tabla del libro " & ModProduct.TableName & "."
    End Class

    Public NotInheritable Class MAESTROSERRORStrings
        Public Const ExceptionbookTableNameNotFoundFormated As String = "No se encontró la tabla del libro {0}."
    End Class

    Public NotInheritable Class ModCodigo_POSTGRESStrings
        ''' <summary>
        ''' {0} is the book whose indexes failed to be created.
        ''' </summary>
        Public Const ExceptionAlTratarDeGuardar As String = "Error al tratar de crear los índices del libro {0}."
    End Class

End Namespace
