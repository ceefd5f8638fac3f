Namespace eBOOK.DataLayer

    ''' <summary>
    ''' Being a module, its members and nested types are reached without the module's name wherever
    ''' eBOOK.DataLayer is in scope.
    ''' </summary>
    Public Module ModEnums

        ''' <summary>
        ''' How the book layer sends a field: Texto and Clave as text, Numero as a number, Fecha as a
        ''' date, SiNo as a bit.
        ''' </summary>
        Public Enum FieldType
            ''' <summary>
            ''' Values count from 0 in declaration order (Texto 0, Numero 1, Clave 2, SiNo 3, Fecha
            ''' 4). Inserting a member in the middle therefore renumbers every later one wherever a
            ''' number is stored.
            ''' </summary>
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
            ''' <summary>
            ''' And is the only connector. It is bracketed because And is a Visual Basic keyword.
            ''' </summary>
            [And]
        End Enum

        ''' <summary>
        ''' Generic column names of the master books; each value is the member's own name.
        ''' </summary>
        Public NotInheritable Class MasterFieldName
            ''' <summary>
            ''' Only the suffixes 5 to 8 are declared here.
            ''' </summary>
            Public Const masterInternalID_5 As String = "masterInternalID_5"
            Public Const masterInternalID_6 As String = "masterInternalID_6"
            Public Const masterInternalID_7 As String = "masterInternalID_7"
            Public Const masterInternalID_8 As String = "masterInternalID_8"
        End Class

        ' Messages of the internal books' errors.
        Public Const MsgExcepcion As String = "Ocurrió un error:"
        ''' <summary>
        ''' These end with a colon, so the error's text follows them.
        ''' </summary>
        Public Const MsgExcepcion_1 As String = "Ocurrió un error al actualizar:"
        Public Const MsgExcepcion_2 As String = "Ocurrió un error al insertar:"
        Public Const MsgExcepcion_4 As String = "Ocurrió un error al buscar:"
        ''' <summary>
        ''' MsgExcepcion_6, _12 and _13 are complete sentences, not prefixes. _12 has the same text
        ''' as NothingObjectToSave in Consts.
        ''' </summary>
        Public Const MsgExcepcion_6 As String = "El renglón no puede ser nulo."
        Public Const MsgExcepcion_12 As String = "El objeto a guardar no puede ser nulo."
        Public Const MsgExcepcion_13 As String = "El objeto de búsqueda no puede ser nulo."
        ''' <summary>
        ''' Column names shared by internal books (CLS_Button).
        ''' </summary>
        Public NotInheritable Class ConstantesTablas
            ''' <summary>
            ''' Id matches the Id that CLS_ButtonCFG's delete and lookup SQL write literally, so
            ''' both must keep naming the same column.
            ''' </summary>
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
            ''' <summary>
            ''' By declaration order, Unique is 0 and Multiple is 1. Neither number is the stored
            ''' letter, so a Tipo_Ayuda value has to be turned into a member by comparing it with
            ''' 'U' or 'M'.
            ''' </summary>
            Unique
            Multiple
        End Enum

        ' Columns of the payroll employee book eEmployee (CLS_EmployeeDAL): lAnn is column Ann
        ' (A17 the key), C_PROCnn column PROCnn.
        Public Const lA04 As String = "A04"
        ''' <summary>
        ''' The lA list is in text order, not numeric order, so A115 sits between A09 and A15. lA115
        ''' is column A115.
        ''' </summary>
        Public Const lA09 As String = "A09"
        Public Const lA115 As String = "A115"
        Public Const lA15 As String = "A15"
        Public Const lA17 As String = "A17"
        Public Const lA19 As String = "A19"
        Public Const lA20 As String = "A20"
        Public Const lA22 As String = "A22"
        Public Const lA26 As String = "A26"
        Public Const lA29 As String = "A29"
        Public Const lA34 As String = "A34"
        Public Const lA39 As String = "A39"
        Public Const lA40 As String = "A40"
        Public Const lA41 As String = "A41"
        Public Const lA42 As String = "A42"
        Public Const lA47 As String = "A47"
        Public Const lA54 As String = "A54"
        Public Const lA56 As String = "A56"
        ''' <summary>
        ''' C_PROCnn names column PROCnn; for example, C_PROC15 is the string PROC15. Unlike the lA
        ''' list, these are in numeric order.
        ''' </summary>
        Public Const C_PROC2 As String = "PROC2"
        Public Const C_PROC7 As String = "PROC7"
        Public Const C_PROC15 As String = "PROC15"
        Public Const C_PROC16 As String = "PROC16"
        Public Const C_PROC18 As String = "PROC18"
        Public Const C_PROC21 As String = "PROC21"
        Public Const C_PROC22 As String = "PROC22"
        Public Const C_PROC25 As String = "PROC25"
        Public Const C_PROC29 As String = "PROC29"
        Public Const C_PROC33 As String = "PROC33"
        Public Const C_PROC34 As String = "PROC34"
        Public Const C_PROC38 As String = "PROC38"
        Public Const C_PROC39 As String = "PROC39"
        Public Const C_PROC40 As String = "PROC40"
        ''' <summary>
        ''' MSG_01 takes the book name as {0}. MSG_61 and MSG_62 have no placeholder.
        ''' </summary>
        Public Const MSG_01 As String = "No se encontró la tabla del libro {0}."
        Public Const MSG_61 As String = "No se recibió el renglón del empleado."
        Public Const MSG_62 As String = "No se recibió el empleado."


        ''' <summary>
        ''' Columns of the client master (book eClient, table U104_MT_n_Cliente).
        ''' </summary>
        Public NotInheritable Class eCliente
            ''' <summary>
            ''' Values are the table's column names in their own mixed case; for example, Calle is
            ''' CALLE and CodigoPostal is Codigo_Postal. Use the constant rather than retyping a
            ''' name.
            ''' </summary>
            Public Const BANCO_DEST_EXT_SAT As String = "cxp_banco_extranjero_destino_SAT"
            ''' <summary>
            ''' The SAT columns begin with Cxp_ or cxp_ in differing case, so keep the exact
            ''' strings.
            ''' </summary>
            Public Const BANCO_DEST_NAL_SAT As String = "Cxp_BANCO_de_destino_servnac_SAT"
            Public Const CLAVE_CLTE_EN_UNL As String = "Clave_Clte_en_UNL"
            Public Const CLAVE_PROV_EN_UNL As String = "Clave_Prov_en_UNL"
            Public Const CUENTA_DEST_SAT As String = "Cxp_CD_CUENTA_destino_SAT"
            Public Const Calle As String = "CALLE"
            Public Const Clave As String = "CLAVE"
            Public Const CodigoPostal As String = "Codigo_Postal"
            Public Const Colonia As String = "COLONIA"
            Public Const ComercialId As String = "ComercialId"
            ''' <summary>
            ''' The member is ControInterno, but the column is Control_Interno.
            ''' </summary>
            Public Const ControInterno As String = "Control_Interno"
            Public Const CoreBusiness As String = "CoreBusiness"
            Public Const CuentaContable As String = "Cuenta_Contable"
            Public Const CveEjecutivo As String = "CLAVE_EJECUTIVO"
            Public Const CveFlujoPagosClientes As String = "CVE_FLUJO_PAGOS_CLIENTES"
            Public Const CveFlujoPagosProv As String = "CVE_FLUJO_PAGOS_PROVEEDORES"
            Public Const Departamento As String = "Departamento"
            Public Const DescripcionDeCuentaContable As String = "Descripcion_de_Cuenta_Contable"
            Public Const DescripcionDepartamento As String = "Descripcion_Departamento"
            Public Const DiasCredito As String = "DiasCredito"
            Public Const EjecutivoId As String = "EjecutivoId"
            Public Const Email As String = "EMAIL"
            Public Const EmpresaPadre As String = "EmpresaPadre"
            Public Const Estado As String = "ESTADO"
            Public Const Etiqueta As String = "Etiqueta"
            Public Const FORMA_PAGO As String = "Cxp_Forma_Pago"
            Public Const FaxGral As String = "Fax_gral"
            Public Const Grupo As String = "Grupo"
            Public Const Id As String = "Id"
            Public Const IdEstado As String = "IdEstado"
            Public Const IsActive As String = "IsActive"
            Public Const Localidad As String = "LOCALIDAD"
            Public Const MarketSegmentId As String = "MarketSegmentId"
            Public Const Municipio As String = "MUNICIPIO"
            Public Const NUM_CTA_PAGO As String = "Cxp_num_cuenta_pagos_SAT"
            Public Const NoExterior As String = "NO_EXTERIOR"
            Public Const NoInterior As String = "NO_INTERIOR"
            Public Const NombreComercial As String = "NOMBRE_COMERCIAL"
            Public Const Observaciones As String = "Observaciones"
            Public Const Pais As String = "PAIS"
            ''' <summary>
            ''' PaisId maps to the column Cxc_Pais_Id, not to a column named PaisId.
            ''' </summary>
            Public Const PaisId As String = "Cxc_Pais_Id"
            Public Const RFC As String = "RFC"
            Public Const RFCType As String = "RFCType"
            Public Const RazonSocial As String = "RAZON_SOCIAL"
            Public Const Referencia As String = "REFERENCIA"
            Public Const RegimenFiscalReceptor As String = "Regimen_Fiscal_Receptor"
            Public Const Status As String = "Status"
            Public Const Telefono As String = "Telefono"
            Public Const Telefono2 As String = "Telefono2"
            ''' <summary>
            ''' VALIDA_CTA_CONTA maps to ValidaCtaContable, and ValInterna is both member and
            ''' column.
            ''' </summary>
            Public Const VALIDA_CTA_CONTA As String = "ValidaCtaContable"
            Public Const ValInterna As String = "ValInterna"
            Public Const Web As String = "Web"
        End Class

        ' Books the client master reads beside its own, by name.
        Public NotInheritable Class eClientesContactos
            ''' <summary>
            ''' Each book's name is the same string as its class name. Only eClientesContactos and
            ''' eContacto declare a column beside BookName.
            ''' </summary>
            Public Const BookName As String = "eClientesContactos"
            Public Const ClienteId As String = "ClienteId"
        End Class
        Public NotInheritable Class eComercial
            Public Const BookName As String = "eComercial"
        End Class
        Public NotInheritable Class eContacto
            Public Const BookName As String = "eContacto"
            ''' <summary>
            ''' NombreCompleto is a column of the eContacto book, not of the client table.
            ''' </summary>
            Public Const NombreCompleto As String = "NombreCompleto"
        End Class
        Public NotInheritable Class eEmpresa
            Public Const BookName As String = "eEmpresa"
        End Class
        Public NotInheritable Class eEstado
            Public Const BookName As String = "eEstado"
        End Class
        Public NotInheritable Class eEstatusClientes
            Public Const BookName As String = "eEstatusClientes"
        End Class
        Public NotInheritable Class ePais
            Public Const BookName As String = "ePais"
        End Class
        Public NotInheritable Class ePath
            Public Const BookName As String = "ePath"
        End Class
        Public NotInheritable Class eSegmentoDeMercado
            Public Const BookName As String = "eSegmentoDeMercado"
        End Class

    End Module

End Namespace
