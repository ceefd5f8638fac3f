Namespace eBOOK.DataLayer

    Public Module ModEnums

        ''' <summary>
        ''' How the book layer sends a field: Texto and Clave as text, Numero as a number, Fecha as a
        ''' date, SiNo as a bit.
        ''' </summary>
        Public Enum FieldType
            Texto
            Numero
            Clave
            SiNo
            Fecha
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

        ' Messages of the internal books' errors (issue 15).
        Public Const MsgExcepcion As String = "Ocurrió un error:"
        Public Const MsgExcepcion_1 As String = "Ocurrió un error al actualizar:"
        Public Const MsgExcepcion_2 As String = "Ocurrió un error al insertar:"
        Public Const MsgExcepcion_4 As String = "Ocurrió un error al buscar:"
        Public Const MsgExcepcion_6 As String = "El renglón no puede ser nulo."
        Public Const MsgExcepcion_12 As String = "El objeto a guardar no puede ser nulo."
        Public Const MsgExcepcion_13 As String = "El objeto de búsqueda no puede ser nulo."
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
        ''' <summary>
        ''' Tipo_Ayuda of Tb_IDRELACIONAL: 'M' multiple, 'U' unique.
        ''' </summary>
        Public Enum HelpType
            Unique
            Multiple
        End Enum

    End Module

End Namespace
