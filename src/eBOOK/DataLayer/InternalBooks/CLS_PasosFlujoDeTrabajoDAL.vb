' Reads and writes workflow-step records stored in the table that Functions.GetHeaderTableName
' returns for the iPasosFlujoDeTrabajo book, and answers related questions about steps, groups and
' signing flags for a cycle. Most methods first look up the table name, then build SQL text with
' String.Format and run it through SqlHelper. The single-record getters copy the first returned
' row into a CLS_PasosFlujoDeTrabajoInfo, while Insert and Update go the other way, packing the
' entity's fields into a CLS_FieldValues list for Functions.InsertinBook or UpdateinBook.
' Table-name lookups, the entity getters and the writes read
' [GLOBAL].CONFIG.SystemConnectionString directly, whereas Delete and the search, filter and
' permission methods run on the instance ConnectionString that the constructor copies from that
' config. Most methods log a failure to the console and rethrow a new Exception carrying only a
' prefixed message.
#Region "Imports"

Imports System.Data
Imports System.Collections.Generic
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.PROCNASA

Imports CFE = LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.InternalBooks
Imports CFD = LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer

#End Region

Namespace eBOOK.DataLayer.InternalBooks
    ''' <summary>
    ''' Holds no state besides ConnectionString; each method builds and runs its own SQL, so nothing
    ''' is cached between calls and a change in the database is seen by the next call.
    ''' </summary>
    Public Class CLS_PasosFlujoDeTrabajoDAL

#Region "Constructors"

        ''' <summary>
        ''' Leaves ConnectionString as Nothing when the config is missing or its
        ''' SystemConnectionString is empty; callers that use Delete or the search, filter and
        ''' permission methods must then set the property themselves before calling them.
        ''' </summary>
        Public Sub New()

            ' The IsNot Nothing test has to come first: AndAlso short-circuits, so a missing
            ' CONFIG never has its SystemConnectionString read and no NullReferenceException is
            ' raised here.
            If [GLOBAL].CONFIG IsNot Nothing AndAlso Not String.IsNullOrEmpty([GLOBAL].CONFIG.SystemConnectionString) Then
                ConnectionString = [GLOBAL].CONFIG.SystemConnectionString
            End If

        End Sub

#End Region

#Region "Fields"

        ''' <summary>
        ''' Book key handed to GetHeaderTableName, InsertinBook and UpdateinBook; changing it sends
        ''' every query and write in this class to another book's table.
        ''' </summary>
        Public Const BookName As String = "iPasosFlujoDeTrabajo"
        Public Const SubSetName As String = "SubSet-iPasosFlujoDeTrabajo"

#End Region

#Region "Properties"

        ''' <summary>
        ''' Read by Delete and by the search, filter and permission methods. It can be replaced
        ''' after construction to point those methods at another database, while table-name lookups,
        ''' the entity getters, Insert and Update keep using the global config.
        ''' </summary>
        Public Property ConnectionString As String

#End Region

