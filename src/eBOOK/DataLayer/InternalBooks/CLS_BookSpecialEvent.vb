' Reads, inserts, updates and searches special-event records of the book named by BookName,
' mapping each table row to a BookSpecialEventInfo. Reads first resolve the physical header table
' through Functions.GetHeaderTableName, run a SELECT on CONFIG.SystemConnectionString, and turn
' every returned row into an entity through the DataRow overload of GetEntityObject. Writes build
' a list of CLS_FieldValues keyed by the column-name constants and pass it, with BookName, to
' Functions.InsertinBook or Functions.UpdateinBook. Errors are printed to the console and then
' rethrown, except in Update, which returns -1 instead.
Imports System.Text
Imports LORVAVEX.PROCNASA
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.DataAccess.SQL
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.InternalBooks
Imports LORVAVEX.PROCNASA.GLOBAL


Namespace eBOOK.DataLayer.InternalBooks

    Public Class CLS_BookSpecialEvent


#Region "Book Definition Constants (Language standard)"

        ''' <summary>
        ''' BookName is the logical key handed to the Functions helpers, while the other constants
        ''' are column names used both when reading rows and when building field lists, so each one
        ''' must match a column of the header table.
        ''' </summary>
        Public Const BookName As String = "iSpecialEvent_Sist"
        Public Const IdField As String = "num_doc"
        Public Const BookIdField As String = "BookId"
        Public Const ViewIdField As String = "ViewId"
        Public Const EventTypeIdField As String = "EventTypeId"
        Public Const xBookDelegateNameField As String = "xBookDelegateName"
        Public Const InParameters As String = "InParameters"
        Public Const OutParameters As String = "OutParameters"

#End Region

#Region "Select operations"

        ''' <summary>
        ''' Loads one record by its num_doc value and returns Nothing when the header table name
        ''' comes back null or blank or when no row matches; if several rows match, only the first
        ''' is mapped.
        ''' </summary>
        Public Shared Function GetEntityObject(ByVal Id As Long) As BookSpecialEventInfo

            Dim retorno As BookSpecialEventInfo = Nothing

            Try

                Dim TableName As String = Functions.GetHeaderTableName(CLS_BookSpecialEvent.BookName)

                If TableName IsNot Nothing AndAlso TableName.Trim <> String.Empty Then

                    ' Id is a Long, so it is formatted into the WHERE clause as a bare number
                    ' without quotes.
                    Dim Ds As DataTable = SQLDisconectedSchema.ExecuteDatatable(String.Format("SELECT * From {0} where {1} = {2}", TableName, CLS_BookSpecialEvent.IdField, Id), CONFIG.SystemConnectionString)

                    If Ds IsNot Nothing AndAlso Ds.Rows.Count > 0 Then

                        retorno = GetEntityObject(Ds.Rows(0))

                    End If
                End If

            Catch ex As Exception
                Console.WriteLine(String.Format("Error al Consultar la información de la clase  Error: {0}", ex.Message))
                Throw ex
            End Try

            Return retorno

        End Function

        ''' <summary>
        ''' Every column is read by name, so the row must contain all seven columns or the indexer
        ''' throws; a null row raises an exception instead of returning Nothing.
        ''' </summary>
        Public Shared Function GetEntityObject(ByVal Row As DataRow) As BookSpecialEventInfo

            Dim retorno As BookSpecialEventInfo

            Try

                Dim newEntity As New BookSpecialEventInfo

                If Row IsNot Nothing Then

                    With newEntity

                        ' Columns that hold DBNull are skipped, leaving those properties at
                        ' whatever a new BookSpecialEventInfo holds.
                        If Not IsDBNull(Row(CLS_BookSpecialEvent.IdField)) Then .Id = Row(CLS_BookSpecialEvent.IdField)
                        If Not IsDBNull(Row(CLS_BookSpecialEvent.BookIdField)) Then .BookId = Row(CLS_BookSpecialEvent.BookIdField)
                        If Not IsDBNull(Row(CLS_BookSpecialEvent.ViewIdField)) Then .ViewId = Row(CLS_BookSpecialEvent.ViewIdField)
                        ' The stored integer is converted to the eEventType enum, and CType does
                        ' not check that the number matches a defined member.
                        If Not IsDBNull(Row(CLS_BookSpecialEvent.EventTypeIdField)) Then .EventTypeId = CType(Row(CLS_BookSpecialEvent.EventTypeIdField), BookSpecialEventInfo.eEventType)
                        ' This column is not checked for DBNull; DBNull.ToString gives an empty
                        ' string, so a null delegate name becomes an empty string here.
                        .xBookDelegateName = Row(CLS_BookSpecialEvent.xBookDelegateNameField).ToString.Trim()
                        If Not IsDBNull(Row(CLS_BookSpecialEvent.InParameters)) Then .InParameters = Row(CLS_BookSpecialEvent.InParameters)
                        If Not IsDBNull(Row(CLS_BookSpecialEvent.OutParameters)) Then .OutParameters = Row(CLS_BookSpecialEvent.OutParameters)

                    End With

                Else

                    Throw New Exception("La Fila Asociada al Objeto es nula")

                End If

                retorno = newEntity

            Catch ex As Exception
                Console.WriteLine(String.Format("Error al Consultar la información de la clase  Error: {0}", ex.Message))
                Throw ex
            End Try

            Return retorno

        End Function

