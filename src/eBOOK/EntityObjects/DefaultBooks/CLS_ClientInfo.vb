Namespace eBook.EntityObjects.DefaultBooks

    ''' <summary>
    ''' A client of the client master, book eClient (CLS_ClientDAL). Values read as they come from
    ''' the row stay Objects: Nothing is a field never set.
    ''' </summary>
    Public Class CLS_ClientInfo

        ''' <summary>
        ''' The book of the workers that CLS_TrabajadorDAL keeps as CLS_ClientInfo, and its columns.
        ''' </summary>
        Public Const BookName As String = "eTrabajador"

        ''' <summary>
        ''' Column-name constants; several differ from the property names below, e.g. ClientId is
        ''' "IdTrab", EstadoId is "IdEstado", CountryId is "IdPais" and Tel1 is "Telefono".
        ''' </summary>
        Public NotInheritable Class ColumnNames
            ''' <summary>
            ''' CLS_ContactInfo.ColumnNames.ClientId is defined as this constant, so changing the
            ''' value here changes that class's ClientId too.
            ''' </summary>
            Public Const ClientId As String = "IdTrab"
            Public Const Clave As String = "Clave"
            Public Const RazonSocial As String = "RazonSocial"
            Public Const NombreComercial As String = "NombreComercial"
            Public Const RFC As String = "RFC"
            Public Const RFCType As String = "RFCType"
            Public Const Calle As String = "Calle"
            Public Const NoExterior As String = "NoExterior"
            Public Const NoInterior As String = "NoInterior"
            Public Const Colonia As String = "Colonia"
            Public Const Localidad As String = "Localidad"
            Public Const Municipio As String = "Municipio"
            Public Const Ciudad As String = "Ciudad"
            Public Const Estado As String = "Estado"
            Public Const EstadoId As String = "IdEstado"
            Public Const Pais As String = "Pais"
            Public Const CountryId As String = "IdPais"
            Public Const CodigoPostal As String = "CodigoPostal"
            Public Const Referencia As String = "Referencia"
            Public Const Tel1 As String = "Telefono"
            Public Const Email As String = "Email"
            Public Const Web As String = "Web"
            Public Const EmpresaPadre As String = "EmpresaPadre"
            ''' <summary>
            ''' CoreBusinessId, ExecutiveId, MarketSegmentId and ClientStatusId hold the column
            ''' names IdGiro, IdEjecutivo, IdSegmento and IdEstatus, which match none of the
            ''' property names below.
            ''' </summary>
            Public Const CoreBusinessId As String = "IdGiro"
            Public Const ExecutiveId As String = "IdEjecutivo"
            Public Const MarketSegmentId As String = "IdSegmento"
            Public Const ClientStatusId As String = "IdEstatus"
            Public Const IsActive As String = "IsActive"
            Public Const DiasCredito As String = "DiasCredito"
            Public Const Observaciones As String = "Observaciones"
        End Class

        ''' <summary>
        ''' The Object properties keep a value as read; converting one with CInt or CDec turns
        ''' Nothing into 0, so test for Nothing first if an unset field must be told apart from a
        ''' zero.
        ''' </summary>
        Public Property Id As Object
        Public Property CodigoPostal As Object
        Public Property CoreBusinessId As Object
        Public Property ExecutiveId As Object
        Public Property EmpresaPadre As Object
        ''' <summary>
        ''' Shares its name with the column that ColumnNames.EstadoId names, as IdPais below does
        ''' with ColumnNames.CountryId.
        ''' </summary>
        Public Property IdEstado As Object
        Public Property MarketSegmentId As Object
        ''' <summary>
        ''' RFCType is an Object while RFC below is a String, so the two are read and checked
        ''' differently.
        ''' </summary>
        Public Property RFCType As Object
        Public Property StatusId As Object
        Public Property DiasCredito As Object
        ''' <summary>
        ''' Telefono matches the value of ColumnNames.Tel1; Telefono2, Fax and the properties from
        ''' ControlInterno through ValInterna have no constant in ColumnNames.
        ''' </summary>
        Public Property Telefono As Object
        Public Property Telefono2 As Object
        Public Property Fax As Object
        Public Property IdPais As Object
        Public Property ControlInterno As Object
        Public Property Departamento As Object
        Public Property DescDepartamento As Object
        Public Property DescCtaContable As Object
        Public Property ClaveCliente As Object
        Public Property ClaveProveedor As Object
        Public Property cxpFormaPago As Object
        Public Property CtaDestSAT As Object
        Public Property BancoDestNalSAT As Object
        Public Property BancoDestExtranjeroSAT As Object
        Public Property ValidaCtaContable As Object
        Public Property Grupo As Object
        Public Property CveFlujoPagosClientes As Object
        Public Property CveFlujoPagosProv As Object
        Public Property ValInterna As Object
        ''' <summary>
        ''' A Boolean, not an Object, so an unread value is False and cannot be told apart from an
        ''' inactive client.
        ''' </summary>
        Public Property IsActive As Boolean
        ''' <summary>
        ''' String properties start as String.Empty, so an unset one reads as empty rather than
        ''' Nothing, unlike the Object properties above.
        ''' </summary>
        Public Property Calle As String = String.Empty
        Public Property Clave As String = String.Empty
        Public Property Colonia As String = String.Empty
        ''' <summary>
        ''' CveCtaContable, CveEjecutivo, NumCtaPago and RegimenFiscalReceptor have no constant in
        ''' ColumnNames.
        ''' </summary>
        Public Property CveCtaContable As String = String.Empty
        Public Property CveEjecutivo As String = String.Empty
        Public Property Email As String = String.Empty
        Public Property Estado As String = String.Empty
        Public Property Localidad As String = String.Empty
        Public Property Municipio As String = String.Empty
        Public Property NoExterior As String = String.Empty
        Public Property NoInterior As String = String.Empty
        Public Property NombreComercial As String = String.Empty
        Public Property NumCtaPago As String = String.Empty
        Public Property Observaciones As String = String.Empty
        Public Property Pais As String = String.Empty
        Public Property RazonSocial As String = String.Empty
        Public Property Referencia As String = String.Empty
        Public Property RegimenFiscalReceptor As String = String.Empty
        Public Property RFC As String = String.Empty
        Public Property Web As String = String.Empty
    End Class

End Namespace
