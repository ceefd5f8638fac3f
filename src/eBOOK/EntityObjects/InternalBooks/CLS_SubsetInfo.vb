Namespace eBook.EntityObjects.InternalBooks

    ''' <summary>
    ''' A subset configuration of the internal book SubSet_Sist, with its processes in the detail.
    ''' </summary>
    Public Class CLS_SubsetInfo

        ''' <summary>
        ''' Book is set to 0 and View to 1 explicitly, so reordering the members keeps their
        ''' numbers. SourceType and SourceTypeDetail both use this enum and default to Book, its
        ''' zero value.
        ''' </summary>
        Public Enum eSubSetSourceType
            Book = 0
            View = 1
        End Enum

        ''' <summary>
        ''' Columns of the header table.
        ''' </summary>
        Public NotInheritable Class Columnas
            ''' <summary>
            ''' Each constant holds a literal column name. The constant names do not all match the
            ''' property names: CicloFirma and PermisoAdm have no property of the same name, and
            ''' IdCicloDeFirmas and PermisoABC have no constant of the same name.
            ''' </summary>
            Public Const Id As String = "Id_Subset"
            Public Const Code As String = "Cod_Subset"
            Public Const Title As String = "Tit_Subset"
            Public Const SourceType As String = "Tip_Fuente"
            Public Const SourceId As String = "Id_Fuente"
            Public Const FilterId As String = "Id_Filtro"
            Public Const AllowNew As String = "Per_Nuevo"
            Public Const AllowEdit As String = "Per_Editar"
            Public Const AllowDelete As String = "Per_Borrar"
            Public Const AllowEditOnGrid As String = "Per_Editar_Grid"
            Public Const DisplayExcelButton As String = "Btn_Excel"
            Public Const DisplayEmailButton As String = "Btn_Email"
            Public Const DisplayPreviewButton As String = "Btn_Vista"
            Public Const MultiSelect As String = "Sel_Multiple"
            Public Const EmailTemplate As String = "Plantilla_Email"
            ''' <summary>
            ''' ReadOnly is bracketed because it is a VB keyword, and the property of the same name
            ''' below is bracketed for the same reason.
            ''' </summary>
            Public Const [ReadOnly] As String = "Solo_Lectura"
            Public Const CicloFirma As String = "Id_Ciclo_Firmas"
            Public Const PermisoAdm As String = "Permiso_Adm"
            Public Const GenerateFile As String = "Genera_Archivo"
            Public Const DSourceType As String = "Tip_Fuente_Det"
            Public Const DSourceId As String = "Id_Fuente_Det"
            Public Const DSource As String = "Fuente_Det"
            Public Const RelationShipFieldDet As String = "Cpo_Rel_Det"
            Public Const RelationShipFieldEnc As String = "Cpo_Rel_Enc"
        End Class

        Public Property Id As Integer
        Public Property Code As String = String.Empty
        Public Property Title As String = String.Empty
        Public Property SourceType As eSubSetSourceType
        Public Property SourceId As Integer
        Public Property FilterId As Integer
        Public Property AllowNew As Boolean
        Public Property AllowEdit As Boolean
        Public Property AllowDelete As Boolean
        Public Property AllowEditOnGrid As Boolean
        Public Property DisplayExcelButton As Boolean
        Public Property DisplayEmailButton As Boolean
        Public Property DisplayPreviewButton As Boolean
        Public Property MultiSelect As Boolean
        Public Property EmailTemplate As Integer
        Public Property [ReadOnly] As Boolean
        Public Property IdCicloDeFirmas As Integer
        Public Property PermisoABC As Integer
        ''' <summary>
        ''' GenerateFile is an Integer rather than a Boolean, so it can hold more than two values.
        ''' </summary>
        Public Property GenerateFile As Integer
        Public Property SourceTypeDetail As eSubSetSourceType
        Public Property SourceIdDetail As Integer
        Public Property SourceDetail As Boolean
        Public Property RelationShipFieldDet As String = String.Empty
        Public Property RelationShipFieldEnc As String = String.Empty
        ''' <summary>
        ''' Processes has no initializer, so it stays Nothing until a list is assigned. Unlike the
        ''' string properties, it has to be checked before it is iterated.
        ''' </summary>
        Public Property Processes As List(Of CLS_SubsetProcessInfo)

    End Class

End Namespace
