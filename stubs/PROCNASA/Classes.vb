' Stand-in for the maker's framework LORVAVEX.PROCNASA (not the real one): the user and group of a session.
Namespace LORVAVEX.PROCNASA.Classes

    Public Class CLS_USUARIO

        Public Property ID As Integer
        Public Property Login As String
        Public Property Nombre As String
        Public Property Iniciales As String
        Public Property GroupsInfo As New List(Of CLS_GROUP)

        ' Runs the query on the Minetra database and fills the user from its first row (ADM_USUARIOS: ID, CLOGIN, CNOMBRE, CINICIALES), or returns Nothing.
        Public Shared Function GetUsuarioDbMinetra_(ByVal Query As String) As CLS_USUARIO
            Dim Table = DataAccess.SqlHelper.ExecuteDatatable(Query, [GLOBAL].CONFIG_CORP.DbMinetraConnectionString)
            If Table.Rows.Count = 0 Then Return Nothing
            Dim Row = Table.Rows(0)
            Return New CLS_USUARIO With {.ID = CInt(Row("ID")), .Login = Row("CLOGIN").ToString, .Nombre = Row("CNOMBRE").ToString, .Iniciales = Row("CINICIALES").ToString}
        End Function

        ' Reads the user with these initials from the Minetra database as GetUsuarioDbMinetra_ does, with its group (CGRUPO) in GroupsInfo, or returns Nothing.
        Public Shared Function GetUsuaurioByIniciales_(ByVal Iniciales As String) As CLS_USUARIO
            Dim Command As New SqlCommand("SELECT * FROM ADM_USUARIOS WHERE CINICIALES = @Iniciales")
            Command.Parameters.AddWithValue("@Iniciales", Iniciales)
            Dim Table = DataAccess.SqlHelper.ExecuteDatatable(Command, [GLOBAL].CONFIG_CORP.DbMinetraConnectionString)
            If Table.Rows.Count = 0 Then Return Nothing
            Dim Row = Table.Rows(0)
            Dim User As New CLS_USUARIO With {.ID = CInt(Row("ID")), .Login = Row("CLOGIN").ToString, .Nombre = Row("CNOMBRE").ToString, .Iniciales = Row("CINICIALES").ToString}
            If Not IsDBNull(Row("CGRUPO")) Then User.GroupsInfo.Add(New CLS_GROUP With {.Clave = Row("CGRUPO").ToString})
            Return User
        End Function

    End Class

    Public Class CLS_GROUP

        Public Property Clave As String

        ' Runs the query on the Minetra database and fills the group from its first row (ADM_GRUPOS: Codigo), or returns Nothing.
        Public Shared Function GetGroupDbMinetra(ByVal Query As String) As CLS_GROUP
            Dim Table = DataAccess.SqlHelper.ExecuteDatatable(Query, [GLOBAL].CONFIG_CORP.DbMinetraConnectionString)
            If Table.Rows.Count = 0 Then Return Nothing
            Return New CLS_GROUP With {.Clave = Table.Rows(0)("Codigo").ToString}
        End Function

    End Class

End Namespace
