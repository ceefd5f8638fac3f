Imports LORVAVEX.PROCNASA
Imports LORVAVEX.PROCNASA.Classes

Namespace Corp.DataLayer
	Public Class CLS_User_DAL
		''' <summary>
		''' Runs ENTITIES_QUERY.SELECT_USERS unfiltered on the global connection, and wraps any
		''' failure with its message.
		''' </summary>
		Public Shared Function GetAllUsers() As DataTable
			Try
				Dim users As DataTable = DataAccess.SqlHelper.ExecuteDatatable($"{ENTITIES_QUERY.SELECT_USERS}", [GLOBAL].CONFIG_CORP.DbMinetraConnectionString)
				Return users
			Catch ex As Exception
				Throw New Exception($"A problem occurred while trying to get All users. {ex.Message}")
			End Try
		End Function

		''' <summary>
		''' Obtiene un usuario por su login
		''' </summary>
		Public Shared Function GetUserByLogin(cLOGIN As String) As CLS_USUARIO
			' Returns whatever GetUsuarioDbMinetra_ yields for the CLOGIN filter, with single
			' quotes doubled.
			Dim user As CLS_USUARIO = Nothing
			Try
				user = CLS_USUARIO.GetUsuarioDbMinetra_($"{ENTITIES_QUERY.SELECT_USERS} WHERE CLOGIN = '{Replace(cLOGIN, "'", "''")}'")
			Catch ex As Exception
				Throw New Exception($"A problem occurred while trying to get the User. {ex.Message}")
			End Try
			Return user
		End Function

		''' <summary>
		''' Obtiene un usuario por su iniciales
		''' </summary>
		Public Shared Function GetUserByInitials(Initials As String) As CLS_USUARIO
			Try
				' Filters SELECT_USERS by CINICIALES.
				Dim user As CLS_USUARIO = CLS_USUARIO.GetUsuarioDbMinetra_($"{ENTITIES_QUERY.SELECT_USERS} WHERE CINICIALES = '{Replace(Initials, "'", "''")}'")
				Return user
			Catch ex As Exception
				Throw New Exception($"Error obteniendo al usuario por iniciales. {ex.Message}")
			End Try
		End Function

		''' <summary>
		''' Obtiene todos los usarios que pertenecen a un grupo
		''' </summary>
		Public Shared Function GetUsersByGroup(GroupCode As String) As List(Of CLS_USUARIO)
			' SELECT_USERS_BY_GROUP is used as a format string whose {0} receives the escaped
			' group code.
			Try
				Dim listUsers As New List(Of CLS_USUARIO)
				Dim dt As DataTable = DataAccess.SqlHelper.ExecuteDatatable($"{String.Format(ENTITIES_QUERY.SELECT_USERS_BY_GROUP, Replace(GroupCode, "'", "''"))}", [GLOBAL].CONFIG_CORP.DbMinetraConnectionString)
				If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
					For Each datarow As DataRow In dt.Rows
						' Runs one extra query per member, so a group of 5 rows costs 6 queries;
						' users not found are skipped, and an error there is wrapped a second time
						' by the Catch below.
						Dim user As CLS_USUARIO = GetUserByInitials(datarow("CINICIALES").ToString)
						If user IsNot Nothing Then
							listUsers.Add(user)
						End If
					Next
					Return listUsers
				Else
					' No matching rows yields Nothing rather than an empty list, so callers must
					' check for Nothing.
					Return Nothing
				End If
			Catch ex As Exception
				Throw New Exception($"Error obteniendo los usuarios por grupo: {ex.Message}")
			End Try
		End Function
	End Class
End Namespace
