Namespace eBOOK.DataLayer

    Public Module ModEnums

        ''' <summary>
        ''' How the book layer sends a field: Texto, Clave, Fecha and SiNo as text, Numero as a number.
        ''' </summary>
        Public Enum FieldType
            Texto
            Numero
            Clave
            Fecha
            SiNo
        End Enum

        ''' <summary>
        ''' Generic column names of the master books; each value is the member's own name.
        ''' </summary>
        Public NotInheritable Class MasterFieldName
            Public Const masterInternalID_5 As String = "masterInternalID_5"
            Public Const masterInternalID_6 As String = "masterInternalID_6"
            Public Const masterInternalID_7 As String = "masterInternalID_7"
            Public Const masterInternalID_8 As String = "masterInternalID_8"
        End Class

        ''' <summary>
        ''' Column names shared by internal books (CLS_Button).
        ''' </summary>
        Public NotInheritable Class ConstantesTablas
            Public Const Id As String = "Id"
            Public Const Codigo As String = "Codigo"
            Public Const Descripcion As String = "Descripcion"
            Public Const Orden As String = "Orden"
            Public Const TipoProceso As String = "TipoProceso"
            Public Const TipoOpcionMinetra As String = "TipoOpcionMinetra"
        End Class

    End Module

End Namespace
