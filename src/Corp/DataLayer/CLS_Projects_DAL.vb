Imports System.Text
Imports LORVAVEX.PROCNASA

Namespace Corp.DataLayer
	Public Class CLS_Projects_DAL

		''' <summary>
		''' A non-blank connectionString takes precedence; otherwise the global connection is used
		''' unless the flag equals FALSE, so any other value still queries.
		''' </summary>
		Public Shared Function GetProjects(Optional connectionString As String = Nothing) As DataTable
			Try
				Dim SqlQuery = "SELECT *	FROM PROYECTOS"
				Dim dt As New DataTable
				If Not String.IsNullOrWhiteSpace(connectionString) Then
					dt = DataAccess.SqlHelper.ExecuteDatatable(SqlQuery, connectionString)
				ElseIf [GLOBAL].ConnectionExistsDbMinetra <> CLS_ENUMERATORS.eBoolean.FALSE Then
					dt = DataAccess.SqlHelper.ExecuteDatatable(SqlQuery, [GLOBAL].CONFIG_CORP.DbMinetraConnectionString)
				End If
				' If neither branch ran, dt is still the empty table created above, so it returns
				' Nothing, exactly as for a query with no rows.
				If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
					Return dt
				Else
					Return Nothing
				End If
			Catch ex As Exception
				' The original exception is not kept as InnerException; only its message is
				' appended.
				Throw New Exception($"Error recuperando el inventario completo de proyectos. {ex.Message}")
			End Try
		End Function
		''' <summary>
		''' Uses the global connection string without checking ConnectionExistsDbMinetra, returns
		''' Nothing when no project matches, and rethrows errors carrying only the message.
		''' </summary>
		Public Shared Function GetProject(ProjectId As Integer) As DataTable
			Try
				Dim dt As DataTable = DataAccess.SqlHelper.ExecuteDatatable(String.Format("SELECT * FROM PROYECTOS WHERE Proyecto_id = {0}", ProjectId), [GLOBAL].CONFIG_CORP.DbMinetraConnectionString)
				If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
					Return dt
				Else
					Return Nothing
				End If
			Catch ex As Exception
				Throw New Exception(Format("{0}", ex.Message))
			End Try
		End Function

		''' <summary>
		''' Same as the overload above, but with the caller's connection string.
		''' </summary>
		Public Shared Function GetProject(ProjectId As Integer, ConnectionString As String) As DataTable
			Try
				Dim dt As DataTable = DataAccess.SqlHelper.ExecuteDatatable(String.Format("SELECT * FROM PROYECTOS WHERE Proyecto_id = {0}", ProjectId), ConnectionString)

				If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
					Return dt
				Else
					Return Nothing
				End If
			Catch ex As Exception
				Throw New Exception(Format("{0}", ex.Message))
			End Try
		End Function


		''' <summary>
		''' Matches rows whose PROYECTO equals SerialKey, and returns Nothing when the connection
		''' flag is not TRUE or the key is blank.
		''' </summary>
		Public Shared Function GetProjectsDbMinetra(SerialKey As String) As DataTable
			Try
				If ([GLOBAL].ConnectionExistsDbMinetra = CLS_ENUMERATORS.eBoolean.TRUE) AndAlso Not String.IsNullOrWhiteSpace(SerialKey) Then
					Dim selectProjects As New StringBuilder
					selectProjects.AppendFormat("{0} WHERE PROYECTO = '{1}'", ENTITIES_QUERY.SELECT_PROYECTOS, Replace(SerialKey, "'", "''"))
					Dim dtProjects As DataTable = DataAccess.SqlHelper.ExecuteDatatable(selectProjects.ToString, [GLOBAL].CONFIG_CORP.DbMinetraConnectionString)
					' Unlike the other lookups, an empty result table is returned as is rather
					' than as Nothing.
					If dtProjects IsNot Nothing Then
						If dtProjects.Columns.Contains("PROYECTO_ID") Then
							' The primary key on PROYECTO_ID lets callers use Rows.Find by project
							' id.
							dtProjects.PrimaryKey = {dtProjects.Columns("PROYECTO_ID")}
						End If
						Return dtProjects
					End If
				End If
			Catch ex As Exception
				Throw New Exception(Format("{0}", ex.Message))
			End Try
			Return Nothing
		End Function
		''' <summary>
		''' Returns the query result unchanged, so it may be an empty table, and Nothing when the
		''' flag is not TRUE or Clave is blank.
		''' </summary>
		Public Shared Function GetProjectByClave(Clave As String) As DataTable
			Try
				If ([GLOBAL].ConnectionExistsDbMinetra = CLS_ENUMERATORS.eBoolean.TRUE) AndAlso Not String.IsNullOrWhiteSpace(Clave) Then
					Dim dtProjects As DataTable = DataAccess.SqlHelper.ExecuteDatatable(String.Format("SELECT *	FROM PROYECTOS WHERE PROYECTO = '{0}'", Replace(Clave, "'", "''")), [GLOBAL].CONFIG_CORP.DbMinetraConnectionString)
					Return dtProjects
				End If
				Return Nothing
			Catch ex As Exception
				Throw New Exception(String.Format("El proyecto a desbloquear no ha sido encontrado: {0}", ex.Message))
			End Try
		End Function
	End Class
End Namespace