#Region "GET"

        ''' <summary>
        ''' Returns the raw rows whose Id column equals Id, or Nothing when none match, so callers
        ''' must test for Nothing rather than for an empty table.
        ''' </summary>
        Public Function GetEntityObject_dt(Id As Integer) As DataTable

            Try

                ' The table name is looked up again on every call; nothing is kept from earlier
                ' calls.
                Dim HeaderTableName As String = Functions.GetHeaderTableName(BookName, [GLOBAL].CONFIG.SystemConnectionString)

                ' Id is an Integer, so formatting it into the WHERE clause yields a plain number:
                ' Id 12 gives WHERE <Id column>=12.
                Dim dt As DataTable = SqlHelper.ExecuteDatatable(String.Format("SELECT * FROM {0} WHERE " & CFE.CLS_PasosFlujoDeTrabajoInfo.IdFieldName & "={1}", HeaderTableName, Id), [GLOBAL].CONFIG.SystemConnectionString)

                If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
                    Return dt
                End If

                Return Nothing
            Catch ex As Exception
                ' The new Exception carries only this prefixed message; the original exception is
                ' not attached as an inner exception, so callers see neither its type nor its
                ' stack trace and can only match on the text.
                Dim msg As String = String.Format("Error loading EntityObject :: DAL Message: {0}", ex.Message)
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try

        End Function

        ''' <summary>
        ''' Loads every row of the book's table with no filter or ordering; an empty table is
        ''' reported as Nothing, the same as the Id overload.
        ''' </summary>
        Public Function GetEntityObject_dt() As DataTable

            Try

                Dim HeaderTableName As String = Functions.GetHeaderTableName(BookName, [GLOBAL].CONFIG.SystemConnectionString)

                Dim dt As DataTable = SqlHelper.ExecuteDatatable(String.Format("SELECT * FROM {0}", HeaderTableName), [GLOBAL].CONFIG.SystemConnectionString)

                If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
                    Return dt
                End If

                Return Nothing
            Catch ex As Exception
                Dim msg As String = String.Format("Error loading EntityObject :: DAL Message: {0}", ex.Message)
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try

        End Function

        ''' <summary>
        ''' The argument is compared with the Id column, not with the IdCiclo column. The method
        ''' always returns an object: on a miss it is the freshly constructed
        ''' CLS_PasosFlujoDeTrabajoInfo with whatever defaults that class sets, so callers detect a
        ''' miss by inspecting its fields, not by testing for Nothing.
        ''' </summary>
        Public Function GetEntityObject(IdCiclo As Integer) As CFE.CLS_PasosFlujoDeTrabajoInfo

            Try

                Dim HeaderTableName As String = Functions.GetHeaderTableName(BookName, [GLOBAL].CONFIG.SystemConnectionString)

                Dim dt As DataTable = SqlHelper.ExecuteDatatable(String.Format("SELECT * FROM {0} WHERE " & CFE.CLS_PasosFlujoDeTrabajoInfo.IdFieldName & "={1}", HeaderTableName, IdCiclo), [GLOBAL].CONFIG.SystemConnectionString)
                ' Created before the row check so that a query with no rows still returns an
                ' object instead of Nothing.
                Dim EntityObject As New CFE.CLS_PasosFlujoDeTrabajoInfo

                With EntityObject

                    ' Only the first row is mapped; if several rows matched, the rest are ignored.
                    If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then

                        ' IIf evaluates both branches and returns Object. When the column is
                        ' DBNull the property is set to its own current value, so it keeps the
                        ' constructor's default; otherwise the column value is converted on
                        ' assignment. A column missing from the result throws inside the Try and
                        ' surfaces as the wrapped load error.
                        .Id = IIf(IsDBNull(dt.Rows(0)(CFE.CLS_PasosFlujoDeTrabajoInfo.IdFieldName)), EntityObject.Id, dt.Rows(0)(CFE.CLS_PasosFlujoDeTrabajoInfo.IdFieldName))
                        .IdCiclo = IIf(IsDBNull(dt.Rows(0)(CFE.CLS_PasosFlujoDeTrabajoInfo.IdCicloFieldName)), EntityObject.IdCiclo, dt.Rows(0)(CFE.CLS_PasosFlujoDeTrabajoInfo.IdCicloFieldName))
                        .ClavePaso = IIf(IsDBNull(dt.Rows(0)(CFE.CLS_PasosFlujoDeTrabajoInfo.ClavePasoFieldName)), EntityObject.ClavePaso, dt.Rows(0)(CFE.CLS_PasosFlujoDeTrabajoInfo.ClavePasoFieldName))
                        .Nombre = IIf(IsDBNull(dt.Rows(0)(CFE.CLS_PasosFlujoDeTrabajoInfo.NombreFieldName)), EntityObject.Nombre, dt.Rows(0)(CFE.CLS_PasosFlujoDeTrabajoInfo.NombreFieldName))
                        .Descripcion = IIf(IsDBNull(dt.Rows(0)(CFE.CLS_PasosFlujoDeTrabajoInfo.DescripcionFieldName)), EntityObject.Descripcion, dt.Rows(0)(CFE.CLS_PasosFlujoDeTrabajoInfo.DescripcionFieldName))
                        .OrdenDelPaso = IIf(IsDBNull(dt.Rows(0)(CFE.CLS_PasosFlujoDeTrabajoInfo.OrdenDelPasoFieldName)), EntityObject.OrdenDelPaso, dt.Rows(0)(CFE.CLS_PasosFlujoDeTrabajoInfo.OrdenDelPasoFieldName))
                        .PermiteImportarDocto = IIf(IsDBNull(dt.Rows(0)(CFE.CLS_PasosFlujoDeTrabajoInfo.PermiteImportarDoctoFieldName)), EntityObject.PermiteImportarDocto, dt.Rows(0)(CFE.CLS_PasosFlujoDeTrabajoInfo.PermiteImportarDoctoFieldName))
                        .DigitalizaParaFirmar = IIf(IsDBNull(dt.Rows(0)(CFE.CLS_PasosFlujoDeTrabajoInfo.DigitalizaParaFirmarFieldName)), EntityObject.DigitalizaParaFirmar, dt.Rows(0)(CFE.CLS_PasosFlujoDeTrabajoInfo.DigitalizaParaFirmarFieldName))
                        .ReglasPaso = IIf(IsDBNull(dt.Rows(0)(CFE.CLS_PasosFlujoDeTrabajoInfo.ReglasPasoFieldName)), EntityObject.ReglasPaso, dt.Rows(0)(CFE.CLS_PasosFlujoDeTrabajoInfo.ReglasPasoFieldName))
                    End If

                End With

                Return EntityObject
            Catch ex As Exception
                Dim msg As String = String.Format("Error loading EntityObject :: DAL Message: {0}", ex.Message)
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try

        End Function

        ''' <summary>
        ''' Filters on the Id column exactly as GetEntityObject(Integer) does and fills the entity
        ''' the same way, keeping constructor defaults for DBNull columns; a miss returns a
        ''' default-filled object rather than Nothing.
        ''' </summary>
        Public Function GetEntityObjectByNumDoc(Id As Integer) As CFE.CLS_PasosFlujoDeTrabajoInfo

            Try

                Dim HeaderTableName As String = Functions.GetHeaderTableName(BookName, [GLOBAL].CONFIG.SystemConnectionString)

                Dim dt As DataTable = SqlHelper.ExecuteDatatable(String.Format("SELECT * FROM {0} WHERE " & CFE.CLS_PasosFlujoDeTrabajoInfo.IdFieldName & "={1}", HeaderTableName, Id), [GLOBAL].CONFIG.SystemConnectionString)
                Dim EntityObject As New CFE.CLS_PasosFlujoDeTrabajoInfo

                With EntityObject

                    If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then

                        .Id = IIf(IsDBNull(dt.Rows(0)(CFE.CLS_PasosFlujoDeTrabajoInfo.IdFieldName)), EntityObject.Id, dt.Rows(0)(CFE.CLS_PasosFlujoDeTrabajoInfo.IdFieldName))
                        .IdCiclo = IIf(IsDBNull(dt.Rows(0)(CFE.CLS_PasosFlujoDeTrabajoInfo.IdCicloFieldName)), EntityObject.IdCiclo, dt.Rows(0)(CFE.CLS_PasosFlujoDeTrabajoInfo.IdCicloFieldName))
                        .ClavePaso = IIf(IsDBNull(dt.Rows(0)(CFE.CLS_PasosFlujoDeTrabajoInfo.ClavePasoFieldName)), EntityObject.ClavePaso, dt.Rows(0)(CFE.CLS_PasosFlujoDeTrabajoInfo.ClavePasoFieldName))
                        .Nombre = IIf(IsDBNull(dt.Rows(0)(CFE.CLS_PasosFlujoDeTrabajoInfo.NombreFieldName)), EntityObject.Nombre, dt.Rows(0)(CFE.CLS_PasosFlujoDeTrabajoInfo.NombreFieldName))
                        .Descripcion = IIf(IsDBNull(dt.Rows(0)(CFE.CLS_PasosFlujoDeTrabajoInfo.DescripcionFieldName)), EntityObject.Descripcion, dt.Rows(0)(CFE.CLS_PasosFlujoDeTrabajoInfo.DescripcionFieldName))
                        .OrdenDelPaso = IIf(IsDBNull(dt.Rows(0)(CFE.CLS_PasosFlujoDeTrabajoInfo.OrdenDelPasoFieldName)), EntityObject.OrdenDelPaso, dt.Rows(0)(CFE.CLS_PasosFlujoDeTrabajoInfo.OrdenDelPasoFieldName))
                        .PermiteImportarDocto = IIf(IsDBNull(dt.Rows(0)(CFE.CLS_PasosFlujoDeTrabajoInfo.PermiteImportarDoctoFieldName)), EntityObject.PermiteImportarDocto, dt.Rows(0)(CFE.CLS_PasosFlujoDeTrabajoInfo.PermiteImportarDoctoFieldName))
                        .DigitalizaParaFirmar = IIf(IsDBNull(dt.Rows(0)(CFE.CLS_PasosFlujoDeTrabajoInfo.DigitalizaParaFirmarFieldName)), EntityObject.DigitalizaParaFirmar, dt.Rows(0)(CFE.CLS_PasosFlujoDeTrabajoInfo.DigitalizaParaFirmarFieldName))
                        .ReglasPaso = IIf(IsDBNull(dt.Rows(0)(CFE.CLS_PasosFlujoDeTrabajoInfo.ReglasPasoFieldName)), EntityObject.ReglasPaso, dt.Rows(0)(CFE.CLS_PasosFlujoDeTrabajoInfo.ReglasPasoFieldName))
                    End If

                End With

                Return EntityObject
            Catch ex As Exception
                Dim msg As String = String.Format("Error loading EntityObject :: DAL Message: {0}", ex.Message)
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try

        End Function

        ''' <summary>
        ''' Finds the step at position Paso within cycle IdCiclo: for Paso 3 and IdCiclo 8 the
        ''' filter is &lt;OrdenDelPaso&gt;=3 AND &lt;IdCiclo&gt;=8. If two steps of a cycle share an
        ''' order, only the first row returned is used, and a miss gives a default-filled object.
        ''' </summary>
        Public Function GetEntityObjectByOrdenPaso(Paso As Integer, IdCiclo As Integer) As CFE.CLS_PasosFlujoDeTrabajoInfo

            Try

                Dim HeaderTableName As String = Functions.GetHeaderTableName(BookName, [GLOBAL].CONFIG.SystemConnectionString)

                ' Placeholder {1} takes Paso and {2} takes IdCiclo; the column names are
                ' concatenated into the text, so keep each value aligned with its column when
                ' editing.
                Dim dt As DataTable = SqlHelper.ExecuteDatatable(String.Format("SELECT * FROM {0} WHERE " & CFE.CLS_PasosFlujoDeTrabajoInfo.OrdenDelPasoFieldName & "={1} AND " & CFE.CLS_PasosFlujoDeTrabajoInfo.IdCicloFieldName & "={2}", HeaderTableName, Paso, IdCiclo), [GLOBAL].CONFIG.SystemConnectionString)
                Dim EntityObject As New CFE.CLS_PasosFlujoDeTrabajoInfo

                With EntityObject

                    If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then

                        .Id = IIf(IsDBNull(dt.Rows(0)(CFE.CLS_PasosFlujoDeTrabajoInfo.IdFieldName)), EntityObject.Id, dt.Rows(0)(CFE.CLS_PasosFlujoDeTrabajoInfo.IdFieldName))
                        .IdCiclo = IIf(IsDBNull(dt.Rows(0)(CFE.CLS_PasosFlujoDeTrabajoInfo.IdCicloFieldName)), EntityObject.IdCiclo, dt.Rows(0)(CFE.CLS_PasosFlujoDeTrabajoInfo.IdCicloFieldName))
                        .ClavePaso = IIf(IsDBNull(dt.Rows(0)(CFE.CLS_PasosFlujoDeTrabajoInfo.ClavePasoFieldName)), EntityObject.ClavePaso, dt.Rows(0)(CFE.CLS_PasosFlujoDeTrabajoInfo.ClavePasoFieldName))
                        .Nombre = IIf(IsDBNull(dt.Rows(0)(CFE.CLS_PasosFlujoDeTrabajoInfo.NombreFieldName)), EntityObject.Nombre, dt.Rows(0)(CFE.CLS_PasosFlujoDeTrabajoInfo.NombreFieldName))
                        .Descripcion = IIf(IsDBNull(dt.Rows(0)(CFE.CLS_PasosFlujoDeTrabajoInfo.DescripcionFieldName)), EntityObject.Descripcion, dt.Rows(0)(CFE.CLS_PasosFlujoDeTrabajoInfo.DescripcionFieldName))
                        .OrdenDelPaso = IIf(IsDBNull(dt.Rows(0)(CFE.CLS_PasosFlujoDeTrabajoInfo.OrdenDelPasoFieldName)), EntityObject.OrdenDelPaso, dt.Rows(0)(CFE.CLS_PasosFlujoDeTrabajoInfo.OrdenDelPasoFieldName))
                        .PermiteImportarDocto = IIf(IsDBNull(dt.Rows(0)(CFE.CLS_PasosFlujoDeTrabajoInfo.PermiteImportarDoctoFieldName)), EntityObject.PermiteImportarDocto, dt.Rows(0)(CFE.CLS_PasosFlujoDeTrabajoInfo.PermiteImportarDoctoFieldName))
                        .DigitalizaParaFirmar = IIf(IsDBNull(dt.Rows(0)(CFE.CLS_PasosFlujoDeTrabajoInfo.DigitalizaParaFirmarFieldName)), EntityObject.DigitalizaParaFirmar, dt.Rows(0)(CFE.CLS_PasosFlujoDeTrabajoInfo.DigitalizaParaFirmarFieldName))
                        .ReglasPaso = IIf(IsDBNull(dt.Rows(0)(CFE.CLS_PasosFlujoDeTrabajoInfo.ReglasPasoFieldName)), EntityObject.ReglasPaso, dt.Rows(0)(CFE.CLS_PasosFlujoDeTrabajoInfo.ReglasPasoFieldName))
                    End If

                End With

                Return EntityObject
            Catch ex As Exception
                Dim msg As String = String.Format("Error loading EntityObject :: DAL Message: {0}", ex.Message)
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try

        End Function

        ''' <summary>
        ''' Reads the whole table and maps only its first row. With no ORDER BY the database may
        ''' return any row first, so which step comes back is not fixed between calls.
        ''' </summary>
        Public Function GetEntityObject() As CFE.CLS_PasosFlujoDeTrabajoInfo

            Try

                Dim HeaderTableName As String = Functions.GetHeaderTableName(BookName, [GLOBAL].CONFIG.SystemConnectionString)

                Dim dt As DataTable = SqlHelper.ExecuteDatatable(String.Format("SELECT * FROM {0}", HeaderTableName), [GLOBAL].CONFIG.SystemConnectionString)
                Dim EntityObject As New CFE.CLS_PasosFlujoDeTrabajoInfo

                With EntityObject

                    If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then

                        .Id = IIf(IsDBNull(dt.Rows(0)(CFE.CLS_PasosFlujoDeTrabajoInfo.IdFieldName)), EntityObject.Id, dt.Rows(0)(CFE.CLS_PasosFlujoDeTrabajoInfo.IdFieldName))
                        .IdCiclo = IIf(IsDBNull(dt.Rows(0)(CFE.CLS_PasosFlujoDeTrabajoInfo.IdCicloFieldName)), EntityObject.IdCiclo, dt.Rows(0)(CFE.CLS_PasosFlujoDeTrabajoInfo.IdCicloFieldName))
                        .ClavePaso = IIf(IsDBNull(dt.Rows(0)(CFE.CLS_PasosFlujoDeTrabajoInfo.ClavePasoFieldName)), EntityObject.ClavePaso, dt.Rows(0)(CFE.CLS_PasosFlujoDeTrabajoInfo.ClavePasoFieldName))
                        .Nombre = IIf(IsDBNull(dt.Rows(0)(CFE.CLS_PasosFlujoDeTrabajoInfo.NombreFieldName)), EntityObject.Nombre, dt.Rows(0)(CFE.CLS_PasosFlujoDeTrabajoInfo.NombreFieldName))
                        .Descripcion = IIf(IsDBNull(dt.Rows(0)(CFE.CLS_PasosFlujoDeTrabajoInfo.DescripcionFieldName)), EntityObject.Descripcion, dt.Rows(0)(CFE.CLS_PasosFlujoDeTrabajoInfo.DescripcionFieldName))
                        .OrdenDelPaso = IIf(IsDBNull(dt.Rows(0)(CFE.CLS_PasosFlujoDeTrabajoInfo.OrdenDelPasoFieldName)), EntityObject.OrdenDelPaso, dt.Rows(0)(CFE.CLS_PasosFlujoDeTrabajoInfo.OrdenDelPasoFieldName))
                        .PermiteImportarDocto = IIf(IsDBNull(dt.Rows(0)(CFE.CLS_PasosFlujoDeTrabajoInfo.PermiteImportarDoctoFieldName)), EntityObject.PermiteImportarDocto, dt.Rows(0)(CFE.CLS_PasosFlujoDeTrabajoInfo.PermiteImportarDoctoFieldName))
                        .DigitalizaParaFirmar = IIf(IsDBNull(dt.Rows(0)(CFE.CLS_PasosFlujoDeTrabajoInfo.DigitalizaParaFirmarFieldName)), EntityObject.DigitalizaParaFirmar, dt.Rows(0)(CFE.CLS_PasosFlujoDeTrabajoInfo.DigitalizaParaFirmarFieldName))
                        .ReglasPaso = IIf(IsDBNull(dt.Rows(0)(CFE.CLS_PasosFlujoDeTrabajoInfo.ReglasPasoFieldName)), EntityObject.ReglasPaso, dt.Rows(0)(CFE.CLS_PasosFlujoDeTrabajoInfo.ReglasPasoFieldName))
                    End If

                End With

                Return EntityObject
            Catch ex As Exception
                Dim msg As String = String.Format("Error loading EntityObject :: DAL Message: {0}", ex.Message)
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try

        End Function

        ''' <summary>
        ''' Maps a DataRow already loaded by a caller without touching the database, for example a
        ''' row from GetEntityObject_dt or GetSimpleHelpTable, which select all of the header
        ''' table's columns. A Nothing row yields a default object. The row must contain every
        ''' column named below, or the indexer throws, and with no Try here that error is not
        ''' wrapped.
        ''' </summary>
        Public Function GetEntityObject_dr(Row As DataRow) As CFE.CLS_PasosFlujoDeTrabajoInfo

            Dim EntityObject As New CFE.CLS_PasosFlujoDeTrabajoInfo

            If Row IsNot Nothing Then

                With EntityObject

                    ' Id is assigned only when present, so a DBNull Id keeps the constructor's
                    ' value; every later property is always assigned, taking either the column
                    ' value or the fallback written in its own line, for example 1 for a DBNull
                    ' OrdenDelPaso.
                    If Not IsDBNull(Row(CFE.CLS_PasosFlujoDeTrabajoInfo.IdFieldName)) Then .Id = Row(CFE.CLS_PasosFlujoDeTrabajoInfo.IdFieldName)
                    .IdCiclo = If(Not IsDBNull(Row(CFE.CLS_PasosFlujoDeTrabajoInfo.IdCicloFieldName)), Row(CFE.CLS_PasosFlujoDeTrabajoInfo.IdCicloFieldName), String.Empty)
                    .ClavePaso = If(Not IsDBNull(Row(CFE.CLS_PasosFlujoDeTrabajoInfo.ClavePasoFieldName)), Row(CFE.CLS_PasosFlujoDeTrabajoInfo.ClavePasoFieldName), String.Empty)
                    .Nombre = If(Not IsDBNull(Row(CFE.CLS_PasosFlujoDeTrabajoInfo.NombreFieldName)), Row(CFE.CLS_PasosFlujoDeTrabajoInfo.NombreFieldName), String.Empty)
                    .Descripcion = If(Not IsDBNull(Row(CFE.CLS_PasosFlujoDeTrabajoInfo.DescripcionFieldName)), Row(CFE.CLS_PasosFlujoDeTrabajoInfo.DescripcionFieldName), String.Empty)
                    .OrdenDelPaso = If(Not IsDBNull(Row(CFE.CLS_PasosFlujoDeTrabajoInfo.OrdenDelPasoFieldName)), Row(CFE.CLS_PasosFlujoDeTrabajoInfo.OrdenDelPasoFieldName), 1)
                    .PermiteImportarDocto = If(Not IsDBNull(Row(CFE.CLS_PasosFlujoDeTrabajoInfo.PermiteImportarDoctoFieldName)), Row(CFE.CLS_PasosFlujoDeTrabajoInfo.PermiteImportarDoctoFieldName), False)
                    .DigitalizaParaFirmar = If(Not IsDBNull(Row(CFE.CLS_PasosFlujoDeTrabajoInfo.DigitalizaParaFirmarFieldName)), Row(CFE.CLS_PasosFlujoDeTrabajoInfo.DigitalizaParaFirmarFieldName), False)
                    .ReglasPaso = If(Not IsDBNull(Row(CFE.CLS_PasosFlujoDeTrabajoInfo.ReglasPasoFieldName)), Row(CFE.CLS_PasosFlujoDeTrabajoInfo.ReglasPasoFieldName), False)

                End With

            End If

            Return EntityObject

        End Function

#End Region

#Region "INSERT UPDATE REMOVE"

        ''' <summary>
        ''' The entity's Id is not in the value list, so it is never sent to InsertinBook. Each
        ''' value is tagged with a ModEnums.FieldType (Clave, Texto, Numero or SiNo) and handed over
        ''' together with the book name, and the Integer that InsertinBook returns is passed
        ''' straight back to the caller.
        ''' </summary>
        Public Function Insert(EntityObject As CFE.CLS_PasosFlujoDeTrabajoInfo) As Integer

            Try

                If EntityObject IsNot Nothing Then

                    With EntityObject

                        Dim values As New List(Of CFD.CLS_FieldValues)
                        ' These eight entries, with the same order and type tags, are repeated in
                        ' Update; keep both lists aligned when adding or renaming a field.
                        values.Add(New CFD.CLS_FieldValues(CFE.CLS_PasosFlujoDeTrabajoInfo.IdCicloFieldName, .IdCiclo, ModEnums.FieldType.Clave))
                        values.Add(New CFD.CLS_FieldValues(CFE.CLS_PasosFlujoDeTrabajoInfo.ClavePasoFieldName, .ClavePaso, ModEnums.FieldType.Clave))
                        values.Add(New CFD.CLS_FieldValues(CFE.CLS_PasosFlujoDeTrabajoInfo.NombreFieldName, .Nombre, ModEnums.FieldType.Texto))
                        values.Add(New CFD.CLS_FieldValues(CFE.CLS_PasosFlujoDeTrabajoInfo.DescripcionFieldName, .Descripcion, ModEnums.FieldType.Texto))
                        values.Add(New CFD.CLS_FieldValues(CFE.CLS_PasosFlujoDeTrabajoInfo.OrdenDelPasoFieldName, .OrdenDelPaso, ModEnums.FieldType.Numero))
                        values.Add(New CFD.CLS_FieldValues(CFE.CLS_PasosFlujoDeTrabajoInfo.PermiteImportarDoctoFieldName, .PermiteImportarDocto, ModEnums.FieldType.SiNo))
                        values.Add(New CFD.CLS_FieldValues(CFE.CLS_PasosFlujoDeTrabajoInfo.DigitalizaParaFirmarFieldName, .DigitalizaParaFirmar, ModEnums.FieldType.SiNo))
                        values.Add(New CFD.CLS_FieldValues(CFE.CLS_PasosFlujoDeTrabajoInfo.ReglasPasoFieldName, .ReglasPaso, ModEnums.FieldType.Texto))

                        Return Functions.InsertinBook(BookName, values, Nothing, [GLOBAL].CONFIG.SystemConnectionString)

                    End With

                Else
                    ' Thrown inside the Try, so callers receive it wrapped as "Error Inserting
                    ' EntityObject :: DAL Message: The object is void (Nothing)".
                    Throw New Exception("The object is void (Nothing)")
                End If

            Catch ex As Exception
                Dim msg As String = String.Format("Error Inserting EntityObject :: DAL Message: {0}", ex.Message)
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try

        End Function

        ''' <summary>
        ''' Sends the same eight field values as Insert and passes the entity's Id separately to
        ''' UpdateinBook to select the record, so Id itself is never written. Whatever Integer
        ''' UpdateinBook returns comes back unchanged.
        ''' </summary>
        Public Function Update(EntityObject As CFE.CLS_PasosFlujoDeTrabajoInfo) As Integer

            Try

                If EntityObject IsNot Nothing Then

                    With EntityObject

                        Dim values As New List(Of CFD.CLS_FieldValues)
                        values.Add(New CFD.CLS_FieldValues(CFE.CLS_PasosFlujoDeTrabajoInfo.IdCicloFieldName, .IdCiclo, ModEnums.FieldType.Clave))
                        values.Add(New CFD.CLS_FieldValues(CFE.CLS_PasosFlujoDeTrabajoInfo.ClavePasoFieldName, .ClavePaso, ModEnums.FieldType.Clave))
                        values.Add(New CFD.CLS_FieldValues(CFE.CLS_PasosFlujoDeTrabajoInfo.NombreFieldName, .Nombre, ModEnums.FieldType.Texto))
                        values.Add(New CFD.CLS_FieldValues(CFE.CLS_PasosFlujoDeTrabajoInfo.DescripcionFieldName, .Descripcion, ModEnums.FieldType.Texto))
                        values.Add(New CFD.CLS_FieldValues(CFE.CLS_PasosFlujoDeTrabajoInfo.OrdenDelPasoFieldName, .OrdenDelPaso, ModEnums.FieldType.Numero))
                        values.Add(New CFD.CLS_FieldValues(CFE.CLS_PasosFlujoDeTrabajoInfo.PermiteImportarDoctoFieldName, .PermiteImportarDocto, ModEnums.FieldType.SiNo))
                        values.Add(New CFD.CLS_FieldValues(CFE.CLS_PasosFlujoDeTrabajoInfo.DigitalizaParaFirmarFieldName, .DigitalizaParaFirmar, ModEnums.FieldType.SiNo))
                        values.Add(New CFD.CLS_FieldValues(CFE.CLS_PasosFlujoDeTrabajoInfo.ReglasPasoFieldName, .ReglasPaso, ModEnums.FieldType.Texto))

                        Return Functions.UpdateinBook(BookName, values, Nothing, .Id, [GLOBAL].CONFIG.SystemConnectionString)

                    End With

                Else
                    ' Caught by the Catch below, so the message callers receive is "Error Updating
                    ' EntityObject :: DAL Message: The object is void (Nothing)".
                    Throw New Exception("The object is void (Nothing)")
                End If

            Catch ex As Exception
                Dim msg As String = String.Format("Error Updating EntityObject :: DAL Message: {0}", ex.Message)
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try

        End Function

        Public Function Delete(Id As Integer) As Integer

            Dim HeaderTableName As String = Functions.GetHeaderTableName(BookName, [GLOBAL].CONFIG.SystemConnectionString)
            ' @@ROWCOUNT must come straight after the DELETE; any statement placed between them
            ' would reset the count it reports.
            Return SqlHelper.ExecuteScalar(String.Format("DELETE FROM {0} WHERE " & CFE.CLS_PasosFlujoDeTrabajoInfo.IdFieldName & "={1}; SELECT @@ROWCOUNT", HeaderTableName, Id), ConnectionString)

        End Function

