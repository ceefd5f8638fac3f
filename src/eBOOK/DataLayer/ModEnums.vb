Namespace eBOOK.DataLayer

    Public Module ModEnums

        ''' <summary>
        ''' How the book layer sends a field: Texto and Clave as text, Numero as a number.
        ''' </summary>
        Public Enum FieldType
            Texto
            Numero
            Clave
        End Enum

        ''' <summary>
        ''' Connectors written between the conditions of a filter.
        ''' </summary>
        Public Enum SqlConector
            [And]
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

    End Module

End Namespace
