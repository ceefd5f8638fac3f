' Loads, saves and searches database connection records, each stored as one row in a table whose
' name is looked up from the book name at query time. Lookups by id, by program and section, or by
' a partly filled example object build SQL text from resource format strings, and each result row
' goes through the row-based GetEntityObject, the single place where columns map onto
' CLS_DatabaseConnectionInfo. Insert and Update send matching column lists to Functions helpers
' keyed by the same book name. Only the instance lookup uses the instance ConnectionString; the
' shared reads use the system connection string from the global configuration. Failures are
' written to the console and rethrown, except in Update, which returns -1.
Imports LORVAVEX.PROCNASA
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.InternalBooks
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.InternalBooks.CLS_DatabaseConnectionInfo


Namespace eBOOK.DataLayer.InternalBooks
	Public Class CLS_DatabaseConnection

#Region "Declarations"
		''' <summary>
		''' Key for resolving the backing table name and for the insert and update helpers; changing
		''' it points every method at a different table.
		''' </summary>
		Public Const BookName As String = "iDBConnection"
#End Region

#Region "Properties"
		''' <summary>
		''' ConnectionString stays Nothing when no configuration or system connection string exists,
		''' so the instance lookup then needs a caller to set it first.
		''' </summary>
		Public Sub New()
			If [GLOBAL].CONFIG IsNot Nothing Then
				If Not String.IsNullOrEmpty([GLOBAL].CONFIG.SystemConnectionString) Then
					ConnectionString = [GLOBAL].CONFIG.SystemConnectionString
				End If
			End If
		End Sub

		Public Property ConnectionString As String

#End Region