#End Region

#Region "SearchMethods"

        ''' <summary>
        ''' Returns every step of the cycle ordered by ClavePaso. Unlike GetEntityObject_dt, the
        ''' table is returned as SqlHelper gives it, so an empty result is not turned into Nothing.
        ''' </summary>
        Public Function GetSimpleHelpTable(CicloId As Integer) As DataTable

            Try
                Dim HeaderTableName As String = Functions.GetHeaderTableName(BookName, [GLOBAL].CONFIG.SystemConnectionString)

                ' {1} receives the IdCiclo column name and {2} the cycle value, so CicloId 4
                ' filters <IdCiclo>=4. The ClavePaso column is concatenated into the ORDER BY
                ' outside the placeholders.
                Return SqlHelper.ExecuteDatatable(String.Format("SELECT * FROM {0} WHERE {1}={2} ORDER BY " & CFE.CLS_PasosFlujoDeTrabajoInfo.ClavePasoFieldName, HeaderTableName, CFE.CLS_PasosFlujoDeTrabajoInfo.IdCicloFieldName, CicloId), ConnectionString)

            Catch ex As Exception
                Dim msg As String = String.Format("Error loading Search :: DAL Message: {0}", ex.Message)
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try

        End Function

        ''' <summary>
        ''' Chains three queries. The first reads the CursoId value in the cycle's row of the
        ''' iCursosxCiclosEscolares book, the second reads that id's TemaId from iCursos, and the
        ''' third returns the cycle's CU012_ConsultaDePasosPorTema rows joined to iTemas on Clave,
        ''' limited to that TemaId and ordered by OrdenDelPaso. Each query uses the scalar produced
        ''' by the one before it.
        ''' </summary>
        Public Function GetFilterSimpleHelpTable(CicloId As Integer) As DataTable

            Try
                Dim HeaderTableNameCurso As String = Functions.GetHeaderTableName("iCursosxCiclosEscolares", [GLOBAL].CONFIG.SystemConnectionString)
                Dim HeaderTableName As String = Functions.GetHeaderTableName(BookName, [GLOBAL].CONFIG.SystemConnectionString)

                ' ExecuteScalar's result is converted implicitly to Integer here, so a value that
                ' cannot be converted throws and is wrapped by the Catch.
                Dim CursoId As Integer = SqlHelper.ExecuteScalar(String.Format("SELECT " & CFE.CLS_CursosxCiclosEscolaresInfo.CursoIdFieldName & " FROM {0} WHERE " & CFE.CLS_CursosxCiclosEscolaresInfo.CicloIdFieldName & "={1}", HeaderTableNameCurso, CicloId.ToString), ConnectionString)
                Dim IdTema As Integer = SqlHelper.ExecuteScalar(String.Format("SELECT TemaId FROM iCursos WHERE iCursos.Id= {0}", CursoId), ConnectionString)

                ' Adds Tema and TipoCapacitacion, the topic's Clave and ClaveTipoDeCapacitacion,
                ' beside every column of CU012_ConsultaDePasosPorTema. For CicloId 4 and a TemaId
                ' of 9 the filter reads IdCiclo = 4 AND iTemas.Id = 9.
                Return SqlHelper.ExecuteDatatable(String.Format("SELECT CU012_ConsultaDePasosPorTema.*, iTemas.Clave AS Tema, iTemas.ClaveTipoDeCapacitacion AS TipoCapacitacion FROM iTemas INNER JOIN CU012_ConsultaDePasosPorTema ON iTemas.Clave = CU012_ConsultaDePasosPorTema.iTemas WHERE CU012_ConsultaDePasosPorTema.IdCiclo = {2} AND iTemas.Id = {3} ORDER BY OrdenDelPaso", HeaderTableNameCurso, HeaderTableName, CicloId.ToString, IdTema.ToString), ConnectionString)

            Catch ex As Exception
                Dim msg As String = String.Format("Error loading Search :: DAL Message: {0}", ex.Message)
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try

        End Function

        ''' <summary>
        ''' Runs the same three-step lookup as GetFilterSimpleHelpTable, narrowed to the step whose
        ''' Id equals FilterId. Any error in the three queries is swallowed and Nothing is returned,
        ''' so Nothing may mean either missing data or a failed query.
        ''' </summary>
        Public Function GetFilterByID(CicloId As Integer, ByRef FilterId As Integer) As DataTable

            Dim dt As DataTable = Nothing
            Try
                Dim HeaderTableNameCurso As String = Functions.GetHeaderTableName("iCursosxCiclosEscolares", [GLOBAL].CONFIG.SystemConnectionString)
                Dim HeaderTableName As String = Functions.GetHeaderTableName(BookName, [GLOBAL].CONFIG.SystemConnectionString)

                Dim CursoId As Integer = SqlHelper.ExecuteScalar(String.Format("SELECT " & CFE.CLS_CursosxCiclosEscolaresInfo.CursoIdFieldName & " FROM {0} WHERE " & CFE.CLS_CursosxCiclosEscolaresInfo.CicloIdFieldName & "={1}", HeaderTableNameCurso, CicloId.ToString), ConnectionString)
                Dim IdTema As Integer = SqlHelper.ExecuteScalar(String.Format("SELECT TemaId FROM iCursos WHERE iCursos.Id= {0}", CursoId), ConnectionString)

                ' Here {2} is CicloId, {3} is FilterId and {4} is the TemaId; the Id and
                ' OrdenDelPaso column names are concatenated into the text rather than passed as
                ' format arguments.
                dt = SqlHelper.ExecuteDatatable(String.Format("SELECT CU012_ConsultaDePasosPorTema.*, iTemas.Clave AS Tema, iTemas.ClaveTipoDeCapacitacion AS TipoCapacitacion FROM iTemas INNER JOIN CU012_ConsultaDePasosPorTema ON iTemas.Clave = CU012_ConsultaDePasosPorTema.iTemas WHERE CU012_ConsultaDePasosPorTema.IdCiclo = {2} AND CU012_ConsultaDePasosPorTema." & CFE.CLS_PasosFlujoDeTrabajoInfo.IdFieldName & "={3} AND iTemas.Id = {4} ORDER BY " & CFE.CLS_PasosFlujoDeTrabajoInfo.OrdenDelPasoFieldName, HeaderTableNameCurso, HeaderTableName, CicloId, FilterId, IdTema.ToString), ConnectionString)

            Catch
            End Try

            Return dt

        End Function

