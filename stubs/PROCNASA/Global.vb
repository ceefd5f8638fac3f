' Stand-in for the maker's framework LORVAVEX.PROCNASA (not the real one): the settings that the caller sets.
Namespace LORVAVEX

    Public NotInheritable Class CLS_ENUMERATORS
        Public Enum eBoolean
            [FALSE] = 0
            [TRUE] = 1
            Si = 1
            Yes = 1
        End Enum
    End Class

End Namespace

Namespace LORVAVEX.PROCNASA

    Public Module [GLOBAL]

        Public CONFIG As New BusinessLayer.CLS_Config99
        Public CONFIG_CORP As New BusinessLayer.CLS_ConfigCorp
        Public gUsuario As Classes.CLS_USUARIO
        Public ConnectionExistsDbMinetra As CLS_ENUMERATORS.eBoolean = CLS_ENUMERATORS.eBoolean.FALSE
        Public LoadFromDbMinetra As Boolean
        Public DEFAULT_LOGO_FILE As String = Path.Combine(Path.GetTempPath(), "logoprinksmall.jpeg")

        ' Read bare by files that import this module.
        Public ReadOnly Property SystemConnectionString As String
            Get
                Return CONFIG.SystemConnectionString
            End Get
        End Property

        Public ReadOnly Property WelraviaConnectionString As String
            Get
                Return CONFIG.WelraviaConnectionString
            End Get
        End Property

        ' Column names of a book table: the uniqueidentifier row id and the table id (upper case, as the callers compare them).
        Public NotInheritable Class DB_CONFIG
            Public Const ObjectIdField As String = "UID"
            Public Const TableIdField As String = "CVETAB"
        End Class

    End Module

End Namespace

Namespace LORVAVEX.PROCNASA.BusinessLayer

    Public Class CLS_Config99

        Public Property SystemConnectionString As String
        Public Property WelraviaConnectionString As String
        Public Property PassConnectionString As String
        Public Property DbPass As String
        Public Property DbSystem As String
        Public Property Server As String
        Public Property Username As String
        Public Property Password As String
        Public Property IdProgram As String
        Public Property ProjectCode As String
        Public Property LicenseSerial As String

        ' Other names of the system and Pass databases: they give those connection strings unless set.
        Private _CONN_STRING_BOOK, _CONN_STRING_SIST, _CONN_STRING_PASS As String

        Public Property CONN_STRING_BOOK As String
            Get
                Return If(_CONN_STRING_BOOK, SystemConnectionString)
            End Get
            Set(ByVal value As String)
                _CONN_STRING_BOOK = value
            End Set
        End Property

        Public Property CONN_STRING_SIST As String
            Get
                Return If(_CONN_STRING_SIST, SystemConnectionString)
            End Get
            Set(ByVal value As String)
                _CONN_STRING_SIST = value
            End Set
        End Property

        Public Property CONN_STRING_PASS As String
            Get
                Return If(_CONN_STRING_PASS, PassConnectionString)
            End Get
            Set(ByVal value As String)
                _CONN_STRING_PASS = value
            End Set
        End Property

    End Class

    Public Class CLS_ConfigCorp
        Public Property DbMinetraConnectionString As String
        Public Property DbMinetraServer As String
        Public Property LicenseSerial As String
    End Class

End Namespace
