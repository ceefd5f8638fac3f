Namespace eBook.DataLayer

    ''' <summary>
    ''' Names of the default books that the eBook database holds from the start, and their columns.
    ''' </summary>
    Public Module eBookDefaultsBooksNames
        Public Const Sys_CompaniaTemplate As String = "Sys_CompaniaTemplate"
        ''' <summary>Kinds of main accounts: where an account key may be in use (AltTableName, FkTableName, NombreCampo).</summary>
        Public Const BookName_TiposCtaPrim As String = "eTiposCtaPrim"
        Public Const Sys_TemplateRfc_Emisor As String = "Rfc_Emisor"
        Public Const Sys_TemplateNombre_Emisor As String = "Nombre_Emisor"
        Public Const Sys_TemplateEmisorCalle As String = "EmisorCalle"
        Public Const Sys_TemplateEmisorNoExterior As String = "EmisorNoExterior"
        Public Const Sys_TemplateEmisorNoInterior As String = "EmisorNoInterior"
        Public Const Sys_TemplateEmisorColonia As String = "EmisorColonia"
        Public Const Sys_TemplateEmisorLocalidad As String = "EmisorLocalidad"
        Public Const Sys_TemplateEmisorMunicipio As String = "EmisorMunicipio"
        Public Const Sys_TemplateEmisorEstado As String = "EmisorEstado"
        Public Const Sys_TemplateEmisorPais As String = "EmisorPais"
        Public Const Sys_TemplateEmisorCodigoPostal As String = "EmisorCodigoPostal"
        Public Const Sys_TemplateEmisorReferencia As String = "EmisorReferencia"
        Public Const Sys_TemplateEmisorTelefono As String = "EmisorTelefono"

        Public Function Sys_TemplateRowID() As String
            Return "RowID"
        End Function
    End Module

End Namespace