#End Region

#Region "TraerOrdenPasoById"

        ''' <summary>
        ''' Returns the steps of the group's cycle whose order equals the group's PasoFlujoTrabajo
        ''' value: CicloId 5 with PasoFlujoTrabajo 2 selects IdCiclo=5 AND OrdenDelPaso=2. A Nothing
        ''' GrupoFirmante or any query error is swallowed, and Nothing is returned.
        ''' </summary>
        Public Function GetOrdenPasoById(GrupoFirmante As CFE.CLS_GruposFirmantesInfo) As DataTable

            Dim dt As DataTable = Nothing
            Try

                Dim HeaderTableName As String = Functions.GetHeaderTableName(BookName, [GLOBAL].CONFIG.SystemConnectionString)

                ' {1} and {2} take the column names and {3} and {4} the values, so IdCiclo is
                ' paired with CicloId and OrdenDelPaso with PasoFlujoTrabajo.
                dt = SqlHelper.ExecuteDatatable(String.Format("SELECT * FROM {0} WHERE {1}={3} AND {2}={4}", HeaderTableName, CFE.CLS_PasosFlujoDeTrabajoInfo.IdCicloFieldName, CFE.CLS_PasosFlujoDeTrabajoInfo.OrdenDelPasoFieldName, GrupoFirmante.CicloId, GrupoFirmante.PasoFlujoTrabajo), ConnectionString)

            Catch
            End Try

            Return dt

        End Function
#End Region

#Region "Functions for the RelatedFields"

        ''' <summary>
        ''' Returns distinct ClavePaso and OrdenDelPaso pairs for the cycle's steps reached through
        ''' the iGruposxDocumentar table, with the catalogue join driven by
        ''' dbo.Funcion_Integrante_Grupo_Usuario for the given Iniciales. When no rows match, the
        ''' result is Nothing rather than an empty table.
        ''' </summary>
        Public Function GetWorkFlowStep(Iniciales As String, CicloId As Integer) As DataTable

            Try
                Dim dt As DataTable = Nothing
                Dim HeaderTableName As String = Functions.GetHeaderTableName(BookName, [GLOBAL].CONFIG.SystemConnectionString)
                Dim TableNameGruposIntegrantes As String = Functions.GetHeaderTableName("iCatalogoDeIntegrantesxGrupoxDocumentar", [GLOBAL].CONFIG.SystemConnectionString)
                ' The group table is joined through its ClavePaso-named column, which holds the
                ' step's Id; GetDigitalizadorActive and GetPermisoFirmaDigit use the same link.
                Dim TableNameGruposPasos As String = Functions.GetHeaderTableName("iGruposxDocumentar", [GLOBAL].CONFIG.SystemConnectionString)

                ' Iniciales sits inside a quoted SQL literal, so its single quotes are doubled
                ' first: A'B is sent as 'A''B'. Without the Replace, initials containing an
                ' apostrophe end the literal early and the query fails. The rows kept are those
                ' whose catalogue Clave equals the result of dbo.Funcion_Integrante_Grupo_Usuario
                ' for these initials, sorted by step order.
                dt = SqlHelper.ExecuteDatatable(String.Format("SELECT DISTINCT({5}.{0}), {1} FROM {5} JOIN {3} ON {5}.Id = {3}.{0} JOIN {6} ON {6}.Clave=dbo.{7}('{8}') WHERE {5}.{11}='{10}' ORDER BY {1}",
                                                                CFE.CLS_PasosFlujoDeTrabajoInfo.ClavePasoFieldName,
                                                                CFE.CLS_PasosFlujoDeTrabajoInfo.OrdenDelPasoFieldName,
                                                                TableNameGruposIntegrantes,
                                                                TableNameGruposPasos,
                                                                CFE.CLS_GruposFirmantesInfo.PasoFlujoTrabajoFieldName,
                                                                HeaderTableName,
                                                                CFD.CLS_CatalogoDeIntegrantesInfo.TableName,
                                                                "Funcion_Integrante_Grupo_Usuario",
                                                                Replace(Iniciales, "'", "''"),
                                                                CFE.CLS_PasosFlujoDeTrabajoInfo.IdCicloFieldName,
                                                                CicloId,
                                                                CFE.CLS_PasosFlujoDeTrabajoInfo.IdCicloFieldName,
                                                                CFD.CLS_CatalogoDeIntegrantesInfo.NombreFieldName), ConnectionString)

                ' An empty result is turned into Nothing so that callers test for Nothing only;
                ' database errors are still rethrown by the Catch.
                If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
                    Return dt
                Else
                    Return Nothing
                End If

            Catch ex As Exception
                Dim msg As String = String.Format("Error loading Uni y Grupo :: DAL Message: {0}", ex.Message)
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try

        End Function

        ''' <summary>
        ''' Returns distinct pairs of the PasoFlujoTrabajo column and the catalogue Nombre for the
        ''' given Iniciales, kept where the catalogue's IdCiclo-named column equals CicloId. The
        ''' apostrophes in Iniciales are doubled, as in GetWorkFlowStep, and no rows gives Nothing.
        ''' </summary>
        Public Function GetGruposUsuario(Iniciales As String, CicloId As Integer) As DataTable

            Try
                Dim dt As DataTable = Nothing
                Dim TableNameGruposIntegrantes As String = Functions.GetHeaderTableName("iCatalogoDeIntegrantesxGrupoxDocumentar", [GLOBAL].CONFIG.SystemConnectionString)
                Dim TableNameGruposPasos As String = Functions.GetHeaderTableName("iGruposxDocumentar", [GLOBAL].CONFIG.SystemConnectionString)

                ' The members table's Id is joined to the group table's ClavePaso-named column,
                ' and the catalogue is joined through dbo.Funcion_Integrante_Grupo_Usuario.
                ' CicloId is compared as a quoted literal, so 7 is sent as '7'.
                dt = SqlHelper.ExecuteDatatable(String.Format("SELECT DISTINCT({0}), {1} FROM {3} JOIN {4} ON {3}.Id = {4}." & CFE.CLS_PasosFlujoDeTrabajoInfo.ClavePasoFieldName & " JOIN {2} ON {2}.Clave= dbo.{5}('{6}') WHERE {2}.{7}='{8}'",
                                                               CFE.CLS_GruposFirmantesInfo.PasoFlujoTrabajoFieldName,
                                                               CFD.CLS_CatalogoDeIntegrantesInfo.NombreFieldName,
                                                               CFD.CLS_CatalogoDeIntegrantesInfo.TableName,
                                                               TableNameGruposIntegrantes,
                                                               TableNameGruposPasos,
                                                               "Funcion_Integrante_Grupo_Usuario",
                                                               Replace(Iniciales, "'", "''"),
                                                               CFE.CLS_PasosFlujoDeTrabajoInfo.IdCicloFieldName,
                                                               CicloId), ConnectionString)

                If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
                    Return dt
                Else
                    Return Nothing
                End If

            Catch ex As Exception
                Dim msg As String = String.Format("Error loading Uni y Grupo :: DAL Message: {0}", ex.Message)
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try

        End Function

        ''' <summary>
        ''' Counts the cycle's steps linked to group IdGrupo whose DigitalizaParaFirmar flag is 1,
        ''' and the count becomes a Boolean on return: 0 gives False, and any other count, for
        ''' example 2, gives True.
        ''' </summary>
        Public Function GetDigitalizadorActive(IdCiclo As Integer, IdGrupo As Integer) As Boolean

            Try
                Dim TableNamePasos As String = Functions.GetHeaderTableName(BookName, [GLOBAL].CONFIG.SystemConnectionString)
                Dim TableNameGruposPasos As String = Functions.GetHeaderTableName("iGruposxDocumentar", [GLOBAL].CONFIG.SystemConnectionString)

                ' The comma-separated FROM pairs every step with every group, and the WHERE keeps
                ' only pairs where the group's ClavePaso-named column equals the step's Id. {0}
                ' and {1} are the ids and {2} and {3} the table names.
                Return SqlHelper.ExecuteScalar(String.Format("SELECT COUNT(*) FROM {2}, {3} WHERE {2}." & CFE.CLS_PasosFlujoDeTrabajoInfo.IdCicloFieldName & "={0} AND {3}.Id={1} AND {3}." & CFE.CLS_PasosFlujoDeTrabajoInfo.ClavePasoFieldName & "={2}." & CFE.CLS_PasosFlujoDeTrabajoInfo.IdFieldName & " AND {2}." & CFE.CLS_PasosFlujoDeTrabajoInfo.DigitalizaParaFirmarFieldName & "=1",
                                                               IdCiclo,
                                                               IdGrupo,
                                                               TableNamePasos,
                                                               TableNameGruposPasos), ConnectionString)

            Catch ex As Exception
                Dim msg As String = String.Format("Error loading Digitalizador :: DAL Message: {0}", ex.Message)
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try

        End Function

        ''' <summary>
        ''' Reports whether at least one row of tblDataGrupoDeFirmantexDocumentoDeTrabajo links
        ''' document IdDoc, group IdGrupo and cycle IdCiclo. The table name is written literally
        ''' here rather than looked up through GetHeaderTableName.
        ''' </summary>
        Public Function ValidateDigitGruposUsuario(IdCiclo As Integer, IdGrupo As Integer, IdDoc As Integer) As Boolean

            Try
                ' The format arguments run in a different order from the parameters: {0} is IdDoc,
                ' {1} is IdGrupo and {2} is IdCiclo, so keep that mapping when editing.
                Return SqlHelper.ExecuteScalar(String.Format("SELECT COUNT(*) FROM tblDataGrupoDeFirmantexDocumentoDeTrabajo WHERE iDocumentosdeTrabajo={0} AND iGruposxDocumentar={1} AND iCiclosEscolares={2}",
                                                               IdDoc,
                                                               IdGrupo,
                                                               IdCiclo), ConnectionString)

            Catch ex As Exception
                Dim msg As String = String.Format("Error loading Digitalizador :: DAL Message: {0}", ex.Message)
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try

        End Function

        ''' <summary>
        ''' Counts the cycle's steps joined to the given group that digitize to sign. The query
        ''' yields a single COUNT row, so DISTINCT cannot change the value, and any count above
        ''' zero returns True.
        ''' </summary>
        Public Function GetPermisoFirmaDigit(IdCiclo As Integer, IdGrupo As Integer) As Boolean

            Try
                Dim TableNamePasos As String = Functions.GetHeaderTableName(BookName, [GLOBAL].CONFIG.SystemConnectionString)
                Dim TableNameGruposPasos As String = Functions.GetHeaderTableName("iGruposxDocumentar", [GLOBAL].CONFIG.SystemConnectionString)

                ' Besides the conditions in GetDigitalizadorActive, the JOIN also requires the
                ' step's ClavePaso to equal the group's PasoFlujoTrabajo column, so a step is
                ' counted only when both links between the two tables hold.
                Return SqlHelper.ExecuteScalar(String.Format("SELECT DISTINCT(COUNT(*)) FROM {2} JOIN {3} ON {2}." & CFE.CLS_PasosFlujoDeTrabajoInfo.ClavePasoFieldName & "={3}." & CFE.CLS_GruposFirmantesInfo.PasoFlujoTrabajoFieldName & " WHERE {2}." & CFE.CLS_PasosFlujoDeTrabajoInfo.IdCicloFieldName & "={0} AND {3}.Id={1} AND {3}." & CFE.CLS_PasosFlujoDeTrabajoInfo.ClavePasoFieldName & "={2}." & CFE.CLS_PasosFlujoDeTrabajoInfo.IdFieldName & " AND {2}." & CFE.CLS_PasosFlujoDeTrabajoInfo.DigitalizaParaFirmarFieldName & "=1",
                                                               IdCiclo,
                                                               IdGrupo,
                                                               TableNamePasos,
                                                               TableNameGruposPasos), ConnectionString)

            Catch ex As Exception
                Dim msg As String = String.Format("Error loading Digitalizador :: DAL Message: {0}", ex.Message)
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try

        End Function

#End Region

    End Class
End Namespace
