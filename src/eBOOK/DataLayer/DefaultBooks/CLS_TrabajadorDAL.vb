' Reads and writes the worker records of the "eTrabajador" book as CLS_ClientInfo objects, and
' runs search and report queries over that table and related tables. Each query is built as SQL
' text: the table name is looked up per book through CLS_MAESTRA or Functions.GetHeaderTableName,
' filters are appended to a StringBuilder with " AND " between them, and the text runs through
' SqlHelper or SQLDisconectedSchema. GetClient is the row-to-object mapper behind GetTrabajador
' and FindBy, while Insert and Update turn an object into CLS_FieldValues lists for Functions. The
' only shared state is ConnectionString, which must be set before any call.
Imports System.Text
Imports System.Windows.Forms
Imports LORVAVEX.EVRERA
Imports LORVAVEX.EVRERA.DataAccess

Imports LORVAVEX.MINETRA.CoreFoundation.eBook.ModFunciones
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.EntityObjects.DefaultBooks
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.DataAccess.SQL

Namespace eBOOK.DataLayer.DefaultBooks
Public Class CLS_TrabajadorDAL

	''' <summary>
	''' Key passed to GetHeaderTableName, InsertinBook and UpdateinBook to find this book's table.
	''' Changing it redirects every query here that resolves its table through BookName.
	''' GetClientsByClave names its table directly and does not use this key.
	''' </summary>
	Public Const BookName As String = "eTrabajador"

	''' <summary>
	''' The connection string is copied only when the global configuration exists and its string is
	''' non-empty. In every other case ConnectionString stays Nothing until the caller assigns it.
	''' </summary>
	Sub New()
		If [GLOBAL].CONFIG IsNot Nothing Then
			If Not String.IsNullOrEmpty([GLOBAL].CONFIG.SystemConnectionString) Then Me.ConnectionString = [GLOBAL].CONFIG.SystemConnectionString
		End If
	End Sub

	''' <summary>
	''' Propiedad que hace referencia a la conexion que es utilizada
	''' </summary>
	Property ConnectionString As String

	''' <summary>
	''' Obtiene un trabajador
	''' </summary>
	''' <param name="Id">Identificador del trabajador a obtener</param>
	''' <returns>CLS_ClientInfo</returns>
	Public Function GetTrabajador(ByVal Id As Long) As CLS_ClientInfo

		' Stays Nothing when the header table name is empty, because that branch shows a message
		' box instead of throwing. The caller then gets Nothing, not an exception.
		Dim objResult As CLS_ClientInfo = Nothing

		Try

			' A new CLS_MAESTRA that uses this instance's connection string resolves the physical
			' table name for BookName on every call. Nothing is cached between calls.
			Dim strHeaderTableName As String = (New CLS_MAESTRA With {.ConnectionString = Me.ConnectionString}).GetHeaderTableName(BookName)

			If Not String.IsNullOrEmpty(strHeaderTableName) Then

				' Id is a Long, so it formats as plain digits in the WHERE clause. All columns are
				' returned so that GetClient can find every column it reads.
				Dim dtResult As DataTable = SqlHelper.ExecuteDatatable(String.Format("SELECT * FROM {0} WHERE IdTrab = {1}", strHeaderTableName, Id), Me.ConnectionString)
				If Not dtResult Is Nothing AndAlso dtResult.Rows.Count > 0 Then
					' If several rows share the IdTrab, only the first row the database returns is
					' mapped.
					objResult = GetClient(dtResult.Rows(0))
				Else
					' Thrown inside the Try, so the caller receives it wrapped by the Catch below,
					' with the GetTrabajador prefix added in front of this text.
					Throw New Exception("El identificador del trabajador proporcionado no corresponde a ningún trabajador registrado.")
				End If
			Else
				' This branch shows a Windows Forms dialog and then falls through to return
				' Nothing, with no exception.
				MessageBox.Show(String.Format("Debe especificar el nombre de la tabla encabezado relacionada con el libro {0}", BookName))
			End If


		Catch ex As Exception

			' Messages nest. If GetClient fails here, its own wrapped message becomes ex.Message,
			' so the final text reads: the GetTrabajador prefix, "<br />", the GetClient prefix,
			' "<br />", and then the original error.
			Dim strMessage As String = String.Format("Ocurrió un error al intentar obtener obtener la información del trabajador. [CLS_TrabajadorDAL.GetTrabajador]<br />{0}", ex.Message)
			Console.WriteLine(strMessage)
			' The new exception carries only the text. The original exception's type and stack
			' trace are not attached as InnerException.
			Throw New Exception(strMessage)

		End Try

		Return objResult

	End Function

	''' <summary>
	''' Maps one DataRow to a new CLS_ClientInfo. Text columns are read with ToString().Trim(), so a
	''' DBNull becomes an empty string. Numeric columns are assigned only when they are not DBNull,
	''' so a null column leaves the value a new CLS_ClientInfo already holds. The row must contain
	''' every column read here, or the lookup throws and is wrapped.
	''' </summary>
	Public Function GetClient(ByVal Row As DataRow) As CLS_ClientInfo

		' Stays Nothing only on paths that throw, so a normal return always carries an object.
		Dim objResult As CLS_ClientInfo = Nothing

		Try

			If Not Row Is Nothing Then

				Dim objTempTrabajador As New CLS_ClientInfo

				With objTempTrabajador

					.Calle = Row(CLS_ClientInfo.ColumnNames.Calle).ToString().Trim()
					.Clave = Row(CLS_ClientInfo.ColumnNames.Clave).ToString().Trim()
					If Not IsDBNull(Row(CLS_ClientInfo.ColumnNames.CodigoPostal)) Then .CodigoPostal = Row(CLS_ClientInfo.ColumnNames.CodigoPostal)
					.Colonia = Row(CLS_ClientInfo.ColumnNames.Colonia).ToString().Trim()
					If Not IsDBNull(Row(CLS_ClientInfo.ColumnNames.CoreBusinessId)) Then .CoreBusinessId = Row(CLS_ClientInfo.ColumnNames.CoreBusinessId)
					.Email = Row(CLS_ClientInfo.ColumnNames.Email).ToString().Trim()
					.Estado = Row(CLS_ClientInfo.ColumnNames.Estado).ToString().Trim()
					If Not IsDBNull(Row(CLS_ClientInfo.ColumnNames.ExecutiveId)) Then .ExecutiveId = Row(CLS_ClientInfo.ColumnNames.ExecutiveId)
					If Not IsDBNull(Row(CLS_ClientInfo.ColumnNames.EmpresaPadre)) Then .EmpresaPadre = Row(CLS_ClientInfo.ColumnNames.EmpresaPadre)
					' The ClientId column fills the Id property. EstadoId fills IdEstado and
					' ClientStatusId fills StatusId the same way, so column and property names
					' differ for these pairs.
					If Not IsDBNull(Row(CLS_ClientInfo.ColumnNames.ClientId)) Then .Id = Row(CLS_ClientInfo.ColumnNames.ClientId)
					If Not IsDBNull(Row(CLS_ClientInfo.ColumnNames.EstadoId)) Then .IdEstado = Row(CLS_ClientInfo.ColumnNames.EstadoId)
					' IsActive is set to True only when the column equals 1. Values of 0, 2 or
					' NULL leave the property at the default of a new CLS_ClientInfo. Insert and
					' Update write the flag back as 1 or 0, so a round trip keeps it.
					If Not IsDBNull(Row(CLS_ClientInfo.ColumnNames.IsActive)) AndAlso Row(CLS_ClientInfo.ColumnNames.IsActive) = 1 Then .IsActive = True
					.Localidad = Row(CLS_ClientInfo.ColumnNames.Localidad).ToString().Trim()
					If Not IsDBNull(Row(CLS_ClientInfo.ColumnNames.MarketSegmentId)) Then .MarketSegmentId = Row(CLS_ClientInfo.ColumnNames.MarketSegmentId)
					.Municipio = Row(CLS_ClientInfo.ColumnNames.Municipio).ToString().Trim()
					.NoExterior = Row(CLS_ClientInfo.ColumnNames.NoExterior).ToString().Trim()
					.NoInterior = Row(CLS_ClientInfo.ColumnNames.NoInterior).ToString().Trim()
					.NombreComercial = Row(CLS_ClientInfo.ColumnNames.NombreComercial).ToString().Trim()
					.Pais = Row(CLS_ClientInfo.ColumnNames.Pais).ToString().Trim()
					.RazonSocial = Row(CLS_ClientInfo.ColumnNames.RazonSocial).ToString().Trim()
					.Referencia = Row(CLS_ClientInfo.ColumnNames.Referencia).ToString().Trim()
					.RFC = Row(CLS_ClientInfo.ColumnNames.RFC).ToString().Trim()
					If Not IsDBNull(Row(CLS_ClientInfo.ColumnNames.RFCType)) Then .RFCType = Row(CLS_ClientInfo.ColumnNames.RFCType)
					If Not IsDBNull(Row(CLS_ClientInfo.ColumnNames.ClientStatusId)) Then .StatusId = Row(CLS_ClientInfo.ColumnNames.ClientStatusId)
					.Web = Row(CLS_ClientInfo.ColumnNames.Web).ToString().Trim()
					.Observaciones = Row(CLS_ClientInfo.ColumnNames.Observaciones).ToString().Trim()
					' DiasCredito is read here, but Insert and Update do not send it. Through this
					' class the column can only be read.
					If Not IsDBNull(Row(CLS_ClientInfo.ColumnNames.DiasCredito)) Then .DiasCredito = Row(CLS_ClientInfo.ColumnNames.DiasCredito)

				End With

				' The object is assigned to the result only after every column has been read. A
				' failure partway through therefore never returns a half-filled object.
				objResult = objTempTrabajador

			Else
				' A null row is reported as an exception, and the Catch below wraps it like any
				' other error.
				Throw New Exception("Se debe de especificar un objeto DataRow para obtener sus datos.")
			End If

		Catch ex As Exception

			Dim strMessage As String = String.Format("Ocurrió un error al intentar obtener obtener la información del trabajador. [CLS_TrabajadorDAL.GetClient]<br />{0}", ex.Message)
			Console.WriteLine(strMessage)
			Throw New Exception(strMessage)

		End Try

		Return objResult

	End Function

	''' <summary>
	''' Inserta un nuevo trabajador
	''' </summary>
	''' <param name="Client">Objeto CLS_ClientInfo</param>
	''' <returns>Integer Id asignado</returns>
	Public Function Insert(ByVal Client As CLS_ClientInfo) As Integer

		' Holds whatever Functions.InsertinBook returns. The summary above documents this value as
		' the assigned Id.
		Dim intResult As Integer

		Try

			If Not Client Is Nothing Then

				' Holds 25 name, value and type entries, one per persisted property. Id and
				' DiasCredito are not included.
				Dim lstFields As New List(Of CLS_FieldValues)

				With Client

					' Each FieldType tells Functions how to treat the value: Texto for strings and
					' Numero for ids, postal code and flags.
					lstFields.Add(New CLS_FieldValues(CLS_ClientInfo.ColumnNames.Calle, .Calle, ModEnums.FieldType.Texto))
					lstFields.Add(New CLS_FieldValues(CLS_ClientInfo.ColumnNames.Clave, .Clave, ModEnums.FieldType.Texto))
					lstFields.Add(New CLS_FieldValues(CLS_ClientInfo.ColumnNames.CodigoPostal, .CodigoPostal, ModEnums.FieldType.Numero))
					lstFields.Add(New CLS_FieldValues(CLS_ClientInfo.ColumnNames.Colonia, .Colonia, ModEnums.FieldType.Texto))
					lstFields.Add(New CLS_FieldValues(CLS_ClientInfo.ColumnNames.CoreBusinessId, .CoreBusinessId, ModEnums.FieldType.Numero))
					lstFields.Add(New CLS_FieldValues(CLS_ClientInfo.ColumnNames.Email, .Email, ModEnums.FieldType.Texto))
					lstFields.Add(New CLS_FieldValues(CLS_ClientInfo.ColumnNames.Estado, .Estado, ModEnums.FieldType.Texto))
					lstFields.Add(New CLS_FieldValues(CLS_ClientInfo.ColumnNames.ExecutiveId, .ExecutiveId, ModEnums.FieldType.Numero))
					lstFields.Add(New CLS_FieldValues(CLS_ClientInfo.ColumnNames.EmpresaPadre, .EmpresaPadre, ModEnums.FieldType.Numero))
					' IIf returns an Object holding 1 or 0, which matches the "= 1" test in
					' GetClient.
					lstFields.Add(New CLS_FieldValues(CLS_ClientInfo.ColumnNames.IsActive, IIf(.IsActive, 1, 0), ModEnums.FieldType.Numero))
					lstFields.Add(New CLS_FieldValues(CLS_ClientInfo.ColumnNames.Localidad, .Localidad, ModEnums.FieldType.Texto))
					lstFields.Add(New CLS_FieldValues(CLS_ClientInfo.ColumnNames.MarketSegmentId, .MarketSegmentId, ModEnums.FieldType.Numero))
					lstFields.Add(New CLS_FieldValues(CLS_ClientInfo.ColumnNames.Municipio, .Municipio, ModEnums.FieldType.Texto))
					lstFields.Add(New CLS_FieldValues(CLS_ClientInfo.ColumnNames.NoExterior, .NoExterior, ModEnums.FieldType.Texto))
					lstFields.Add(New CLS_FieldValues(CLS_ClientInfo.ColumnNames.NoInterior, .NoInterior, ModEnums.FieldType.Texto))
					lstFields.Add(New CLS_FieldValues(CLS_ClientInfo.ColumnNames.NombreComercial, .NombreComercial, ModEnums.FieldType.Texto))
					lstFields.Add(New CLS_FieldValues(CLS_ClientInfo.ColumnNames.Pais, .Pais, ModEnums.FieldType.Texto))
					lstFields.Add(New CLS_FieldValues(CLS_ClientInfo.ColumnNames.RazonSocial, .RazonSocial, ModEnums.FieldType.Texto))
					lstFields.Add(New CLS_FieldValues(CLS_ClientInfo.ColumnNames.Referencia, .Referencia, ModEnums.FieldType.Texto))
					lstFields.Add(New CLS_FieldValues(CLS_ClientInfo.ColumnNames.RFC, .RFC, ModEnums.FieldType.Texto))
					lstFields.Add(New CLS_FieldValues(CLS_ClientInfo.ColumnNames.RFCType, .RFCType, ModEnums.FieldType.Numero))
					lstFields.Add(New CLS_FieldValues(CLS_ClientInfo.ColumnNames.ClientStatusId, .StatusId, ModEnums.FieldType.Numero))
					lstFields.Add(New CLS_FieldValues(CLS_ClientInfo.ColumnNames.Web, .Web, ModEnums.FieldType.Texto))
					lstFields.Add(New CLS_FieldValues(CLS_ClientInfo.ColumnNames.Observaciones, .Observaciones, ModEnums.FieldType.Texto))
					lstFields.Add(New CLS_FieldValues(CLS_ClientInfo.ColumnNames.EstadoId, .IdEstado, ModEnums.FieldType.Numero))

				End With

				' The whole field list goes to the generic book insert together with this
				' instance's connection string. Its integer result becomes the method's return
				' value.
				intResult = Functions.InsertinBook(BookName, lstFields, Nothing, Me.ConnectionString)

			Else
				' A null argument is turned into an exception and then wrapped by the Catch with
				' the Insert prefix.
				Throw New Exception("No se ha especificado un objeto CLS_ClientInfo.")
			End If

		Catch ex As Exception

			Dim strMessage As String = String.Format("Ocurrió un error al intentar insertar un nuevo trabajador. [CLS_TrabajadorDAL.Insert]<br />{0}", ex.Message)
			Console.WriteLine(strMessage)
			Throw New Exception(strMessage)

		End Try

		Return intResult

	End Function

	''' <summary>
	''' Actualiza un trabajador existente
	''' </summary>
	''' <param name="Client">Objeto a actualizar</param>
	''' <returns>Integer</returns>
	Public Function Update(ByVal Client As CLS_ClientInfo) As Integer

		' Holds whatever Functions.UpdateinBook returns, unchanged.
		Dim intResult As Integer

		Try

			If Not Client Is Nothing Then

				With Client

					Dim lstFields As New List(Of CLS_FieldValues)

					With Client

						' The Update list matches Insert field for field, with ClientId added
						' first. Id is also passed separately to UpdateinBook below as the record
						' key. The key must be set on the object, or the update targets the
						' default Id value.
						lstFields.Add(New CLS_FieldValues(CLS_ClientInfo.ColumnNames.ClientId, .Id, ModEnums.FieldType.Numero))
						lstFields.Add(New CLS_FieldValues(CLS_ClientInfo.ColumnNames.Calle, .Calle, ModEnums.FieldType.Texto))
						lstFields.Add(New CLS_FieldValues(CLS_ClientInfo.ColumnNames.Clave, .Clave, ModEnums.FieldType.Texto))
						lstFields.Add(New CLS_FieldValues(CLS_ClientInfo.ColumnNames.CodigoPostal, .CodigoPostal, ModEnums.FieldType.Numero))
						lstFields.Add(New CLS_FieldValues(CLS_ClientInfo.ColumnNames.Colonia, .Colonia, ModEnums.FieldType.Texto))
						lstFields.Add(New CLS_FieldValues(CLS_ClientInfo.ColumnNames.CoreBusinessId, .CoreBusinessId, ModEnums.FieldType.Numero))
						lstFields.Add(New CLS_FieldValues(CLS_ClientInfo.ColumnNames.Email, .Email, ModEnums.FieldType.Texto))
						lstFields.Add(New CLS_FieldValues(CLS_ClientInfo.ColumnNames.Estado, .Estado, ModEnums.FieldType.Texto))
						lstFields.Add(New CLS_FieldValues(CLS_ClientInfo.ColumnNames.ExecutiveId, .ExecutiveId, ModEnums.FieldType.Numero))
						lstFields.Add(New CLS_FieldValues(CLS_ClientInfo.ColumnNames.EmpresaPadre, .EmpresaPadre, ModEnums.FieldType.Numero))
						' Stored as 1 or 0, as in Insert, so GetClient reads the flag back
						' correctly.
						lstFields.Add(New CLS_FieldValues(CLS_ClientInfo.ColumnNames.IsActive, IIf(.IsActive, 1, 0), ModEnums.FieldType.Numero))
						lstFields.Add(New CLS_FieldValues(CLS_ClientInfo.ColumnNames.Localidad, .Localidad, ModEnums.FieldType.Texto))
						lstFields.Add(New CLS_FieldValues(CLS_ClientInfo.ColumnNames.MarketSegmentId, .MarketSegmentId, ModEnums.FieldType.Numero))
						lstFields.Add(New CLS_FieldValues(CLS_ClientInfo.ColumnNames.Municipio, .Municipio, ModEnums.FieldType.Texto))
						lstFields.Add(New CLS_FieldValues(CLS_ClientInfo.ColumnNames.NoExterior, .NoExterior, ModEnums.FieldType.Texto))
						lstFields.Add(New CLS_FieldValues(CLS_ClientInfo.ColumnNames.NoInterior, .NoInterior, ModEnums.FieldType.Texto))
						lstFields.Add(New CLS_FieldValues(CLS_ClientInfo.ColumnNames.NombreComercial, .NombreComercial, ModEnums.FieldType.Texto))
						lstFields.Add(New CLS_FieldValues(CLS_ClientInfo.ColumnNames.Pais, .Pais, ModEnums.FieldType.Texto))
						lstFields.Add(New CLS_FieldValues(CLS_ClientInfo.ColumnNames.RazonSocial, .RazonSocial, ModEnums.FieldType.Texto))
						lstFields.Add(New CLS_FieldValues(CLS_ClientInfo.ColumnNames.Referencia, .Referencia, ModEnums.FieldType.Texto))
						lstFields.Add(New CLS_FieldValues(CLS_ClientInfo.ColumnNames.RFC, .RFC, ModEnums.FieldType.Texto))
						lstFields.Add(New CLS_FieldValues(CLS_ClientInfo.ColumnNames.RFCType, .RFCType, ModEnums.FieldType.Numero))
						lstFields.Add(New CLS_FieldValues(CLS_ClientInfo.ColumnNames.ClientStatusId, .StatusId, ModEnums.FieldType.Numero))
						lstFields.Add(New CLS_FieldValues(CLS_ClientInfo.ColumnNames.Web, .Web, ModEnums.FieldType.Texto))
						lstFields.Add(New CLS_FieldValues(CLS_ClientInfo.ColumnNames.Observaciones, .Observaciones, ModEnums.FieldType.Texto))
						lstFields.Add(New CLS_FieldValues(CLS_ClientInfo.ColumnNames.EstadoId, .IdEstado, ModEnums.FieldType.Numero))

					End With

					' .Id here resolves against Client, the object of the enclosing With block,
					' and names the record to update.
					intResult = Functions.UpdateinBook(BookName, lstFields, Nothing, .Id, Me.ConnectionString)

				End With

			Else
				' A null argument is turned into an exception and then wrapped with the Update
				' prefix.
				Throw New Exception("No se ha especificado un objeto CLS_ClientInfo.")
			End If

		Catch ex As Exception

			Dim strMessage As String = String.Format("Ocurrió un error al intentar actualizar la información de un trabajador. [CLS_TrabajadorDAL.Update]<br />{0}", ex.Message)
			Console.WriteLine(strMessage)
			Throw New Exception(strMessage)

		End Try

		Return intResult

	End Function

	''' <summary>
	''' Busca un trabajador de acuerdo al objeto especificado
	''' </summary>
	''' <param name="Client">Objeto 'CLS_ClientInfo'</param>
	''' <returns>List(Of CLS_ClientInfo)</returns>
	Public Function FindBy(ByVal Client As CLS_ClientInfo) As List(Of CLS_ClientInfo)

		' Stays Nothing when no row matches, so callers must test for Nothing, not for an empty
		' list.
		Dim lstResult As List(Of CLS_ClientInfo) = Nothing

		Try

			If Not Client Is Nothing Then

				Dim strHeaderTableName As String = (New CLS_MAESTRA With {.ConnectionString = Me.ConnectionString}).GetHeaderTableName(BookName)

				If Not String.IsNullOrEmpty(strHeaderTableName) Then

					Dim sbParams As New StringBuilder

					' A fresh CLS_ClientInfo serves as the pattern of defaults. A property becomes
					' a filter only when its value differs from the value a new object holds, so
					' callers fill in just the properties they want to search by. Every string
					' property compared below must be non-Nothing on both objects, because Trim is
					' called on each one.
					Dim objEmptyTrab As New CLS_ClientInfo()
					With Client

						' Values are trimmed and upper-cased before they are compared, so a value
						' that differs from the default only by case or surrounding spaces is
						' treated as unset.
						If .Calle.Trim().ToUpper() <> objEmptyTrab.Calle.Trim().ToUpper() Then
							' " AND " is written before every filter except the first. For
							' example, Calle "Juarez" and RFC "ABC" give "(UPPER(<Calle>) LIKE
							' UPPER('%Juarez%')) AND (UPPER(<RFC>) LIKE UPPER('%ABC%'))".
							If (sbParams.ToString().Trim() <> String.Empty) Then sbParams.Append(" AND ")
							' Text filters are case-insensitive substring matches. The value
							' passes through sqlEscape before it is placed inside the quotes.
							sbParams.AppendFormat(" (UPPER({0}) LIKE UPPER('%{1}%'))", CLS_ClientInfo.ColumnNames.Calle, sqlEscape(.Calle))
						End If
						If .Clave.Trim().ToUpper() <> objEmptyTrab.Clave.Trim().ToUpper() Then
							If (sbParams.ToString().Trim() <> String.Empty) Then sbParams.Append(" AND ")
							sbParams.AppendFormat(" (UPPER({0}) LIKE UPPER('%{1}%'))", CLS_ClientInfo.ColumnNames.Clave, sqlEscape(.Clave))
						End If
						If .CodigoPostal <> objEmptyTrab.CodigoPostal Then
							If (sbParams.ToString().Trim() <> String.Empty) Then sbParams.Append(" AND ")
							sbParams.AppendFormat(" (UPPER({0}) LIKE UPPER('%{1}%'))", CLS_ClientInfo.ColumnNames.CodigoPostal, sqlEscape(.CodigoPostal))
						End If
						If .Colonia.Trim().ToUpper() <> objEmptyTrab.Colonia.Trim().ToUpper() Then
							If (sbParams.ToString().Trim() <> String.Empty) Then sbParams.Append(" AND ")
							sbParams.AppendFormat(" (UPPER({0}) LIKE UPPER('%{1}%'))", CLS_ClientInfo.ColumnNames.Colonia, sqlEscape(.Colonia))
						End If
						If .EmpresaPadre <> objEmptyTrab.EmpresaPadre Then
							If (sbParams.ToString().Trim() <> String.Empty) Then sbParams.Append(" AND ")
							' EmpresaPadre, Id, RFCType and StatusId are compared with exact
							' equality instead of LIKE.
							sbParams.AppendFormat("  {0} = {1}", CLS_ClientInfo.ColumnNames.EmpresaPadre, .EmpresaPadre)
						End If
						If .Estado.Trim().ToUpper() <> objEmptyTrab.Estado.Trim().ToUpper() Then
							If (sbParams.ToString().Trim() <> String.Empty) Then sbParams.Append(" AND ")
							sbParams.AppendFormat(" (UPPER({0}) LIKE UPPER('%{1}%'))", CLS_ClientInfo.ColumnNames.Estado, sqlEscape(.Estado))
						End If
						If .Id <> objEmptyTrab.Id Then
							If (sbParams.ToString().Trim() <> String.Empty) Then sbParams.Append(" AND ")
							sbParams.AppendFormat(" " & CLS_ClientInfo.ColumnNames.ClientId & " = {0}", .Id)
						End If
						If .IdEstado <> objEmptyTrab.IdEstado Then
							If (sbParams.ToString().Trim() <> String.Empty) Then sbParams.Append(" AND ")
							' IdEstado, CoreBusinessId, ExecutiveId and MarketSegmentId go through
							' the LIKE pattern as text. A value of 3 therefore matches any stored
							' value whose text contains 3, such as 13 or 30.
							sbParams.AppendFormat(" (UPPER({0}) LIKE UPPER('%{1}%'))", CLS_ClientInfo.ColumnNames.EstadoId, .IdEstado)
						End If
						If .Localidad.Trim().ToUpper() <> objEmptyTrab.Localidad.Trim().ToUpper() Then
							If (sbParams.ToString().Trim() <> String.Empty) Then sbParams.Append(" AND ")
							sbParams.AppendFormat(" (UPPER({0}) LIKE UPPER('%{1}%'))", CLS_ClientInfo.ColumnNames.Localidad, sqlEscape(.Localidad))
						End If
						If .Municipio.Trim().ToUpper() <> objEmptyTrab.Municipio.Trim().ToUpper() Then
							If (sbParams.ToString().Trim() <> String.Empty) Then sbParams.Append(" AND ")
							sbParams.AppendFormat(" (UPPER({0}) LIKE UPPER('%{1}%'))", CLS_ClientInfo.ColumnNames.Municipio, sqlEscape(.Municipio))
						End If
						If .NoExterior.Trim().ToUpper() <> objEmptyTrab.NoExterior.Trim().ToUpper() Then
							If (sbParams.ToString().Trim() <> String.Empty) Then sbParams.Append(" AND ")
							sbParams.AppendFormat(" (UPPER({0}) LIKE UPPER('%{1}%'))", CLS_ClientInfo.ColumnNames.NoExterior, sqlEscape(.NoExterior))
						End If
						If .NoInterior.Trim().ToUpper() <> objEmptyTrab.NoInterior.Trim().ToUpper() Then
							If (sbParams.ToString().Trim() <> String.Empty) Then sbParams.Append(" AND ")
							sbParams.AppendFormat(" (UPPER({0}) LIKE UPPER('%{1}%'))", CLS_ClientInfo.ColumnNames.NoInterior, sqlEscape(.NoInterior))
						End If
						If .NombreComercial.Trim().ToUpper() <> objEmptyTrab.NombreComercial.Trim().ToUpper() Then
							If (sbParams.ToString().Trim() <> String.Empty) Then sbParams.Append(" AND ")
							sbParams.AppendFormat(" (UPPER({0}) LIKE UPPER('%{1}%'))", CLS_ClientInfo.ColumnNames.NombreComercial, sqlEscape(.NombreComercial))
						End If
						If .Pais.Trim().ToUpper() <> objEmptyTrab.Pais.Trim().ToUpper() Then
							If (sbParams.ToString().Trim() <> String.Empty) Then sbParams.Append(" AND ")
							sbParams.AppendFormat(" (UPPER({0}) LIKE UPPER('%{1}%'))", CLS_ClientInfo.ColumnNames.Pais, sqlEscape(.Pais))
						End If
						If .RazonSocial.Trim().ToUpper() <> objEmptyTrab.RazonSocial.Trim().ToUpper() Then
							If (sbParams.ToString().Trim() <> String.Empty) Then sbParams.Append(" AND ")
							sbParams.AppendFormat(" (UPPER({0}) LIKE UPPER('%{1}%'))", CLS_ClientInfo.ColumnNames.RazonSocial, sqlEscape(.RazonSocial))
						End If
						If .Referencia.Trim().ToUpper() <> objEmptyTrab.Referencia.Trim().ToUpper() Then
							If (sbParams.ToString().Trim() <> String.Empty) Then sbParams.Append(" AND ")
							sbParams.AppendFormat(" (UPPER({0}) LIKE UPPER('%{1}%'))", CLS_ClientInfo.ColumnNames.Referencia, sqlEscape(.Referencia))
						End If
						If .RFC.Trim().ToUpper() <> objEmptyTrab.RFC.Trim().ToUpper() Then
							If (sbParams.ToString().Trim() <> String.Empty) Then sbParams.Append(" AND ")
							sbParams.AppendFormat(" (UPPER({0}) LIKE UPPER('%{1}%'))", CLS_ClientInfo.ColumnNames.RFC, sqlEscape(.RFC))
						End If
						If .RFCType <> objEmptyTrab.RFCType Then
							If (sbParams.ToString().Trim() <> String.Empty) Then sbParams.Append(" AND ")
							sbParams.AppendFormat("  {0} = {1}", CLS_ClientInfo.ColumnNames.RFCType, .RFCType)
						End If
						If .StatusId <> objEmptyTrab.StatusId Then
							If (sbParams.ToString().Trim() <> String.Empty) Then sbParams.Append(" AND ")
							sbParams.AppendFormat("  {0} = {1}", CLS_ClientInfo.ColumnNames.ClientStatusId, .StatusId)
						End If
						If .Web.Trim().ToUpper() <> objEmptyTrab.Web.Trim().ToUpper() Then
							If (sbParams.ToString().Trim() <> String.Empty) Then sbParams.Append(" AND ")
							sbParams.AppendFormat(" (UPPER({0}) LIKE UPPER('%{1}%'))", CLS_ClientInfo.ColumnNames.Web, sqlEscape(.Web))
						End If
						If .CoreBusinessId <> objEmptyTrab.CoreBusinessId Then
							If (sbParams.ToString().Trim() <> String.Empty) Then sbParams.Append(" AND ")
							sbParams.AppendFormat(" (UPPER({0}) LIKE UPPER('%{1}%'))", CLS_ClientInfo.ColumnNames.CoreBusinessId, .CoreBusinessId)
						End If
						If .ExecutiveId <> objEmptyTrab.ExecutiveId Then
							If (sbParams.ToString().Trim() <> String.Empty) Then sbParams.Append(" AND ")
							sbParams.AppendFormat(" (UPPER({0}) LIKE UPPER('%{1}%'))", CLS_ClientInfo.ColumnNames.ExecutiveId, .ExecutiveId)
						End If
						If .MarketSegmentId <> objEmptyTrab.MarketSegmentId Then
							If (sbParams.ToString().Trim() <> String.Empty) Then sbParams.Append(" AND ")
							sbParams.AppendFormat(" (UPPER({0}) LIKE UPPER('%{1}%'))", CLS_ClientInfo.ColumnNames.MarketSegmentId, .MarketSegmentId)
						End If
						If .Email.Trim().ToUpper() <> objEmptyTrab.Email.Trim().ToUpper() Then
							If (sbParams.ToString().Trim() <> String.Empty) Then sbParams.Append(" AND ")
							sbParams.AppendFormat(" (UPPER({0}) LIKE UPPER('%{1}%'))", CLS_ClientInfo.ColumnNames.Email, sqlEscape(.Email))
						End If

					End With

					' The RFCType condition below is always appended, so the WHERE clause is never
					' empty. When no property differs from the defaults, every row except those
					' with RFCType 1 is returned. If RFCType 1 is set as a filter, no row can
					' satisfy both conditions.
					If sbParams.ToString().Trim() <> String.Empty Then sbParams.Append(" AND ")

					sbParams.Append(" " & CLS_ClientInfo.ColumnNames.RFCType & " <> 1 ") ' Validar que el tipo de cliente no sea cerrado.

					' Results are ordered by NombreComercial.
					Dim strSQLQuery As String = String.Format("SELECT * FROM {0} WHERE {1} ORDER BY {2}", strHeaderTableName, sbParams.ToString(), CLS_ClientInfo.ColumnNames.NombreComercial)
					' The whole result is loaded as a DataTable before any mapping starts.
					Dim dtAdapter As DataTable = SQLDisconectedSchema.ExecuteDatatable(strSQLQuery, Me.ConnectionString)
					If Not dtAdapter Is Nothing AndAlso dtAdapter.Rows.Count > 0 Then
						Dim lstTemp As New List(Of CLS_ClientInfo)
						For Each drRow As DataRow In dtAdapter.Rows
							' Rows with a NULL ClientId are skipped. Every other row is mapped
							' through GetClient, so a mapping failure aborts the whole search.
							If Not IsDBNull(drRow.Item(CLS_ClientInfo.ColumnNames.ClientId)) Then lstTemp.Add(Me.GetClient(drRow))
						Next
						lstResult = lstTemp
					End If

				Else
					' Unlike GetTrabajador, an empty header table name here throws instead of
					' showing a dialog.
					Throw New Exception(String.Format("Debe especificar el nombre de la tabla encabezado relacionada con el libro {0}", BookName))
				End If

			Else
				' A null search object is rejected. An object with only default values is accepted
				' and searches everything.
				Throw New Exception("No se especificó ningún parámetro de consulta.")
			End If

		Catch ex As Exception

			Dim strMessage As String = String.Format("Ocurrió un error al intentar buscar un libro. [CLS_TrabajadorDAL.FindBy]<br />{0}", ex.Message)
			Console.WriteLine(strMessage)
			Throw New Exception(strMessage)

		End Try

		Return lstResult

	End Function

	''' <summary>
	''' Obtiene la tabla de ayuda de trabajadores
	''' </summary>
	''' <returns>DataTable con la definición de la tabla de ayuda</returns>
	Public Function GetSimpleHelpTable() As DataTable

		' Stays Nothing only on paths that throw.
		Dim dtResult As DataTable = Nothing

		Try

			Dim strHeaderTableName As String = (New CLS_MAESTRA With {.ConnectionString = Me.ConnectionString}).GetHeaderTableName(BookName)
			If Not String.IsNullOrEmpty(strHeaderTableName) Then
				Dim sbSQLQuery As New StringBuilder

				' The three appends build one statement: "SELECT <Id>, <RFC> + ' - ' +
				' <NombreComercial> [DisplayField] FROM <table> WHERE <Id> > 1 AND <IsActive> = 1
				' ORDER BY DisplayField ASC". For example, RFC "X1" and name "Acme" give the
				' display text "X1 - Acme".
				sbSQLQuery.Append(String.Format("SELECT {0}, {1}", CLS_ClientInfo.ColumnNames.ClientId, CLS_ClientInfo.ColumnNames.RFC))
				sbSQLQuery.Append(String.Format(" + ' - ' + {0} [DisplayField] FROM {1}", CLS_ClientInfo.ColumnNames.NombreComercial, strHeaderTableName))
				' The filter Id > 1 leaves out Ids 0 and 1. Only rows with IsActive equal to 1 are
				' listed.
				sbSQLQuery.Append(String.Format(" WHERE {0} > 1 AND {1} = 1 ORDER BY DisplayField ASC", CLS_ClientInfo.ColumnNames.ClientId, CLS_ClientInfo.ColumnNames.IsActive))

				' The resulting table has two columns: the Id and DisplayField.
				dtResult = SQLDisconectedSchema.ExecuteDatatable(sbSQLQuery.ToString(), Me.ConnectionString)

			Else
				Throw New Exception(String.Format("Debe especificar el nombre de la tabla encabezado relacionada con el libro {0}", BookName))
			End If

		Catch ex As Exception

			Dim strMessage As String = String.Format("Ocurrió un error al intentar obtener la tabla de ayuda. [CLS_TrabajadorDAL.GetSimpleHelpTable]<br />{0}", ex.Message)
			Console.WriteLine(strMessage)
			Throw New Exception(strMessage)

		End Try

		Return dtResult

	End Function

	''' <summary>
	''' Returns IdTrab and RazonSocial of the active rows whose Clave matches exactly. The key
	''' passes through sqlEscape inside quotes, and the result is sorted by RazonSocial.
	''' </summary>
	Public Function GetClientsByClave(ByVal clave As String) As DataTable

		Dim dtResult As DataTable = Nothing

		Try
			' The table name is written into the text here, not resolved through BookName.
			dtResult = SQLDisconectedSchema.ExecuteDatatable("SELECT IdTrab, RazonSocial FROM MT005030 " & _
															 "WHERE Clave = '" & sqlEscape(clave) & _
															 "' AND IsActive = 1 ORDER BY RazonSocial ASC", Me.ConnectionString)

		Catch ex As Exception

			Dim strMessage As String = String.Format("Ocurrió un error al consultar las claves. [CLS_TrabajadorDAL.GetClientsByClave]<br />{0}", _
																												ex.Message)
			Console.WriteLine(strMessage)
			Throw New Exception(strMessage)

		End Try

		Return dtResult

	End Function

	''' <summary>
	''' Actualiza los registros del arbol de trabajadores
	''' </summary>
	''' <param name="Rows">Filas con los datos a actualizar</param>
	''' <returns>Boolean</returns>
	Public Function UpdateTrabajadorTree(ByVal Rows As DataRow()) As Boolean

		' Every row becomes one UPDATE statement that sets EmpresaPadre to the row's "ParentId"
		' where IdTrab equals its "Id". The statements are joined with semicolons and sent in a
		' single ExecuteNonQuery. For example, rows (Id 5, ParentId 2) and (Id 7, ParentId 2) give
		' two statements in one batch.
		Try

			If Not Rows Is Nothing Then

				' An empty array runs nothing and still returns True. Only a null array is an
				' error.
				If Rows.Length > 0 Then

					Dim sbUpdateEmpresaPadre As New StringBuilder
					Dim strParentName As String = CLS_ClientInfo.ColumnNames.EmpresaPadre

					For Each drRows As DataRow In Rows
						' The table name is resolved once per row through
						' Functions.GetHeaderTableName, not through CLS_MAESTRA. A DBNull ParentId
						' formats as empty text, leaving the SET clause without a value, so the
						' batch fails and is wrapped.
						sbUpdateEmpresaPadre.Append(String.Format("UPDATE {0} SET {1} = {2}", Functions.GetHeaderTableName(BookName), strParentName, drRows("ParentId")))
						sbUpdateEmpresaPadre.Append(String.Format(" WHERE IdTrab = {0};", drRows("Id")))
					Next

					' The whole batch runs in one call with this instance's connection string.
					SqlHelper.ExecuteNonQuery(sbUpdateEmpresaPadre.ToString(), Me.ConnectionString)

				End If

				Return True

			Else
				Throw New Exception("Debe especificar la información del árbol de clientes y proveedores.")
			End If

		Catch ex As Exception

			Dim strMessage As String = String.Format("Ocurrió un error al intentar actualizar el árbol de Clientes y Proveedores. [CLS_TrabajadorDAL.UpdateTrabajadorTree]<br />{0}", ex.Message)
			Console.WriteLine(strMessage)
			Throw New Exception(strMessage)

		End Try

	End Function

	''' <summary>
	''' A zero or negative number, or an empty string, means "no filter" for that parameter. Each
	''' supplied value adds one condition on the client table, aliased T1. The result is a flat
	''' DataTable of display columns, not CLS_ClientInfo objects.
	''' </summary>
	Public Function GetSimpleSearchTable(ByVal ComercialName As String, ByVal RFC As String, ByVal Code As String,
																		ByVal CoreBusinessId As Integer, ByVal ExecutiveId As Integer, ByVal MarketSegmentId As Integer,
																		ByVal StatusId As Integer, ByVal ContactName As String,
																		ByVal CountryId As Integer, ByVal StateId As Integer, ByVal Phone As String,
																		ByVal CampainId As Integer) As DataTable

		Dim dtResultTable As DataTable

		Try

			' One CLS_MAESTRA resolves all nine table names with the same connection string.
			Dim objMaestra As New CLS_MAESTRA With {.ConnectionString = Me.ConnectionString}

			Dim strClientTableName As String = objMaestra.GetHeaderTableName(CLS_ClientInfo.BookName)
			Dim strTrabajadorDetailTableName As String = objMaestra.GetHeaderTableName(TrabajadorDetail.BookName)
			Dim strCoreBusinessTableName As String = objMaestra.GetHeaderTableName(CoreBusiness.BookName)
			Dim strExecutiveTableName As String = objMaestra.GetHeaderTableName(Executive.BookName)
			Dim strMarketSegmentTableName As String = objMaestra.GetHeaderTableName(MarketSegment.BookName)
			Dim strTrabajadorStatusTableName As String = objMaestra.GetHeaderTableName(TrabajadorStatus.BookName)
			Dim strCountryTableName As String = objMaestra.GetHeaderTableName(Country.BookName)
			Dim strStateTableName As String = objMaestra.GetHeaderTableName(State.BookName)
			Dim strCampaignDetailTableName As String = objMaestra.GetHeaderTableName(CampaignDetail.BookName)

			' Only the client, detail, core business, executive and state names are required here.
			' The other names are used as returned.
			If Not String.IsNullOrEmpty(strClientTableName) _
				 AndAlso Not String.IsNullOrEmpty(strTrabajadorDetailTableName) _
				 AndAlso Not String.IsNullOrEmpty(strCoreBusinessTableName) _
				 AndAlso Not String.IsNullOrEmpty(strExecutiveTableName) _
				 AndAlso Not String.IsNullOrEmpty(strStateTableName) Then

				Dim sbParams As New StringBuilder

				If Not String.IsNullOrEmpty(ComercialName) Then
					If Not String.IsNullOrEmpty(sbParams.ToString().Trim()) Then sbParams.Append(" AND ")
					' Commercial name and RFC are case-insensitive substring matches.
					sbParams.AppendFormat(" (UPPER(T1.{0}) LIKE UPPER('%{1}%'))", CLS_ClientInfo.ColumnNames.NombreComercial, sqlEscape(ComercialName))
				End If

				If Not String.IsNullOrEmpty(RFC) Then
					If Not String.IsNullOrEmpty(sbParams.ToString().Trim()) Then sbParams.Append(" AND ")
					sbParams.AppendFormat(" (UPPER(T1.{0}) LIKE UPPER('%{1}%'))", CLS_ClientInfo.ColumnNames.RFC, sqlEscape(RFC))
				End If

				If Not String.IsNullOrEmpty(Code) Then
					If Not String.IsNullOrEmpty(sbParams.ToString().Trim()) Then sbParams.Append(" AND ")
					' Code must match Clave exactly, apart from case.
					sbParams.AppendFormat(" UPPER(T1.{0}) = UPPER('{1}')", CLS_ClientInfo.ColumnNames.Clave, sqlEscape(Code))
				End If

				If (CoreBusinessId > 0) Then
					If Not String.IsNullOrEmpty(sbParams.ToString().Trim()) Then sbParams.Append(" AND ")
					' Numeric ids are written as quoted text and compared after UPPER. For
					' example, CoreBusinessId 5 gives "UPPER(T1.<CoreBusinessId>) = UPPER('5')".
					sbParams.AppendFormat(" UPPER(T1.{0}) = UPPER('{1}')", CLS_ClientInfo.ColumnNames.CoreBusinessId, CoreBusinessId)
				End If

				If (ExecutiveId > 0) Then
					If Not String.IsNullOrEmpty(sbParams.ToString().Trim()) Then sbParams.Append(" AND ")
					sbParams.AppendFormat(" UPPER(T1.{0}) = UPPER('{1}')", CLS_ClientInfo.ColumnNames.ExecutiveId, ExecutiveId)
				End If

				If (MarketSegmentId > 0) Then
					If Not String.IsNullOrEmpty(sbParams.ToString().Trim()) Then sbParams.Append(" AND ")
					sbParams.AppendFormat(" UPPER(T1.{0}) = UPPER('{1}')", CLS_ClientInfo.ColumnNames.MarketSegmentId, MarketSegmentId)
				End If

				If (StatusId > 0) Then
					If Not String.IsNullOrEmpty(sbParams.ToString().Trim()) Then sbParams.Append(" AND ")
					sbParams.AppendFormat(" UPPER(T1.{0}) = UPPER('{1}')", CLS_ClientInfo.ColumnNames.ClientStatusId, StatusId)
				End If

				If Not String.IsNullOrEmpty(ContactName) Then
					If Not String.IsNullOrEmpty(sbParams.ToString().Trim()) Then sbParams.Append(" AND ")
					' A contact name keeps a client only if its Id appears among the detail rows
					' whose contact name contains the text. The three appends produce "T1.<Id> IN
					' (SELECT DISTINCT ... WHERE UPPER(<Nombre>) LIKE UPPER('%text%')) AND T1.<Id>
					' > 0".
					sbParams.Append(String.Format(" T1.{0} IN (", CLS_ClientInfo.ColumnNames.ClientId))
					sbParams.Append(String.Format(" SELECT DISTINCT {1}.{0} FROM {1} ", CLS_ContactInfo.ColumnNames.ClientId, strTrabajadorDetailTableName))
					sbParams.Append(String.Format(" WHERE UPPER({0}) LIKE UPPER('%{1}%')) AND T1.{2} > 0", CLS_ContactInfo.ColumnNames.Nombre, sqlEscape(ContactName), CLS_ClientInfo.ColumnNames.ClientId))
				End If

				If (CountryId > 0) Then
					If Not String.IsNullOrEmpty(sbParams.ToString().Trim()) Then sbParams.Append(" AND ")
					sbParams.AppendFormat(" UPPER(T1.{0}) = UPPER('{1}')", CLS_ClientInfo.ColumnNames.CountryId, CountryId)
				End If

				If (StateId > 0) Then
					If Not String.IsNullOrEmpty(sbParams.ToString().Trim()) Then sbParams.Append(" AND ")
					sbParams.AppendFormat(" UPPER(T1.{0}) = UPPER('{1}')", CLS_ClientInfo.ColumnNames.EstadoId, StateId)
				End If

				If Not String.IsNullOrEmpty(Phone) Then
					If Not String.IsNullOrEmpty(sbParams.ToString().Trim()) Then sbParams.Append(" AND ")
					' Phone is matched as a substring of Tel1.
					sbParams.AppendFormat(" (UPPER(T1.{0}) LIKE UPPER('%{1}%'))", CLS_ClientInfo.ColumnNames.Tel1, Funciones.sqlEscape(Phone))
				End If

				If (CampainId > 0) Then
					If Not String.IsNullOrEmpty(sbParams.ToString().Trim()) Then sbParams.Append(" AND ")
					' The campaign filter uses the literal columns "ClientId" and "CampaignId" of
					' the campaign detail table. It keeps clients that appear in that campaign.
					sbParams.Append(String.Format(" T1.{0} IN (SELECT DISTINCT {2}.{1} FROM {2}", CLS_ClientInfo.ColumnNames.ClientId, "ClientId", strCampaignDetailTableName))
					sbParams.Append(String.Format(" WHERE {0} = {1}) AND T1.{2} > 0", "CampaignId", CampainId, CLS_ClientInfo.ColumnNames.ClientId))
				End If

				' These two conditions are always added, so the WHERE clause is never empty. Ids 0
				' and 1 and rows with no commercial name never appear.
				If Not String.IsNullOrEmpty(sbParams.ToString().Trim()) Then sbParams.Append(" AND ")
				sbParams.Append(String.Format(" T1.{0} > 1 AND T1.{1} IS NOT NULL ", CLS_ClientInfo.ColumnNames.ClientId, CLS_ClientInfo.ColumnNames.NombreComercial))

				Dim sbSQLQuery As New StringBuilder
				' DISTINCT folds the duplicate rows the joins can produce.
				sbSQLQuery.Append(String.Format(" SELECT DISTINCT T1.{0}, T1.{1},", CLS_ClientInfo.ColumnNames.ClientId, CLS_ClientInfo.ColumnNames.Clave))
				sbSQLQuery.Append(String.Format(" T1.{0},", CLS_ClientInfo.ColumnNames.NombreComercial))
				sbSQLQuery.Append(String.Format(" T1.{0}, T1.{1} [Ciudad],", CLS_ClientInfo.ColumnNames.RFC, CLS_ClientInfo.ColumnNames.Ciudad))
				sbSQLQuery.Append(String.Format(" T8.{0} [Estado],", State.NameField))
				sbSQLQuery.Append(String.Format(" T7.{0} [Pais],", Country.NameField))
				' Giro and Ejecutivo read the column named by CLS_ContactInfo.ColumnNames.Nombre
				' from the core business and executive tables.
				sbSQLQuery.Append(String.Format(" T3.{0} [Giro],", CLS_ContactInfo.ColumnNames.Nombre))
				sbSQLQuery.Append(String.Format(" T4.{0} [Ejecutivo]", CLS_ContactInfo.ColumnNames.Nombre))
				sbSQLQuery.Append(String.Format(" FROM {0} T1", strClientTableName))
				sbSQLQuery.Append(String.Format(" LEFT OUTER JOIN {0} T3 ON T3.{1} = T1.{1}", strCoreBusinessTableName, CLS_ClientInfo.ColumnNames.CoreBusinessId))
				sbSQLQuery.Append(String.Format(" LEFT OUTER JOIN {0} T4 ON T4.{1} = T1.{1}", strExecutiveTableName, CLS_ClientInfo.ColumnNames.ExecutiveId))
				' T5 and T6 add no columns. Being LEFT joins, they cannot remove client rows.
				sbSQLQuery.Append(String.Format(" LEFT OUTER JOIN {0} T5 ON T5.{1} = T1.{1} AND T1.{2} > 0", strMarketSegmentTableName, CLS_ClientInfo.ColumnNames.MarketSegmentId, CLS_ClientInfo.ColumnNames.ClientId))
				sbSQLQuery.Append(String.Format(" LEFT OUTER JOIN {0} T6 ON T6.{1} = T1.{1} AND T1.{2} > 0", strTrabajadorStatusTableName, CLS_ClientInfo.ColumnNames.ClientStatusId, CLS_ClientInfo.ColumnNames.ClientId))
				sbSQLQuery.Append(String.Format(" LEFT OUTER JOIN {0} T7 ON T7.{1} = T1.{1}", strCountryTableName, CLS_ClientInfo.ColumnNames.CountryId))
				sbSQLQuery.Append(String.Format(" LEFT OUTER JOIN {0} T8 ON T8.{1} = T1.{1}", strStateTableName, CLS_ClientInfo.ColumnNames.EstadoId))
				' The filter text is wrapped in parentheses, so it acts as one condition.
				sbSQLQuery.Append(String.Format(" WHERE ({0})", sbParams.ToString()))

				dtResultTable = SqlHelper.ExecuteDatatable(sbSQLQuery.ToString(), Me.ConnectionString)

			Else
				Throw New Exception("Debe especificar el nombre de la tabla encabezado relacionada con el libro " & BookName)
			End If

		Catch ex As Exception

			Dim strMessage As String = String.Format("Ocurrió un error al intentar buscar un libro. [CLS_TrabajadorDAL.GetSimpleSearchTable]<br />{0}", ex.Message)
			Console.WriteLine(strMessage)
			Throw New Exception(strMessage)

		End Try

		Return dtResultTable

	End Function



	''' <summary>
	''' Obtiene el reporte arbol de trabajador
	''' </summary>
	''' <returns>DataTable</returns>
	Public Function GetTrabajadorTreeProduction(ByVal HotelId As Integer,
																	 ByVal InitialDate As DateTime, ByVal FinalDate As DateTime) As DataTable

		' Assigned only by the query, since the Catch always rethrows.
		Dim dtResultTable As DataTable

		Try

			Dim sbSQLQuery As New StringBuilder

			' The general configuration supplies FR240010BookId, the book whose table holds the
			' dated rows.
			Dim objGeneralConfig As LORVAVEX.MINETRA.CoreFoundation.Front.EntityObjects.CLS_GeneralConfigInfo = LORVAVEX.MINETRA.CoreFoundation.Front.DataLayer.CLS_GeneralConfigDAL.GetEntityObject()

			Dim sbParams As New StringBuilder

			' Hotel Id
			If HotelId > 0 Then
				' A HotelId of 0 or less means no hotel filter.
				sbParams.Append(String.Format(" AND T2.CorteFechasHotel = {0}", HotelId))
			End If


			' Both dates are inclusive bounds in the FRONT.DATE_FORMAT text. sbParams always
			' starts with " AND ", because it follows an existing condition. In the first half it
			' is added to the join's ON clause, and in the second half after "WHERE 1 = 1". For
			' example, hotel 4 gives " AND T2.CorteFechasHotel = 4 AND T2.FechaCorte BETWEEN '...'
			' AND '...'".
			sbParams.Append(String.Format(" AND T2.FechaCorte BETWEEN '{0}' AND '{1}'",
																			Format(InitialDate, FRONT.DATE_FORMAT),
																			Format(FinalDate, FRONT.DATE_FORMAT)))

			Dim instanceClienteMaestra As New CLS_MAESTRA() With {.ConnectionString = Me.ConnectionString}

			Dim strClientTableName As String = instanceClienteMaestra.GetHeaderTableName(CLS_ClientInfo.BookName)
			Dim strFR240010BookId As String = instanceClienteMaestra.GetHeaderTableName(objGeneralConfig.FR240010BookId)
			Dim strExecutiveTableName As String = instanceClienteMaestra.GetHeaderTableName(Executive.BookName)

			' Every row gets a constant column, trabajadorInvitado, with the value 0.
			sbSQLQuery.AppendLine("SELECT *, 0 [trabajadorInvitado] ")
			sbSQLQuery.AppendLine("FROM (")
			sbSQLQuery.AppendLine("SELECT DISTINCT ")
			' The first half lists each client with activity in the range, together with its
			' EmpresaPadre, its Clave and its name as [value].
			sbSQLQuery.AppendLine(String.Format("T1.{0}, T1.{1}, T1.{2}, ", CLS_ClientInfo.ColumnNames.ClientId, CLS_ClientInfo.ColumnNames.EmpresaPadre, CLS_ClientInfo.ColumnNames.Clave))
			sbSQLQuery.AppendLine(String.Format("T1.{0} [value] ", CLS_ClientInfo.ColumnNames.NombreComercial))
			sbSQLQuery.AppendLine(String.Format("FROM {0} T1 ", strClientTableName))
			' Clients and dated rows are matched by Clave, with the hotel and date filters inside
			' the ON clause.
			sbSQLQuery.AppendLine(String.Format("INNER JOIN {0} T2 ON T2.{1} = T1.{1}{2} ", strFR240010BookId, CLS_ClientInfo.ColumnNames.Clave, sbParams.ToString()))
			' The EXISTS subquery does not refer to T1 or T2. It is true for every row when any
			' executive row has Tipo 'T', and false for every row otherwise.
			sbSQLQuery.AppendLine(String.Format("AND EXISTS (SELECT 1 FROM {0} WHERE {0}.Tipo = '{1}') ", strExecutiveTableName, "T"))
			' UNION drops exact duplicate rows, so a parent reached through several children
			' appears once.
			sbSQLQuery.AppendLine("UNION")
			' The second half of the UNION turns each parent into a root row. Its Id is the
			' child's EmpresaPadre, its parent is -1, and it carries the parent's own Clave and
			' NombreComercial. The halves are matched by position, so both must keep the order Id,
			' parent, Clave, value. The result column names come from the first half.
			sbSQLQuery.AppendLine(String.Format("SELECT T3.{0}, -1, T4.{1}, T4.{2} [value] ", CLS_ClientInfo.ColumnNames.EmpresaPadre, CLS_ClientInfo.ColumnNames.Clave, CLS_ClientInfo.ColumnNames.NombreComercial))
			' T3 collects the same clients as the first half, using the same filters.
			sbSQLQuery.AppendLine("FROM (")
			sbSQLQuery.AppendLine("SELECT DISTINCT ")
			sbSQLQuery.AppendLine("T1.* ")
			sbSQLQuery.AppendLine(String.Format("FROM {0} T2 ", strFR240010BookId))
			sbSQLQuery.AppendLine(String.Format("INNER JOIN {0} T1 ON T1.{1} = T2.{1} ", strClientTableName, CLS_ClientInfo.ColumnNames.Clave))
			sbSQLQuery.AppendLine(String.Format("WHERE 1 = 1{0} ", sbParams.ToString()))
			' T4 is the parent client. If no row has the EmpresaPadre as its Id, the root row
			' still appears, with a NULL Clave and a NULL value.
			sbSQLQuery.AppendLine(String.Format(") T3 LEFT JOIN {0} T4 ON T4.{1} = T3.{2} ", strClientTableName, CLS_ClientInfo.ColumnNames.ClientId, CLS_ClientInfo.ColumnNames.EmpresaPadre))
			' ORDER BY 1 sorts by the first column, the Id, so parents and children are
			' interleaved by Id.
			sbSQLQuery.AppendLine(") Result ORDER BY 1 ")

			dtResultTable = SqlHelper.ExecuteDatatable(sbSQLQuery.ToString(), Me.ConnectionString)

		Catch ex As Exception
			Dim strMessage As String = String.Format("Ocurrió un error al generar el reporte árbol de trabajadores. [CLS_TrabajadorDAL.GetTrabajadorTreeProduction]<br />{0}", ex.Message)
			Console.WriteLine(strMessage)
			Throw New Exception(strMessage)
		End Try

		Return dtResultTable

	End Function

	''' <summary>
	''' Only the executive table name is checked. When it is empty, the method returns Nothing
	''' without an exception.
	''' </summary>
	Public Function GetSimpleTreeReport() As DataTable

		' Remains Nothing when the executive table name is empty.
		Dim dtResult As DataTable = Nothing

		Try

			Dim strExecutiveTableName As String = (New CLS_MAESTRA With {.ConnectionString = Me.ConnectionString}).GetHeaderTableName(Executive.BookName)
			If Not String.IsNullOrEmpty(strExecutiveTableName) Then
				Dim sbSQLQuery As New StringBuilder

				sbSQLQuery.AppendLine(String.Format("SELECT T1.{0}, ", CLS_ClientInfo.ColumnNames.ClientId))
				sbSQLQuery.AppendLine(String.Format(" T1.{0}, ", CLS_ClientInfo.ColumnNames.EmpresaPadre))
				sbSQLQuery.AppendLine(String.Format("  T1.{0}, ", CLS_ClientInfo.ColumnNames.Clave))
				sbSQLQuery.AppendLine(String.Format(" T1.{0},", CLS_ClientInfo.ColumnNames.NombreComercial))
				sbSQLQuery.AppendLine(String.Format(" T2.Nombre [{0}], ", "Ejecutivo"))
				sbSQLQuery.AppendLine(String.Format("  T1.{0},", CLS_ClientInfo.ColumnNames.RFC))
				sbSQLQuery.AppendLine(String.Format(" T1.{0} [Ciudad], ", CLS_ClientInfo.ColumnNames.Ciudad))
				sbSQLQuery.AppendLine(String.Format(" T4.{0} [Estado]", State.NameField))
				sbSQLQuery.AppendLine(String.Format(" FROM {0} T1", Functions.GetHeaderTableName(BookName)))
				' The executive join is INNER, so clients whose ExecutiveId has no matching
				' executive are dropped.
				sbSQLQuery.AppendLine(String.Format(" INNER JOIN {0} T2 ON T2.{2} = T1.{1} ", strExecutiveTableName, CLS_ClientInfo.ColumnNames.ExecutiveId, "Id"))
				' T3 contributes no columns. Its LEFT join keeps every client row.
				sbSQLQuery.AppendLine(String.Format(" LEFT OUTER JOIN {0} T3 ON T3.{1} = T1.{1} AND T1.{2} > 0 ", Functions.GetHeaderTableName(CoreBusiness.BookName), CLS_ClientInfo.ColumnNames.CoreBusinessId, CLS_ClientInfo.ColumnNames.ClientId))
				sbSQLQuery.AppendLine(String.Format(" LEFT OUTER JOIN {0} T4 ON T4.{1} = T1.{1} AND T1.{2} > 0 ", Functions.GetHeaderTableName(State.BookName), CLS_ClientInfo.ColumnNames.EstadoId, CLS_ClientInfo.ColumnNames.ClientId))
				' Lists active clients with an Id above 1, sorted by commercial name.
				sbSQLQuery.AppendLine(String.Format(" WHERE T1.{0} > 1 AND T1.{1} = 1 ORDER BY T1.{2} ", CLS_ClientInfo.ColumnNames.ClientId, CLS_ClientInfo.ColumnNames.IsActive, CLS_ClientInfo.ColumnNames.NombreComercial))

				dtResult = SqlHelper.ExecuteDatatable(sbSQLQuery.ToString(), Me.ConnectionString)

			End If

		Catch ex As Exception

			' The message names a different class, but the prefix is built the same way as in the
			' other methods.
			Dim strMessage As String = String.Format("Ocurrió un error al intentar obtener la tabla de ayuda. [CLS_KardexObjDAL.GetSimpleTreeReport]<br />{0}", ex.Message)
			Console.WriteLine(strMessage)
			Throw New Exception(strMessage)

		End Try

		Return dtResult

	End Function

	''' <summary>
	''' Checks run in this order: StatCode1 present, general configuration present, both required
	''' table names present, then the code resolves to an Id. Each failed check throws inside the
	''' Try and is wrapped with the GetStatisticReport prefix.
	''' </summary>
	Public Function GetStatisticReport(ByVal CloseDate As DateTime, ByVal HotelId As Integer, ByVal StatCode1 As String, ByVal StatCode2 As String) As DataTable

		Dim dtResultTable As DataTable

		Try

			If Not String.IsNullOrEmpty(StatCode1) Then

				' The configuration supplies the ids of the books used below. An Id of 0 or less
				' is treated as no configuration.
				Dim objGeneralConfig As LORVAVEX.MINETRA.CoreFoundation.Front.EntityObjects.CLS_GeneralConfigInfo = LORVAVEX.MINETRA.CoreFoundation.Front.DataLayer.CLS_GeneralConfigDAL.GetEntityObject()

				If objGeneralConfig.Id > 0 Then

					Dim objMaestra As New CLS_MAESTRA With {.ConnectionString = Me.ConnectionString}
					' Six table names are resolved, but only the configuration table and the
					' FR240010 table are checked before use.
					Dim strTabConfigBookId As String = objMaestra.GetHeaderTableName(objGeneralConfig.TabConfBookId)
					Dim strFR240010BookId As String = objMaestra.GetHeaderTableName(objGeneralConfig.FR240010BookId)
					Dim strEstadoCuenta As String = objMaestra.GetHeaderTableName(objGeneralConfig.Tab_EstBookId)
					Dim strIdEstadoCuenta As String = objMaestra.GetHeaderTableName(EstadoCuenta.BookId)
					Dim strCorteFechasHotel As String = objMaestra.GetHeaderTableName(BookName)
					Dim strExecutiveTableName As String = objMaestra.GetHeaderTableName(Executive.BookName)

					If Not String.IsNullOrEmpty(strTabConfigBookId) AndAlso Not String.IsNullOrEmpty(strFR240010BookId) Then

						Dim objStatisticCode1 As Object
						' Starts at 0, so when StatCode2 is empty the "> 0" test below fails and
						' the second code is ignored.
						Dim objStatisticCode2 As Object = 0

						' Looks up the Id of the code for this hotel. A missing code gives Nothing
						' and fails the check below.
						objStatisticCode1 = SqlHelper.ExecuteScalar(String.Format("SELECT Id FROM {0} WHERE Codigo = '{1}' AND IdHotel = {2}", strTabConfigBookId, sqlEscape(StatCode1), HotelId), Me.ConnectionString)

						If Not String.IsNullOrEmpty(StatCode2) Then
							objStatisticCode2 = SqlHelper.ExecuteScalar(String.Format("SELECT Id FROM {0} WHERE Codigo = '{1}' AND IdHotel = {2}", strTabConfigBookId, sqlEscape(StatCode2), HotelId), Me.ConnectionString)
						End If

						' The first code must resolve to a positive number. A second code that
						' does not resolve is dropped silently, not reported.
						If Not objStatisticCode1 Is Nothing AndAlso IsNumeric(objStatisticCode1) AndAlso CInt(objStatisticCode1) > 0 Then

							' Ids are placed in quotes as text, for example '12'.
							Dim strValueStatCode1 As String = String.Format("'{0}'", objStatisticCode1)
							Dim strValueStatCode2 As String = String.Empty

							If Not objStatisticCode2 Is Nothing AndAlso IsNumeric(objStatisticCode2) AndAlso CInt(objStatisticCode2) > 0 Then
								strValueStatCode2 = String.Format("'{0}'", objStatisticCode2)
							End If

							' The statistic condition is built in two forms: one qualified with
							' the FR240010 table name for the main join, and one using the alias F
							' for the total subqueries. Codes resolving to 12 and 15 give "
							' (<FR>.DetailStatisticId = '12') OR (<FR>.DetailStatisticId = '15')"
							' and "F.DetailStatisticId = '12' OR F.DetailStatisticId = '15'".
							Dim strDetailStatisticIdJoin1 As String = String.Format("{0}.DetailStatisticId = {1}", strFR240010BookId, strValueStatCode1)
							Dim strDetailStatisticIdJoin2 As String = String.Empty

							Dim objDetailStatisticIdsSelect As New StringBuilder(String.Format(" ({0})", strDetailStatisticIdJoin1))
							Dim objDetailStatisticIdsInnerSelect As New StringBuilder(String.Format("{0}.DetailStatisticId = {1}", "F", strValueStatCode1))

							If Not String.IsNullOrEmpty(strValueStatCode2) Then

								strDetailStatisticIdJoin2 = String.Format("{0}.DetailStatisticId = {1}", strFR240010BookId, strValueStatCode2)
								objDetailStatisticIdsSelect.Append(String.Format(" OR ({0})", strDetailStatisticIdJoin2))
								objDetailStatisticIdsInnerSelect.Append(String.Format(" OR {0}.DetailStatisticId = {1}", "F", strValueStatCode2))

							End If

							Dim sbSQLQuery As New StringBuilder
							' Selects every column of both account tables and of the executive
							' table, followed by the totals and the FR240010 columns.
							sbSQLQuery.AppendLine(String.Format(" SELECT {0}.*, {1}.*, ", strEstadoCuenta, strIdEstadoCuenta))
							sbSQLQuery.AppendLine(String.Format(" {0}.*, ", strExecutiveTableName))
							' These five totals read the FR240010 rows of the hotel and the
							' statistic codes. For a CloseDate of 15 March,
							' ImporteMes sums all of March of that year, including days after the
							' 15th. ImporteAnio sums the whole calendar year.
							sbSQLQuery.AppendLine(String.Format(" (SELECT SUM(F.Importe) FROM {0} F WHERE F.FechaCorte = '{1}' AND F.CorteFechasHotel = {2} AND ({3})) [ImporteDia], ", strFR240010BookId, Format(CloseDate, FRONT.DATE_FORMAT), HotelId, objDetailStatisticIdsInnerSelect))
							sbSQLQuery.AppendLine(String.Format(" (SELECT SUM(F.Importe) FROM {0} F WHERE MONTH(F.FechaCorte) = MONTH('{1}') AND YEAR(F.FechaCorte) = YEAR('{1}') AND F.CorteFechasHotel = {2} AND ({3})) [ImporteMes], ", strFR240010BookId, Format(CloseDate, FRONT.DATE_FORMAT), HotelId, objDetailStatisticIdsInnerSelect))
							sbSQLQuery.AppendLine(String.Format(" (SELECT SUM(F.Importe) FROM {0} F WHERE YEAR(F.FechaCorte) = YEAR('{1}') AND F.CorteFechasHotel = {2} AND ({3})) [ImporteAnio], ", strFR240010BookId, Format(CloseDate, FRONT.DATE_FORMAT), HotelId, objDetailStatisticIdsInnerSelect))
							sbSQLQuery.AppendLine(String.Format(" (SELECT SUM(F.Cantidad) FROM {0} F WHERE F.FechaCorte = '{1}' AND F.CorteFechasHotel = {2} AND ({3})) [CantidadDia], ", strFR240010BookId, Format(CloseDate, FRONT.DATE_FORMAT), HotelId, objDetailStatisticIdsInnerSelect))
							sbSQLQuery.AppendLine(String.Format(" (SELECT SUM(F.Cantidad) FROM {0} F WHERE YEAR(F.FechaCorte) = YEAR('{1}') AND F.CorteFechasHotel = {2} AND ({3})) [CantidadAnio], ", strFR240010BookId, Format(CloseDate, FRONT.DATE_FORMAT), HotelId, objDetailStatisticIdsInnerSelect))
							sbSQLQuery.AppendLine(String.Format(" {0}.CorteFechasHotel, ", strFR240010BookId))
							sbSQLQuery.AppendLine(String.Format(" {0}.FechaCorte, ", strFR240010BookId))
							sbSQLQuery.AppendLine(String.Format(" {0}.DetailStatisticId, ", strFR240010BookId))
							sbSQLQuery.AppendLine(String.Format(" {0}.Importe, ", strFR240010BookId))
							sbSQLQuery.AppendLine(String.Format(" {0}.Cantidad, ", strFR240010BookId))
							' ParentId links each dated row to the Id of the second account table
							' in the join below.
							sbSQLQuery.AppendLine(String.Format(" {0}.ParentId FROM {0} ", strFR240010BookId))
							sbSQLQuery.AppendLine(String.Format(" INNER JOIN {0} ", strEstadoCuenta))
							' The statistic filter sits in this ON clause, so only rows of the
							' given statistic codes are returned.
							sbSQLQuery.AppendLine(String.Format(" ON {0}.CorteFechasHotel = {2} AND {0}.IdTrab = {3}.IdTrab AND ({1}) ", strEstadoCuenta, objDetailStatisticIdsSelect, HotelId, strFR240010BookId))
							sbSQLQuery.AppendLine(String.Format(" INNER JOIN {0} ", strIdEstadoCuenta))
							sbSQLQuery.AppendLine(String.Format(" ON {1}.Id = {0}.ParentId ", strFR240010BookId, strIdEstadoCuenta))
							' T is this book's table, matched to the account rows by IdTrab.
							sbSQLQuery.AppendLine(String.Format(" LEFT OUTER JOIN {0} T ", strCorteFechasHotel))
							sbSQLQuery.AppendLine(String.Format(" ON T.IdTrab = {0}.IdTrab ", strEstadoCuenta))
							' Because the executive join is INNER and tests T's columns, a row
							' without a match in T is dropped here. A row whose EmpresaPadre is
							' not an IdTrab of this book is dropped as well.
							sbSQLQuery.AppendLine(String.Format(" INNER JOIN {0} ", strExecutiveTableName))
							sbSQLQuery.AppendLine(String.Format(" ON {0}.Id = T.IdEjecutivo ", strExecutiveTableName))
							sbSQLQuery.AppendLine(String.Format(" AND T.EmpresaPadre IN (SELECT IdTrab FROM {0}) ", strCorteFechasHotel))
							sbSQLQuery.AppendLine(" WHERE 1 = 1 ")
							' The outer rows are limited to the close date and the hotel, while
							' the totals above cover the month and the year.
							sbSQLQuery.AppendLine(String.Format(" AND {0}.FechaCorte = '{1}' ", strFR240010BookId, Format(CloseDate, FRONT.DATE_FORMAT)))
							sbSQLQuery.AppendLine(String.Format(" AND {0}.CorteFechasHotel = {1} ", strFR240010BookId, HotelId))
							' Rows are ordered by worker, then executive, then account entry.
							sbSQLQuery.AppendLine(String.Format(" ORDER BY {0}.IdTrab, {1}.Id, {2}.Id ", strEstadoCuenta, strExecutiveTableName, strIdEstadoCuenta))

							dtResultTable = SqlHelper.ExecuteDatatable(sbSQLQuery.ToString(), Me.ConnectionString)

						Else
							' Raised when the first code does not resolve to a positive Id for
							' this hotel.
							Throw New Exception("No se definió el código de estadística 1.")
						End If

					Else
						Throw New Exception("Debe especificar el nombre de la tabla encabezado relacionada con los libros de la configuración general.")
					End If

				Else
					' Raised when the general configuration has no positive Id.
					Throw New Exception("No existe una configuración general de eTrabajador seleccionada.")
				End If

			Else
				Throw New Exception("No se ha definido un código de estadística.")
			End If

		Catch ex As Exception

			' Errors from every check above arrive here and are rethrown with this prefix.
			Dim strMessage As String = String.Format("Ocurrió un error al intentar buscar un libro. [CLS_TrabajadorDAL.GetStatisticReport]<br />{0}", ex.Message)
			Console.WriteLine(strMessage)
			Throw New Exception(strMessage)

		End Try

		Return dtResultTable

	End Function

End Class
End Namespace
