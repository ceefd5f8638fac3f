Imports System.Data
Imports System.Data.SqlClient

Namespace eBOOK.DataLayer.DefaultBooks
''' <summary>
''' Class which implements the functionality for handling "Estado" dataset.
''' </summary>
Public Class State
	''' <summary>
	''' Book name to which this class instances apply.
	''' </summary>
	Public Const BookName As String = "eEstate"

	''' <summary>
	''' Stores the value for the state id
	''' </summary>
	Protected m_Id As Integer

	''' <summary>
	''' Name field which stores final name for this state.
	''' </summary>
	Protected m_Name05 As String = String.Empty

	''' <summary>
	''' Final and abbreviated name of this state.
	''' </summary>
	Protected m_Abbreviation05 As String = String.Empty

	'''<summary>
	''' Name of the first neme field in database for this dataset.
	''' </summary>
	Public Shared NameField As String = LanguageManager05.GetInstance().GetItem(1334)

	''' <summary>
	''' Final and abbreviated name of states
	''' </summary>
	Public Shared AbbreviationField As String = LanguageManager05.GetInstance.GetItem(1335)

	''' <summary>
	''' Country Id filter
	''' </summary>
	Public Shared CountryIdField As String = LanguageManager05.GetInstance.GetItem(48997)

	''' <summary>
	''' Initializes a new instance of "State" clas.
	''' </summary>
	Public Sub New()
		MyBase.New()
	End Sub
	''' <summary>
	''' Initializes a new instance of "State" clas.
	''' </summary>
	''' <param name="Id" type="integer">
	''' 	<para>
	''' Id of this state/delegation.
	''' 	</para>
	''' </param>
	Public Sub New(ByVal Id As Integer)
		MyBase.New()
		' The load runs inside the constructor, so any database error escapes from New.
		GetData(Id)
	End Sub
	''' <summary>
	''' Initializes a new instance of "State" clas.
	''' </summary>
	''' <param name="Row" type="System.Data.DataRow">
	''' 	<para>
	''' Row which data will be loaded into this instance.
	''' 	</para>
	''' </param>
	Public Sub New(ByVal Row As DataRow)
		MyBase.New()
		GetData(Row)
	End Sub

	''' <summary>
	''' Id of current state, autonumeric column.
	''' </summary>
	''' <value></value>
	''' <returns></returns>
	Public Property Id() As Integer
		Get
			Return m_Id
		End Get
		Set(ByVal Value As Integer)
			m_Id = Value
		End Set
	End Property

	''' <summary>
	''' Gets or Sets the name of this state.
	''' </summary>
	''' <value></value>
	''' <returns></returns>
	Public Property Name05() As String
		Get
			Return m_Name05
		End Get
		Set(ByVal Value As String)
			m_Name05 = Value
		End Set
	End Property

	''' <summary>
	''' Gets or Sets the abbreviation of this state.
	''' </summary>
	''' <value></value>
	''' <returns></returns>
	Public Property Abbreviation05() As String
		Get
			Return m_Abbreviation05
		End Get
		Set(ByVal Value As String)
			m_Abbreviation05 = Value
		End Set
	End Property

	''' <summary>
	''' Gets or Sets the country id into which this state is.
	''' </summary>
	''' <value></value>
	''' <returns></returns>
	Public Property CountryId05 As Integer

	''' <summary>
	''' Retrieves all data that conforms the current state from the database and
	''' then sotres to this instance.
	''' </summary>
	''' <param name="Id" type="integer">
	''' 	<para>
	''' Id of state which data will be retrieved from database.
	''' 	</para>
	''' </param>
	''' <remarks>
	''' </remarks>
	''' <seealso>GetData(System.Data.DataRow)</seealso>
	Protected Overridable Sub GetData(ByVal Id As Integer)

		Try

			Dim EstadoTable As String = Functions.GetHeaderTableName(LanguageManager05.GetInstance().GetItem(1180))

			If Not EstadoTable Is Nothing AndAlso Not EstadoTable.Trim() = String.Empty Then

				' The Id is an Integer and is formatted directly into the query text.
				Dim dt As DataTable = LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.DataAccess.SQL.SQLDisconectedSchema.ExecuteDatatable(String.Format(LanguageManager05.GetInstance.GetItem(1186), EstadoTable, Id), LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
				' When the table name is blank or no row matches, the instance keeps its current
				' values and no error is raised. New(Id) then yields a State with Id 0.
				If Not dt Is Nothing AndAlso dt.Rows.Count > 0 Then
					GetData(dt.Rows(0))
				End If

			End If

		Catch ex As Exception

			System.Console.WriteLine(LanguageManager05.GetInstance.GetItem(1209) + ex.Message)
			Throw ex
		End Try

	End Sub
	''' <summary>
	''' Retrieves all data that conforms the current state.
	''' </summary>
	''' <param name="Row" type="System.Data.DataRow">
	''' 	<para>
	''' Data row which will be loaded and assigned to this instance.
	''' 	</para>
	''' </param>
	''' <remarks>
	''' GetData could be implemented to load data from and specific source as OLD dataset
	''' or other one (conciliation) as long as the parameter passed is from the expected
	''' source and not from other source.
	''' </remarks>
	Protected Overridable Sub GetData(ByVal Row As DataRow)

		Try

			If Not Row Is Nothing Then

				' Id and CountryId05 are assigned only when the column is not DBNull, so a null
				' keeps the current value. Every mapped column must exist in the row, or the
				' indexer throws.
				If Not IsDBNull(Row(LanguageManager05.GetInstance().GetItem(1175))) Then
					Me.Id = Row(LanguageManager05.GetInstance().GetItem(1175))
				End If
				' DBNull.ToString gives an empty string, so a null name or abbreviation loads as
				' empty instead of failing.
				Me.Name05 = Row(NameField).ToString.Trim
				Me.Abbreviation05 = Row(AbbreviationField).ToString.Trim

				If Not IsDBNull(Row(CountryIdField)) Then
					Me.CountryId05 = Row(CountryIdField)
				End If

			End If

		Catch ex As Exception
			Dim msg As String = LanguageManager05.GetInstance.GetItem(1209) + ex.Message
			System.Console.WriteLine(msg)
			' Callers see a plain Exception holding only the message, whatever the original
			' exception type was.
			Throw New Exception(msg)
		End Try

	End Sub

	''' <summary>
	''' Function which inserts current data into database.
	''' </summary>
	''' <returns> Returns the number of affected rows on database.</returns>
	Public Overridable Function Insert() As Integer

		Try

			' The Id is not in the field list, and Me.Id is not updated after the insert. A later
			' Update on this instance still uses the Id it had before.
			Dim listFieldValues As New List(Of LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.CLS_FieldValues)
			listFieldValues.Add(New LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.CLS_FieldValues(NameField, Me.Name05, ModEnums.FieldType.Texto))
			listFieldValues.Add(New LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.CLS_FieldValues(AbbreviationField, Me.Abbreviation05, ModEnums.FieldType.Clave))
			listFieldValues.Add(New LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.CLS_FieldValues(CountryIdField, Me.CountryId05, ModEnums.FieldType.Numero))

			'Insert header getting the queries list.
			Dim rowsAffected As Integer = Functions.InsertinBook(LanguageManager05.GetInstance().GetItem(1180), listFieldValues, Nothing)

			Return rowsAffected
		Catch ex As Exception
			Console.WriteLine(LanguageManager05.GetInstance.GetItem(1202) + ex.TargetSite.Name + LanguageManager05.GetInstance.GetItem(1210) + ex.Message)
			Throw ex
		End Try

	End Function
	''' <summary>
	''' Function which updates current data into database.
	''' </summary>
	''' <returns> Returns the number of affected rows on database, otherwise -1 is returned when unsuccessful.</returns>
	Public Overridable Function Update() As Integer

		Try


			Dim listFieldValues As New List(Of LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.CLS_FieldValues)

			' The Id goes both into the field list and into the key argument below. On a default
			' or unloaded instance that Id is 0.
			listFieldValues.Add(New LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.CLS_FieldValues(LanguageManager05.GetInstance().GetItem(1175), Me.m_Id, ModEnums.FieldType.Numero))
			listFieldValues.Add(New LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.CLS_FieldValues(NameField, Me.Name05, ModEnums.FieldType.Texto))
			listFieldValues.Add(New LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.CLS_FieldValues(AbbreviationField, Me.Abbreviation05, ModEnums.FieldType.Clave))
			listFieldValues.Add(New LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.CLS_FieldValues(CountryIdField, Me.CountryId05, ModEnums.FieldType.Numero))

			'Update header by getting the queries list.
			Dim rowsAffected As Integer = Functions.UpdateinBook(LanguageManager05.GetInstance().GetItem(1180), listFieldValues, Nothing, Me.m_Id)

			Return rowsAffected

		Catch ex As Exception
			Console.WriteLine(LanguageManager05.GetInstance.GetItem(1203) + ex.TargetSite.Name + LanguageManager05.GetInstance.GetItem(1210) + ex.Message)
			' Unlike Insert, errors here are logged and turned into -1 instead of being thrown, so
			' callers must check the return value.
			Return -1
		End Try

	End Function

	''' <summary>
	''' Shared function which finds all instances of "State" that match
	''' with the un-default values of state in foreground.
	''' </summary>
	''' <param name="Estate" type="Estado">
	''' 	<para>
	''' Instance of state that contains at least one or more un-default fields.
	''' 	</para>
	''' </param>
	''' <returns>Returns a list of founds</returns>
	Public Shared Function FindBy(ByVal Estate As State) As List(Of State)

		Try

			If Not Estate Is Nothing Then

				Dim tableName As String = Functions.GetHeaderTableName(LanguageManager05.GetInstance.GetItem(1180))

				If Not String.IsNullOrEmpty(tableName) Then

					' The parameterless constructor does no database access, so this instance only
					' supplies the default values to compare against.
					Dim EstadoDefault As New State()
					Dim whereClause As New System.Text.StringBuilder()

					With Estate

						' Each criterion is compared with a fresh default State (Id 0, empty
						' abbreviation and name, country 0). Those values mean "not set" and can
						' never be searched for.
						If Not .Id = EstadoDefault.Id Then

							' The separator item is added only once a condition is already in the
							' clause, so the first condition never has a leading separator.
							If Not whereClause.ToString().Trim() = String.Empty Then
								whereClause.Append(LanguageManager05.GetInstance.GetItem(1189))
							End If
							' Id and country id are Integers and are formatted straight into the
							' clause without quoting.
							whereClause.AppendFormat(LanguageManager05.GetInstance.GetItem(1187), LanguageManager05.GetInstance().GetItem(1175), .Id)

						End If

						' Abbreviation05 and Name05 must not be Nothing here, because Trim on
						' Nothing throws and the whole search fails. A value that trims to empty
						' counts as unset, whatever its case.
						If Not .Abbreviation05.Trim().ToUpper() = EstadoDefault.Abbreviation05.Trim().ToUpper() Then

							If Not whereClause.ToString().Trim() = String.Empty Then
								whereClause.Append(LanguageManager05.GetInstance.GetItem(1189))
							End If
							' Single quotes are doubled so the value stays inside its SQL literal,
							' e.g. a'b becomes a''b.
							whereClause.AppendFormat(LanguageManager05.GetInstance.GetItem(1190), AbbreviationField, .Abbreviation05.Replace("'", "''"))

						End If

						If Not .Name05.Trim().ToUpper() = EstadoDefault.Name05.Trim.ToUpper() Then

							If Not whereClause.ToString().Trim() = String.Empty Then
								whereClause.Append(LanguageManager05.GetInstance.GetItem(1189))
							End If
							whereClause.AppendFormat(LanguageManager05.GetInstance.GetItem(1190), NameField, .Name05.Replace("'", "''"))

						End If

						If Not .CountryId05 = EstadoDefault.CountryId05 Then

							If Not whereClause.ToString().Trim() = String.Empty Then
								whereClause.Append(LanguageManager05.GetInstance.GetItem(1189))
							End If
							whereClause.AppendFormat(LanguageManager05.GetInstance.GetItem(1187), CountryIdField, .CountryId05)

						End If

					End With 'Estado

					'Build final where clause if clause is not empty
					If Not whereClause.ToString.Trim = String.Empty Then
						' A different closing item is appended when no criterion was set, so the
						' query text is completed either way.
						whereClause.Append(LanguageManager05.GetInstance.GetItem(1217))
					Else
						whereClause.Append(LanguageManager05.GetInstance.GetItem(1215))
					End If

					Dim dt As DataTable = LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.DataAccess.SQL.SQLDisconectedSchema.ExecuteDatatable(String.Format(LanguageManager05.GetInstance.GetItem(1198), tableName, whereClause, NameField), LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
					' When no rows come back, the function runs to its end without a Return and
					' yields Nothing rather than an empty list. The same happens when Estate is
					' Nothing.
					If Not dt Is Nothing AndAlso dt.Rows.Count > 0 Then
						Dim result As New List(Of State)
						For Each row As DataRow In dt.Rows
							' Rows without an Id are skipped. Every other row is loaded through
							' the DataRow constructor, so a row missing a mapped column fails the
							' whole search.
							If Not IsDBNull(row(LanguageManager05.GetInstance.GetItem(1175))) Then
								result.Add(New State(row))
							End If
						Next
						Return result
					End If

				Else
					Throw New Exception(LanguageManager05.GetInstance.GetItem(1211))
				End If

			End If

		Catch ex As Exception
			Console.WriteLine(LanguageManager05.GetInstance.GetItem(1206) + ex.Message)
			Throw ex
		End Try

	End Function
	''' <summary>
	''' Generates a simple datatable which will be used for providing
	''' search help to user be showing to the user.
	''' </summary>
	''' <returns>Returns a data table with only the values need by this section</returns>
	Public Shared Function GetSimpleHelpTable() As DataTable

		Dim dt As DataTable = Nothing

		Try

			Dim EstadoHelperTable As String = Functions.GetHeaderTableName(LanguageManager05.GetInstance.GetItem(1180))

			If Not String.IsNullOrEmpty(EstadoHelperTable) Then

				Dim sql As New System.Text.StringBuilder(LanguageManager05.GetInstance.GetItem(1182))
				sql.AppendLine()
				' The select list is id, abbreviation, name and country id. Callers that read
				' columns by position depend on this order.
				sql.AppendLine(String.Format(LanguageManager05.GetInstance.GetItem(1212), LanguageManager05.GetInstance.GetItem(1175)))
				sql.AppendLine(String.Format(LanguageManager05.GetInstance.GetItem(1212), AbbreviationField))
				sql.AppendLine(String.Format(LanguageManager05.GetInstance.GetItem(1212), NameField))
				sql.AppendLine(String.Format(LanguageManager05.GetInstance.GetItem(48998), CountryIdField))
				sql.AppendLine(String.Format(LanguageManager05.GetInstance.GetItem(1183), EstadoHelperTable))
				sql.AppendLine(String.Format(LanguageManager05.GetInstance.GetItem(1213), LanguageManager05.GetInstance.GetItem(1175)))
				dt = LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.DataAccess.SQL.SQLDisconectedSchema.ExecuteDatatable(sql.ToString(), LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString)

			Else
				' A blank table name is an error here, whereas GetData(Id) silently skips the
				' load.
				Throw New Exception(LanguageManager05.GetInstance.GetItem(1211))
			End If

		Catch ex As Exception
			Dim msg As String = LanguageManager05.GetInstance.GetItem(1214) + ex.Message
			System.Console.WriteLine(msg)
			Throw New Exception(msg)
		End Try

		Return dt

	End Function

	''' <summary>
	''' This function gets a simple data table from this table in the database
	''' that can be easily used by the help searches
	''' </summary>
	''' <param name="CountryId" type="integer">
	''' 	<para>
	''' Country ID in which these delegations apply
	''' 	</para>
	''' </param>
	''' <returns></returns>
	Public Shared Function GetSimpleHelpTable(ByVal CountryId As Integer) As DataTable

		Dim dt As DataTable = Nothing

		Try


			Dim EstadoHelperTable As String = Functions.GetHeaderTableName(LanguageManager05.GetInstance.GetItem(1180))

			If Not String.IsNullOrEmpty(EstadoHelperTable) Then

				' The country filter is joined onto the template before String.Format runs.
				' Placeholders 0, 1 and 2 take the abbreviation field, the name field and the
				' table name. CountryId is an Integer, so CStr yields only digits and a sign.
				dt = LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.DataAccess.SQL.SQLDisconectedSchema.ExecuteDatatable(String.Format(LanguageManager05.GetInstance.GetItem(48999) + CountryIdField + LanguageManager05.GetInstance.GetItem(48995) + CStr(CountryId), AbbreviationField, NameField, EstadoHelperTable), LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString)

			Else
				Throw New Exception(LanguageManager05.GetInstance.GetItem(1211))
			End If

		Catch ex As Exception
			Dim msg As String = LanguageManager05.GetInstance.GetItem(1214) + ex.Message
			System.Console.WriteLine(msg)
			Throw New Exception(msg)
		End Try

		Return dt

	End Function

	''' <summary>
	''' Function which verifies if there is not data generated for this dataset
	''' yet, if there is not any, then predefined data is generated into this dataset.
	''' Returns 0 on success (just in case the InsertNow flag set to true) otherwise
	''' the number of rows affected or -1 if error occured.
	''' </summary>
	''' <returns></returns>
	Public Shared Function VerifyStateData() As Integer

		'Initialize result
		Dim Result As Integer = 0

		Try

			'If no state is already generated, then do it!
			If CLS_Book.GetLastAssignedDocumentNumber(LanguageManager05.GetInstance.GetItem(1180)) = 0 Then

				'insert common data through generated query from this table.
				Dim sqlInsert As New System.Text.StringBuilder
				Dim HeaderTable As String = Functions.GetHeaderTableName(LanguageManager05.GetInstance.GetItem(1180))

				If Not HeaderTable Is Nothing AndAlso Not HeaderTable.Trim() = String.Empty Then

					' The template is formatted twice: here with the table, the name field and the
					' country field, then once per row below with the escaped name and the country
					' id. The per-row placeholders therefore have to come through this first pass
					' intact.
					Dim sqlBaseInsert As String = String.Format(LanguageManager05.GetInstance.GetItem(1185) + CLS_Book.MinetraVariables() + LanguageManager05.GetInstance.GetItem(1178) + CLS_Book.MinetraWrite(CStr(New CLS_Conf_Bloq().GetBookId(LanguageManager05.GetInstance.GetItem(1180)))) + LanguageManager05.GetInstance.GetItem(1216), HeaderTable, NameField, CountryIdField)

					' Every seeded state gets country id 1, and each name goes through sqlEscape.
					' The rows are appended to the batch in exactly this order.
					sqlInsert.AppendLine(String.Format(sqlBaseInsert + "", LORVAVEX.PROCNASA.Funciones.sqlEscape(""), 1))
					sqlInsert.AppendLine(String.Format(sqlBaseInsert + "", LORVAVEX.PROCNASA.Funciones.sqlEscape(LanguageManager05.GetInstance.GetItem(1193)), 1))
					sqlInsert.AppendLine(String.Format(sqlBaseInsert + "", LORVAVEX.PROCNASA.Funciones.sqlEscape(LanguageManager05.GetInstance.GetItem(1196)), 1))
					sqlInsert.AppendLine(String.Format(sqlBaseInsert + "", LORVAVEX.PROCNASA.Funciones.sqlEscape(LanguageManager05.GetInstance.GetItem(1194)), 1))
					sqlInsert.AppendLine(String.Format(sqlBaseInsert + "", LORVAVEX.PROCNASA.Funciones.sqlEscape(LanguageManager05.GetInstance.GetItem(1206)), 1))
					sqlInsert.AppendLine(String.Format(sqlBaseInsert + "", LORVAVEX.PROCNASA.Funciones.sqlEscape(LanguageManager05.GetInstance.GetItem(1201)), 1))
					sqlInsert.AppendLine(String.Format(sqlBaseInsert + "", LORVAVEX.PROCNASA.Funciones.sqlEscape(LanguageManager05.GetInstance.GetItem(1199)), 1))
					sqlInsert.AppendLine(String.Format(sqlBaseInsert + "", LORVAVEX.PROCNASA.Funciones.sqlEscape(LanguageManager05.GetInstance.GetItem(1218)), 1))
					sqlInsert.AppendLine(String.Format(sqlBaseInsert + "", LORVAVEX.PROCNASA.Funciones.sqlEscape(LanguageManager05.GetInstance.GetItem(1221)), 1))
					sqlInsert.AppendLine(String.Format(sqlBaseInsert + "", LORVAVEX.PROCNASA.Funciones.sqlEscape(LanguageManager05.GetInstance.GetItem(1219)), 1))
					sqlInsert.AppendLine(String.Format(sqlBaseInsert + "", LORVAVEX.PROCNASA.Funciones.sqlEscape(""), 1))
					sqlInsert.AppendLine(String.Format(sqlBaseInsert + "", LORVAVEX.PROCNASA.Funciones.sqlEscape(LanguageManager05.GetInstance.GetItem(1192)), 1))
					sqlInsert.AppendLine(String.Format(sqlBaseInsert + "", LORVAVEX.PROCNASA.Funciones.sqlEscape(LanguageManager05.GetInstance.GetItem(1208)), 1))
					sqlInsert.AppendLine(String.Format(sqlBaseInsert + "", LORVAVEX.PROCNASA.Funciones.sqlEscape(LanguageManager05.GetInstance.GetItem(1222)), 1))
					sqlInsert.AppendLine(String.Format(sqlBaseInsert + "", LORVAVEX.PROCNASA.Funciones.sqlEscape(LanguageManager05.GetInstance.GetItem(1204)), 1))
					sqlInsert.AppendLine(String.Format(sqlBaseInsert + "", LORVAVEX.PROCNASA.Funciones.sqlEscape(LanguageManager05.GetInstance.GetItem(1197)), 1))
					sqlInsert.AppendLine(String.Format(sqlBaseInsert + "", LORVAVEX.PROCNASA.Funciones.sqlEscape(""), 1))
					sqlInsert.AppendLine(String.Format(sqlBaseInsert + "", LORVAVEX.PROCNASA.Funciones.sqlEscape(LanguageManager05.GetInstance.GetItem(1220)), 1))
					sqlInsert.AppendLine(String.Format(sqlBaseInsert + "", LORVAVEX.PROCNASA.Funciones.sqlEscape(LanguageManager05.GetInstance.GetItem(1207)), 1))
					sqlInsert.AppendLine(String.Format(sqlBaseInsert + "", LORVAVEX.PROCNASA.Funciones.sqlEscape(LanguageManager05.GetInstance.GetItem(1184)), 1))
					sqlInsert.AppendLine(String.Format(sqlBaseInsert + "", LORVAVEX.PROCNASA.Funciones.sqlEscape(LanguageManager05.GetInstance.GetItem(1200)), 1))
					sqlInsert.AppendLine(String.Format(sqlBaseInsert + "", LORVAVEX.PROCNASA.Funciones.sqlEscape(LanguageManager05.GetInstance.GetItem(1195)), 1))
					sqlInsert.AppendLine(String.Format(sqlBaseInsert + "", LORVAVEX.PROCNASA.Funciones.sqlEscape(LanguageManager05.GetInstance.GetItem(1205)), 1))
					sqlInsert.AppendLine(String.Format(sqlBaseInsert + "", LORVAVEX.PROCNASA.Funciones.sqlEscape(LanguageManager05.GetInstance.GetItem(1191)), 1))
					sqlInsert.AppendLine(String.Format(sqlBaseInsert + "", LORVAVEX.PROCNASA.Funciones.sqlEscape(LanguageManager05.GetInstance.GetItem(40055)), 1))
					sqlInsert.AppendLine(String.Format(sqlBaseInsert + "", LORVAVEX.PROCNASA.Funciones.sqlEscape(LanguageManager05.GetInstance.GetItem(40054)), 1))
					sqlInsert.AppendLine(String.Format(sqlBaseInsert + "", LORVAVEX.PROCNASA.Funciones.sqlEscape(LanguageManager05.GetInstance.GetItem(40058)), 1))
					sqlInsert.AppendLine(String.Format(sqlBaseInsert + "", LORVAVEX.PROCNASA.Funciones.sqlEscape(LanguageManager05.GetInstance.GetItem(40057)), 1))
					sqlInsert.AppendLine(String.Format(sqlBaseInsert + "", LORVAVEX.PROCNASA.Funciones.sqlEscape(LanguageManager05.GetInstance.GetItem(40056)), 1))
					sqlInsert.AppendLine(String.Format(sqlBaseInsert + "", LORVAVEX.PROCNASA.Funciones.sqlEscape(LanguageManager05.GetInstance.GetItem(1181)), 1))
					sqlInsert.AppendLine(String.Format(sqlBaseInsert + "", LORVAVEX.PROCNASA.Funciones.sqlEscape(""), 1))
					sqlInsert.AppendLine(String.Format(sqlBaseInsert + "", LORVAVEX.PROCNASA.Funciones.sqlEscape(""), 1))

					'Insert last document number.
					sqlInsert.AppendLine(String.Format(LanguageManager05.GetInstance.GetItem(1209760), HeaderTable))
					' The document number statements go into the same batch as the inserts, so
					' they are sent in the same single call.
					sqlInsert.AppendLine(String.Format(LanguageManager05.GetInstance.GetItem(1209761), HeaderTable, New CLS_Conf_Bloq().GetBookId(LanguageManager05.GetInstance.GetItem(1180))))

					' The prefix and suffix items wrap the inserts, and all of it is sent as one
					' command text. Result takes whatever ExecuteNonQuery returns for that batch.
					Dim sql As New System.Text.StringBuilder(LanguageManager05.GetInstance.GetItem(1209757))
					sql.AppendLine()
					sql.Append(sqlInsert.ToString)
					sql.AppendLine(LanguageManager05.GetInstance.GetItem(1179))
					sql.AppendLine(LanguageManager05.GetInstance.GetItem(1209762))
					sql.AppendLine(LanguageManager05.GetInstance.GetItem(1209780))
					sql.AppendLine(LanguageManager05.GetInstance.GetItem(1209763))

					Result = LORVAVEX.PROCNASA.DataAccess.SqlHelper.ExecuteNonQuery(sql.ToString, LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString)

				Else
					' A missing table name leaves Result at 0, the same value returned when the
					' catalogue was already seeded. Callers cannot tell the two cases apart.
					Result = 0
				End If

			End If

		Catch ex As Exception
			' Every failure is rethrown as a plain Exception carrying only the message text,
			' without the original exception attached.
			Dim msg As String = LanguageManager05.GetInstance.GetItem(1215948) + ex.Message
			System.Console.WriteLine(msg)
			Throw New Exception(msg)
		End Try

		Return Result

	End Function

End Class 'State
End Namespace 'LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.DefaultBooks