#End Region

#Region "Insert operations"

        ''' <summary>
        ''' Writes all six data columns, including InParameters and OutParameters; Id is not in the
        ''' field list, and the Integer returned by Functions.InsertinBook is passed straight back
        ''' to the caller.
        ''' </summary>
        Public Shared Function Insert(ByVal SpecialEventInfo As BookSpecialEventInfo) As Integer

            Dim retorno As Integer

            Try

                Dim ListFields As New List(Of CLS_FieldValues)
                With SpecialEventInfo
                    'Add Book info
                    ListFields.Add(New CLS_FieldValues(CLS_BookSpecialEvent.BookIdField, .BookId, FieldType.Numero))
                    ListFields.Add(New CLS_FieldValues(CLS_BookSpecialEvent.ViewIdField, .ViewId, FieldType.Numero))
                    ListFields.Add(New CLS_FieldValues(CLS_BookSpecialEvent.EventTypeIdField, .EventTypeId, FieldType.Numero))
                    ListFields.Add(New CLS_FieldValues(CLS_BookSpecialEvent.xBookDelegateNameField, .xBookDelegateName, FieldType.Texto))
                    ListFields.Add(New CLS_FieldValues(CLS_BookSpecialEvent.InParameters, .InParameters, FieldType.Texto))
                    ListFields.Add(New CLS_FieldValues(CLS_BookSpecialEvent.OutParameters, .OutParameters, FieldType.Texto))
                End With

                retorno = Functions.InsertinBook(CLS_BookSpecialEvent.BookName, ListFields, Nothing)

            Catch ex As Exception
                Console.WriteLine(String.Format("Error al Consultar la información la lista de relaciones Autor - Libro.  Error: {0}", ex.Message))
                Throw ex
            End Try

            Return retorno

        End Function

#End Region

#Region "Update operations"

        ''' <summary>
        ''' Only four columns are sent, so InParameters and OutParameters are not written by this
        ''' method; any exception is logged and turned into a return value of -1, so callers must
        ''' check the result rather than catch.
        ''' </summary>
        Public Shared Function Update(ByVal SpecialEventInfo As BookSpecialEventInfo) As Long

            Dim retorno As Long

            Try

                Dim ListFields As New List(Of CLS_FieldValues)


                With SpecialEventInfo
                    'Add Book info
                    ListFields.Add(New CLS_FieldValues(CLS_BookSpecialEvent.BookIdField, .BookId, FieldType.Numero))
                    ListFields.Add(New CLS_FieldValues(CLS_BookSpecialEvent.ViewIdField, .ViewId, FieldType.Numero))
                    ListFields.Add(New CLS_FieldValues(CLS_BookSpecialEvent.EventTypeIdField, .EventTypeId, FieldType.Numero))
                    ListFields.Add(New CLS_FieldValues(CLS_BookSpecialEvent.xBookDelegateNameField, .xBookDelegateName, FieldType.Texto))

                    ' The record to change is selected by the entity's Id, and the helper's result
                    ' becomes the return value.
                    retorno = Functions.UpdateinBook(CLS_BookSpecialEvent.BookName, ListFields, Nothing, .Id)
                End With

            Catch ex As Exception
                Console.WriteLine(String.Format("Error al Actualizar el evento.  Error: {0}", ex.Message))
                retorno = -1
            End Try

            Return retorno

        End Function

#End Region

