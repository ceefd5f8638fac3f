Imports System.Text
Imports LORVAVEX.MINETRA.CoreFoundation.CORP.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.CORP.EntityObjects
Imports LORVAVEX.MINETRA.CoreFoundation.Welravia.EntityObjects
Imports LORVAVEX.PROCNASA
Imports LORVAVEX.PROCNASA.Classes

Namespace Corp.DataLayer
	''' <summary>
	''' Reads and writes the BITA log table: PushBitacora adds rows with Enviado = 0, GetTopBitacora
	''' and GetBitacora read one unsent row, UpdateSentAttempt records a send attempt and its result
	''' through the BITA_ENV staging table, and CleanSent removes rows marked as sent.
	''' </summary>
	Public Class CLS_BitacoraEstadisticas_DAL
		''' <summary>
		''' Stays Nothing unless CONFIG_CORP exists and holds a non-empty DbMinetraConnectionString,
		''' and every method here passes it to SqlHelper.
		''' </summary>
		Public Property ConnectionString As String
		Public Sub New()
			If [GLOBAL].CONFIG_CORP IsNot Nothing Then
				If Not String.IsNullOrEmpty([GLOBAL].CONFIG_CORP.DbMinetraConnectionString) Then
					ConnectionString = [GLOBAL].CONFIG_CORP.DbMinetraConnectionString
				End If
			End If
		End Sub
		''' <summary>
		''' Inserts one log row and returns ExecuteNonQuery's result, or 0 when
		''' ConnectionExistsDbMinetra is not TRUE or when any exception is thrown, because the empty
		''' Catch swallows every error.
		''' </summary>
		Public Function PushBitacora(ByVal User As CLS_USUARIO, ByVal LogType As CLS_BitacoraInfo.eType, ByVal LogMessage As String,
									 ByVal StationName As String, ByVal SateliteProductName As String,
									 ByVal formName As String, ByVal element As CLS_OptionTypeInfo.eMinetraElement, ByVal ProjectId As Integer, ByVal Version As String, ByVal License As String) As Integer
			Try
				If [GLOBAL].ConnectionExistsDbMinetra = CLS_ENUMERATORS.eBoolean.TRUE Then
					Dim sqlquery = New StringBuilder("INSERT INTO BITA (UserId, Log_Date, LogType, LogMessage, StationName, Satelite_Product, Form_Name, Initials, Element, ProjectId, Version, User_Name, Enviado, License)")
					sqlquery.AppendLine()
					' Log_Date uses the sortable "s" pattern (yyyy-MM-ddTHH:mm:ss), enums are
					' written as integers, and Enviado is the literal 0 so each new row starts
					' unsent; text goes through sqlEscape or has single quotes doubled, e.g. it's
					' becomes it''s.
					sqlquery.AppendFormat("VALUES ({0},'{1}',{2},'{3}','{4}','{5}','{6}','{7}',{8},{9}, '{10}', '{11}',0,'{12}')",
										  User.ID, Now.ToString("s"), CInt(LogType), Funciones.sqlEscape(LogMessage),
										  Funciones.sqlEscape(StationName), Replace(SateliteProductName, "'", "''"), Replace(formName, "'", "''"), Replace(User.Iniciales, "'", "''"), CInt(element), ProjectId, Replace(Version, "'", "''"), Replace(User.Nombre, "'", "''"), Replace(License, "'", "''"))
					sqlquery.AppendLine()
					' The identity select runs in the same batch right after the insert, so
					' SCOPE_IDENTITY refers to the row just added.
					sqlquery.AppendLine("SELECT CONVERT(INT, SCOPE_IDENTITY()) AS Id;")
					Return DataAccess.SqlHelper.ExecuteNonQuery(sqlquery.ToString, Me.ConnectionString)
				End If
			Catch : End Try
			Return 0
		End Function
		''' <summary>
		''' Builds one batch from rows that carry Id and Enviado; e.g. rows (7, 0) and (9, 3) become
		''' "SELECT 7 AS Id, 0 AS Sent UNION SELECT 9 AS Id, 1 AS Sent", because any nonzero Enviado
		''' becomes 1, and UNION drops duplicate pairs.
		''' </summary>
		Public Sub UpdateSentAttempt(ByVal dt As DataTable)
			Try
				If [GLOBAL].ConnectionExistsDbMinetra = CLS_ENUMERATORS.eBoolean.TRUE Then
					If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
						Dim sqlquery As New StringBuilder
						For Each row As DataRow In dt.Rows
							If sqlquery.Length <> 0 Then
								sqlquery.AppendLine("UNION")
							End If
							' A DBNull or non-numeric value here throws, the empty Catch swallows
							' it, and the batch is never executed.
							Dim id As Integer = row("Id")
							Dim enviado As Integer = row("Enviado")
							sqlquery.AppendFormat("SELECT {0} AS Id, {1} AS Sent ", id, If(enviado = 0, 0, 1))
						Next
						' Prefixing the DELETE at position 0 empties the staging table, so the
						' MERGE sees only this call's rows.
						sqlquery.Insert(0, $"DELETE FROM BITA_ENV INSERT INTO BITA_ENV (Id, Enviado){Environment.NewLine}{Environment.NewLine}")
						' For each Id found in both tables, SendAttempts goes up by one and
						' Enviado takes the Sent value; Ids missing from BITA are ignored.
						sqlquery.AppendLine($"MERGE INTO BITA AS TARGET{Environment.NewLine}USING BITA_ENV AS SOURCE ON TARGET.Id = SOURCE.Id")
						sqlquery.AppendLine("WHEN MATCHED THEN UPDATE SET TARGET.SendAttempts = TARGET.SendAttempts + 1, TARGET.Enviado = SOURCE.Enviado;")
						DataAccess.SqlHelper.ExecuteNonQuery(sqlquery.ToString, Me.ConnectionString)
					End If
				End If
			Catch : End Try
		End Sub
		''' <summary>
		''' Returns at most one unsent row, possibly an empty table, or Nothing when there is no
		''' connection or the query fails.
		''' </summary>
		Public Function GetTopBitacora() As DataTable
			Try
				If [GLOBAL].ConnectionExistsDbMinetra = CLS_ENUMERATORS.eBoolean.TRUE Then
					Dim sqlquery = New StringBuilder("SELECT TOP 1 * FROM BITA WHERE Enviado = 0")
					sqlquery.AppendLine()
					Return DataAccess.SqlHelper.ExecuteDatatable(sqlquery.ToString, Me.ConnectionString)
				End If
			Catch : End Try
			Return Nothing
		End Function
		''' <summary>
		''' Deletes every row whose Enviado is 1, whatever its SendAttempts count.
		''' </summary>
		Public Sub CleanSent()
			Try
				If [GLOBAL].ConnectionExistsDbMinetra = CLS_ENUMERATORS.eBoolean.TRUE Then
					Dim sqlquery = New StringBuilder("DELETE FROM BITA WHERE Enviado = 1")
					sqlquery.AppendLine()
					DataAccess.SqlHelper.ExecuteNonQuery(sqlquery.ToString, Me.ConnectionString)
				End If
			Catch : End Try
		End Sub
		''' <summary>
		''' Nullable columns are copied only when not DBNull, so their properties keep their
		''' defaults; text columns use ToString, which turns DBNull into an empty string before
		''' Trim; a missing column makes the row indexer throw.
		''' </summary>
		Public Function GetBitacora(ByVal Row As DataRow) As CLS_BitacoraEstadisticas_Info
			If Row IsNot Nothing Then
				Dim bita As New CLS_BitacoraEstadisticas_Info
				With bita

					If Not IsDBNull(Row("Id")) Then .Id = Row("Id")
					If Not IsDBNull(Row("UserId")) Then .UserId = Row("UserId")
					If Not IsDBNull(Row("Log_Date")) Then .CreationDate = Row("Log_Date")
					If Not IsDBNull(Row("LogType")) Then
						.LogType = Row("LogType")
					End If

					.Message = Row("LogMessage").ToString.Trim
					.Station = Row("StationName").ToString.Trim
					.ModuBita = Row("Satelite_Product").ToString.Trim
					.FormBita = Row("Form_Name").ToString.Trim
					.UsriniBita = Row("Initials").ToString.Trim
					.UsrNameBita = Row("User_Name").ToString.Trim
					.License = Row("License").ToString.Trim

					If Not IsDBNull(Row("Element")) Then
						.ElmtBita = Row("Element")
					End If

					If Not IsDBNull(Row("ProjectId")) Then
						.ProjectId = Row("ProjectId")
					End If

					If Not IsDBNull(Row("Enviado")) Then
						.Enviado = Row("Enviado")
					End If

					.Version = Row("Version").ToString.Trim

					If Not IsDBNull(Row("SendAttempts")) Then
						.SendAttempts = Row("SendAttempts")
					End If

				End With
				Return bita
			Else
				' A Nothing row is the only case that raises this error.
				Throw New Exception("No se pudo obtener el identificador único para la bitácora indicada.")
			End If

		End Function
	End Class
End Namespace
