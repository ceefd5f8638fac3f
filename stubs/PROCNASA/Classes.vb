' Stand-in for the maker's framework LORVAVEX.PROCNASA (not the real one): the user and group of a session.
Namespace LORVAVEX.PROCNASA.Classes

    Public Class CLS_USUARIO

        Public Property ID As Integer
        Public Property Login As String
        Public Property Nombre As String
        Public Property Iniciales As String
        Public Property GroupsInfo As New List(Of CLS_GROUP)

        ' The users and groups tables of the Minetra database have no known schema yet.
        Public Shared Function GetUsuarioDbMinetra_(ByVal Query As String) As CLS_USUARIO
            Throw New NotImplementedException("CLS_USUARIO.GetUsuarioDbMinetra_: the Minetra users table has no schema in this stand-in yet")
        End Function

        Public Shared Function GetUsuaurioByIniciales_(ByVal Iniciales As String) As CLS_USUARIO
            Throw New NotImplementedException("CLS_USUARIO.GetUsuaurioByIniciales_: the Minetra users and groups tables have no schema in this stand-in yet")
        End Function

    End Class

    Public Class CLS_GROUP

        Public Property Clave As String

        Public Shared Function GetGroupDbMinetra(ByVal Query As String) As CLS_GROUP
            Throw New NotImplementedException("CLS_GROUP.GetGroupDbMinetra: the Minetra groups table has no schema in this stand-in yet")
        End Function

    End Class

End Namespace