#Region "Methods"
		''' <summary>
		''' Returns Nothing when the table name is blank or no row matches; if several rows match,
		''' only the first is mapped.
		''' </summary>
		Public Shared Function GetEntityObject(Id As Long) As CLS_DatabaseConnectionInfo
			Dim retVal As CLS_DatabaseConnectionInfo = Nothing
			Try
				Dim objBook As New CLS_MAESTRA
				Dim sTablename As String = objBook.GetHeaderTableName(BookName)
				If sTablename IsNot Nothing AndAlso sTablename.Trim() <> String.Empty Then
					' The Long id goes straight into the format string, so no escaping step is
					' applied here.
					Dim dtResults = CoreFoundation.Common.DataLayer.DataAccess.SQL.SQLDisconectedSchema.ExecuteDatatable(String.Format(My.Resources.SELECT_FROM_WHERE, sTablename, Functions.ID_, Id), [GLOBAL].CONFIG.SystemConnectionString)
					If dtResults IsNot Nothing AndAlso dtResults.Rows.Count > 0 Then
						retVal = GetEntityObject(dtResults.Rows(0))
					End If
				End If

			Catch ex As Exception
				Console.WriteLine(String.Format(My.Resources.GET_ENTITY_OBJ_MSG_ERROR, ex.Message))
				Throw ex
			End Try
			Return retVal
		End Function

		''' <summary>
		''' Needs ConnectionString set, because it is used both for the table-name lookup and for
		''' the query itself. Program and section names go through sqlEscape before they are placed
		''' in the SQL text.
		''' </summary>
		Public Function GetEntityObject(ProgramName As String, SectionName As String) As CLS_DatabaseConnectionInfo
			Dim retVal As CLS_DatabaseConnectionInfo = Nothing
			Try
				Dim objBook As New CLS_MAESTRA
				' Points the table-name lookup at the same database the query will run against,
				' unlike the shared id lookup, which leaves the lookup object unconfigured.
				objBook.ConnectionString = Me.ConnectionString
				Dim sTablename As String = objBook.GetHeaderTableName(BookName)
				Dim tempconnstr As String = Me.ConnectionString
				If sTablename IsNot Nothing AndAlso sTablename.Trim <> String.Empty Then
					Dim ssql As New Text.StringBuilder
					ssql.AppendLine(String.Format(My.Resources.GET_ENTITY_WITHPARS_SQL, sTablename))
					ssql.AppendLine(String.Format(My.Resources.GET_ENTITY_WITHPARS_SQL_WHERECON, Functions.PROGRAMNAME_, Funciones.sqlEscape(ProgramName)))
					' The id column name is the third argument to this format string, after the
					' section column and its value.
					ssql.AppendLine(String.Format(My.Resources.GET_ENTITY_WITHPARS_SQL_ANDCON, Functions.SECTIONNAME_, Funciones.sqlEscape(SectionName), Functions.ID_))
					Dim dtresults = CoreFoundation.Common.DataLayer.DataAccess.SQL.SQLDisconectedSchema.ExecuteDatatable(ssql.ToString, tempconnstr)
					If dtresults IsNot Nothing AndAlso dtresults.Rows.Count > 0 Then
						retVal = GetEntityObject(dtresults.Rows(0))
					End If
				End If
			Catch ex As Exception
				Console.WriteLine(String.Format(My.Resources.GET_ENTITY_OBJ_MSG_ERROR, ex.Message))
				Throw ex
			End Try
			Return retVal
		End Function

		''' <summary>
		''' Id and type keep their defaults when their cells are DBNull. The text columns use
		''' ToString, so DBNull becomes an empty string rather than Nothing. A Nothing row is raised
		''' inside the Try, so it is logged once and then rethrown.
		''' </summary>
		Public Shared Function GetEntityObject(Row As DataRow) As CLS_DatabaseConnectionInfo
			Dim retVal As CLS_DatabaseConnectionInfo
			Try
				retVal = New CLS_DatabaseConnectionInfo()
				If Row IsNot Nothing Then
					With retVal
						If Not IsDBNull(Row.Item(Functions.ID_)) Then
							' CInt throws OverflowException if the stored id is outside the Int32
							' range.
							.Id = CInt(Row.Item(Functions.ID_))
						End If


						.Database = Row.Item(Functions.DATABASE_NAME_).ToString().Trim()

						If Not IsDBNull(Row.Item(Functions.DATABASETYPE_)) Then
							' Any stored integer is accepted, including one that matches no
							' eDatabaseType member; GetConnectionString would then return an empty
							' string.
							.DatabaseType = CType(CInt(Row.Item(Functions.DATABASETYPE_)), eDatabaseType)
						End If
						.Password = Row.Item(Functions.DATABASE_PASSWORD_).ToString().Trim()
						.ProgramName = Row.Item(Functions.PROGRAMNAME_).ToString().Trim()
						.ProgramSectionName = Row.Item(Functions.SECTIONNAME_).ToString().Trim()
						.Server = Row.Item(Functions.SERVER_NAME_).ToString().Trim()
						.UserName = Row.Item(Functions.USER_NAME_).ToString().Trim()
					End With
				Else
					Throw New Exception(My.Resources.GET_ENTITY_OBJ_MSG_ERROR_NULL)
				End If
			Catch ex As Exception
				Console.WriteLine(String.Format(My.Resources.GET_ENTITY_OBJ_MSG_ERROR, ex.Message))
				Throw ex
			End Try
			Return retVal
		End Function

		''' <summary>
		''' Id is left out, so its value comes from the storage side. The returned integer is
		''' whatever InsertinBook reports.
		''' </summary>
		Public Shared Function Insert(ConnInfo As CLS_DatabaseConnectionInfo) As Integer
			Dim retVal As Integer
			Try
				Dim listaCampos As New List(Of CoreFoundation.Common.DataLayer.CLS_FieldValues)
				With ConnInfo
					listaCampos.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(Functions.DATABASE_NAME_, .Database, FieldType.Texto))
					' In VB, CStr on an enum yields its underlying number, which matches the
					' integer that GetEntityObject casts back when it reads the row.
					listaCampos.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(Functions.DATABASETYPE_, CStr(.DatabaseType), FieldType.Numero))
					listaCampos.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(Functions.DATABASE_PASSWORD_, .Password, FieldType.Texto))
					listaCampos.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(Functions.PROGRAMNAME_, .ProgramName, FieldType.Texto))
					listaCampos.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(Functions.SECTIONNAME_, .ProgramSectionName, FieldType.Texto))
					listaCampos.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(Functions.SERVER_NAME_, .Server, FieldType.Texto))
					listaCampos.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(Functions.USER_NAME_, .UserName, FieldType.Texto))
				End With
				retVal = Functions.InsertinBook(BookName, listaCampos, Nothing)
			Catch ex As Exception
				Console.WriteLine(String.Format(My.Resources.INSERT_ENTITY_OBJ_MSG_ERROR, ex.Message))
				Throw ex
			End Try
			Return retVal
		End Function

		''' <summary>
		''' Unlike the other methods, a failure returns -1 instead of throwing, so callers must
		''' check the result. Id is sent both as a field and as the row key.
		''' </summary>
		Public Shared Function Update(ConnInfo As CLS_DatabaseConnectionInfo) As Long
			Dim retVal As Long
			Try
				Dim listaCampos As New List(Of CoreFoundation.Common.DataLayer.CLS_FieldValues)
				With ConnInfo
					listaCampos.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(Functions.ID_, CStr(.Id), FieldType.Numero))
					listaCampos.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(Functions.DATABASE_NAME_, .Database, FieldType.Texto))
					listaCampos.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(Functions.DATABASETYPE_, CStr(.DatabaseType), FieldType.Numero))
					listaCampos.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(Functions.DATABASE_PASSWORD_, .Password, FieldType.Texto))
					listaCampos.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(Functions.PROGRAMNAME_, .ProgramName, FieldType.Texto))
					listaCampos.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(Functions.SECTIONNAME_, .ProgramSectionName, FieldType.Texto))
					listaCampos.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(Functions.SERVER_NAME_, .Server, FieldType.Texto))
					listaCampos.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues(Functions.USER_NAME_, .UserName, FieldType.Texto))
					retVal = Functions.UpdateinBook(BookName, listaCampos, Nothing, .Id)
				End With
			Catch ex As Exception
				Console.WriteLine(String.Format(My.Resources.UPDATE_ENTITY_OBJ_MSG_ERROR, ex.Message))
				retVal = -1
			End Try
			Return retVal
		End Function

		''' <summary>
		''' Only SQLServer produces a string; any other type returns an empty string without an
		''' error. A Nothing argument raises an exception that is wrapped in the Catch like any
		''' other failure.
		''' </summary>
		Public Shared Function GetConnectionString(ConnInfo As CLS_DatabaseConnectionInfo) As String
			Dim retVal As String = String.Empty
			Try
				If ConnInfo IsNot Nothing Then
					With ConnInfo
						Select Case .DatabaseType
							Case eDatabaseType.SQLServer
								retVal = LORVAVEX.PROCNASA.DataAccess.SqlHelper.BuildSQLConnectionString(.Server, .UserName, .Password, .Database)
						End Select
					End With
				Else
					Throw New Exception(My.Resources.GET_CONN_STR)
				End If

			Catch ex As Exception
				Dim msg As String = String.Format(My.Resources.GET_CONN_STR_MSG_ERROR, ex.Message)
				Console.WriteLine(msg)
				' The caller receives a plain Exception whose message embeds the original one, so
				' the original exception type is lost.
				Throw New Exception(msg)
			End Try
			Return retVal
		End Function

		''' <summary>
		''' Query by example: each field whose trimmed, upper-cased value differs from a freshly
		''' constructed CLS_DatabaseConnectionInfo becomes one condition. For example, setting only
		''' ProgramName to Billing and Server to SRV1 gives two conditions joined by SQL_AND.
		''' Comparison ignores case and surrounding spaces, and a field set to its default value
		''' cannot be filtered on. Returns Nothing rather than an empty list when nothing matches.
		''' </summary>
		Public Shared Function FindBy(ConnString As CLS_DatabaseConnectionInfo) As List(Of CLS_DatabaseConnectionInfo)
			Dim retVal As List(Of CLS_DatabaseConnectionInfo) = Nothing
			Try
				If ConnString IsNot Nothing Then
					' Resolves the table through Functions, not CLS_MAESTRA as the other lookups
					' do; a blank result raises TABLE_NO_FOUND instead of returning Nothing.
					Dim strtablename As String = Functions.GetHeaderTableName(BookName)
					If Not String.IsNullOrEmpty(strtablename) Then
						Dim dtresults As DataTable
						Dim objConnInfo As New CLS_DatabaseConnectionInfo
						Dim sbSQL As New Text.StringBuilder
						With ConnString
							If .Database.Trim.ToUpper <> objConnInfo.Database.Trim.ToUpper Then
								' SQL_AND is added only when some condition is already present, so
								' the first condition has no leading separator.
								If sbSQL.ToString.Trim <> String.Empty Then
									sbSQL.Append(My.Resources.SQL_AND)
								End If
								sbSQL.Append(String.Format(My.Resources.SQL_AND_CON, Functions.DATABASE_NAME_, Funciones.sqlEscape(.Database)))
							End If
							If .DatabaseType <> objConnInfo.DatabaseType Then
								If sbSQL.ToString.Trim <> String.Empty Then
									sbSQL.Append(My.Resources.SQL_AND)
								End If
								sbSQL.Append(String.Format(My.Resources.SQL_AND_INT_CON, Functions.DATABASETYPE_, Funciones.sqlEscape(CStr(.DatabaseType))))
							End If
							If .Id <> objConnInfo.Id Then
								If sbSQL.ToString.Trim <> String.Empty Then
									sbSQL.Append(My.Resources.SQL_AND)
								End If
								sbSQL.Append(String.Format(My.Resources.SQL_AND_INT_CON, Functions.ID_, Funciones.sqlEscape(CStr(.Id))))
							End If
							If .Password.Trim.ToUpper <> objConnInfo.Password.Trim.ToUpper Then
								If sbSQL.ToString.Trim <> String.Empty Then
									sbSQL.Append(My.Resources.SQL_AND)
								End If
								sbSQL.Append(String.Format(My.Resources.SQL_AND_CON, Functions.DATABASE_PASSWORD_, Funciones.sqlEscape(.Password)))
							End If
							If .ProgramName.Trim.ToUpper <> objConnInfo.ProgramName.Trim.ToUpper Then
								If sbSQL.ToString.Trim <> String.Empty Then
									sbSQL.Append(My.Resources.SQL_AND)
								End If
								sbSQL.Append(String.Format(My.Resources.SQL_AND_CON, Functions.PROGRAMNAME_, Funciones.sqlEscape(.ProgramName)))
							End If
							If .ProgramSectionName.Trim.ToUpper <> objConnInfo.ProgramSectionName.Trim.ToUpper Then
								If sbSQL.ToString.Trim <> String.Empty Then
									sbSQL.Append(My.Resources.SQL_AND)
								End If
								sbSQL.Append(String.Format(My.Resources.SQL_AND_CON, Functions.SECTIONNAME_, Funciones.sqlEscape(.ProgramSectionName)))
							End If
							If .Server.Trim.ToUpper <> objConnInfo.Server.Trim.ToUpper Then
								If sbSQL.ToString.Trim <> String.Empty Then
									sbSQL.Append(My.Resources.SQL_AND)
								End If
								sbSQL.Append(String.Format(My.Resources.SQL_AND_CON, Functions.SERVER_NAME_, Funciones.sqlEscape(.Server)))
							End If
							If .UserName.Trim.ToUpper <> objConnInfo.UserName.Trim.ToUpper Then
								If sbSQL.ToString.Trim <> String.Empty Then
									sbSQL.Append(My.Resources.SQL_AND)
								End If
								sbSQL.Append(String.Format(My.Resources.SQL_AND_CON, Functions.USER_NAME_, Funciones.sqlEscape(.UserName)))
							End If
						End With
						' With at least one condition, SQL_AND goes before the ordering fragment.
						' With none, the ordering fragment alone fills the second placeholder of
						' SELECT_FROM_WHERE_STR.
						If sbSQL.ToString.Trim <> String.Empty Then
							sbSQL.Append(My.Resources.SQL_AND)
						End If
						sbSQL.Append(String.Format(My.Resources.ORDER_BY_FIELD, Functions.ID_))
						dtresults = CoreFoundation.Common.DataLayer.DataAccess.SQL.SQLDisconectedSchema.ExecuteDatatable(String.Format(My.Resources.SELECT_FROM_WHERE_STR, strtablename, sbSQL.ToString), [GLOBAL].CONFIG.SystemConnectionString)

						If dtresults IsNot Nothing AndAlso dtresults.Rows.Count > 0 Then
							Dim objList As New List(Of CLS_DatabaseConnectionInfo)
							' Each row goes through the shared row mapper, so a bad row stops the
							' whole search with an exception instead of being skipped.
							For Each dRow As DataRow In dtresults.Rows
								objList.Add(GetEntityObject(dRow))
							Next
							retVal = objList
						End If
					Else
						Throw New Exception(String.Format(My.Resources.TABLE_NO_FOUND, BookName))
					End If
				Else
					Throw New Exception(My.Resources.MESSAGE_FIRST_ERROR_OBJECT_NOTINIT)
				End If
			Catch ex As Exception
				Dim msg As String = String.Format(My.Resources.SEARCH_ENTITY_OBJ_MSG_ERROR, ex.Message)
				Console.WriteLine(msg)
				Throw New Exception(msg)
			End Try
			Return retVal
		End Function

#End Region
	End Class
End Namespace
