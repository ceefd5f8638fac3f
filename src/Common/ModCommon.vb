Namespace Common

    ''' <summary>
    ''' Names that the book layer's callers share.
    ''' </summary>
    Public Module ModCommon

        ''' <summary>
        ''' The column that marks a record of a book as deleted (1) without removing it.
        ''' </summary>
        Public Const ERASED As String = "Erased"

        Public Const DEFAULT_TABLENAME_EMPTY As String = "No se encontró la tabla del libro {0}"

    End Module

End Namespace