#Region "Specific operations"

        ''' <summary>
        ''' Searches by example: each property is compared with a freshly built
        ''' BookSpecialEventInfo, and only properties that differ add an equality condition, joined
        ''' by AND. For example, with BookId set to 5 and everything else left at its default, the
        ''' query becomes SELECT * FROM header table WHERE BookId = 5 AND num_doc &gt; 0. Because of
        ''' this, a property cannot be searched for its default value. When no rows match, the
        ''' method returns Nothing rather than an empty list.
        ''' </summary>
        Public Shared Function FindBy(SpecialEvent As BookSpecialEventInfo) As List(Of BookSpecialEventInfo)

            Dim retorno As List(Of BookSpecialEventInfo) = Nothing

            Try

                If SpecialEvent IsNot Nothing Then

                    Dim headerBook As String = Functions.GetHeaderTableName(CLS_BookSpecialEvent.BookName)

                    If Not String.IsNullOrEmpty(headerBook) Then

                        'Created a default Element
                        Dim RefEvent As New BookSpecialEventInfo()
                        Dim SqlQuery As New StringBuilder

                        With SpecialEvent

                            If .BookId <> RefEvent.BookId Then
                                ' The AND separator is added only once the builder already holds a
                                ' condition, so the first condition has no leading connector.
                                If SqlQuery.ToString.Trim() <> String.Empty Then SqlQuery.Append(" AND ")
                                SqlQuery.Append(String.Format("{0} = {1}", CLS_BookSpecialEvent.BookIdField, .BookId))
                            End If

                            If .ViewId <> RefEvent.ViewId Then
                                If SqlQuery.ToString.Trim() <> String.Empty Then SqlQuery.Append(" AND ")
                                SqlQuery.Append(String.Format("{0} = {1}", CLS_BookSpecialEvent.ViewIdField, .ViewId))
                            End If

                            If .EventTypeId <> RefEvent.EventTypeId Then
                                If SqlQuery.ToString.Trim() <> String.Empty Then SqlQuery.Append(" AND ")
                                ' The D format writes the enum as its integer value instead of its
                                ' member name, which matches the numeric column.
                                SqlQuery.Append(String.Format("{0} = {1:D}", CLS_BookSpecialEvent.EventTypeIdField, .EventTypeId))
                            End If

                            If .Id <> RefEvent.Id Then
                                If SqlQuery.ToString.Trim() <> String.Empty Then SqlQuery.Append(" AND ")
                                SqlQuery.Append(String.Format("{0} = {1}", CLS_BookSpecialEvent.IdField, .Id))
                            End If

                            If .xBookDelegateName <> RefEvent.xBookDelegateName Then
                                If SqlQuery.ToString.Trim() <> String.Empty Then SqlQuery.Append(" AND ")
                                ' The delegate name is the only text criterion, so it alone is
                                ' passed through sqlEscape and wrapped in single quotes.
                                SqlQuery.Append(String.Format("{0} = '{1}'", CLS_BookSpecialEvent.xBookDelegateNameField, LORVAVEX.PROCNASA.Funciones.sqlEscape(.xBookDelegateName)))
                            End If

                        End With

                        ' The num_doc > 0 condition is always appended, so the WHERE clause is
                        ' never empty even when no property differs from the default, and rows
                        ' with non-positive ids are left out.
                        If SqlQuery.ToString.Trim() <> String.Empty Then SqlQuery.Append(" AND ")
                        SqlQuery.Append(String.Format("{0} > 0", CLS_BookSpecialEvent.IdField))

                        Dim ds As DataTable = SQLDisconectedSchema.ExecuteDatatable(String.Format("SELECT * FROM {0} WHERE {1}", headerBook, SqlQuery.ToString), CONFIG.SystemConnectionString)

                        If ds IsNot Nothing AndAlso ds.Rows.Count > 0 Then

                            Dim NewList As New List(Of BookSpecialEventInfo)

                            For Each Row As DataRow In ds.Rows

                                Dim FL As BookSpecialEventInfo
                                ' GetEntityObject throws on a row that lacks a column, which
                                ' aborts the whole search rather than skipping that row.
                                FL = GetEntityObject(Row)

                                'Se agrega el elemento a la Lista
                                If FL IsNot Nothing AndAlso FL.Id > 0 Then NewList.Add(FL)

                            Next

                            retorno = NewList

                        End If
                    Else
                        ' A header table that cannot be resolved is treated as an error here,
                        ' while GetEntityObject(Id) returns Nothing in the same case.
                        Throw New Exception(String.Format("La Tabla Cabecera para el Libro '{0}' no está definida en el diccionario de datos", CLS_BookSpecialEvent.BookName))
                    End If
                Else
                    Throw New Exception("Los Parámetros de búsqueda están Vacíos")
                End If

            Catch ex As Exception
                Dim MsgError As String = String.Format("Error al buscar instancias relacionadas.  Error: {0}", ex.Message)
                Console.WriteLine(MsgError)
                ' Callers receive a new Exception carrying only the prefixed message, and the
                ' original exception is not attached as its inner exception.
                Throw New Exception(MsgError)
            End Try

            Return retorno

        End Function


#End Region

    End Class

End Namespace
