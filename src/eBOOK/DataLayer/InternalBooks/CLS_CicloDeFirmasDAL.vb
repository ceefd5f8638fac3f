' Stores and reads signature-cycle records in a book header table, turning rows into
' CLS_CicloDeFirmasInfo objects and objects back into field lists. The constructor resolves the
' table name and connection from global configuration, and every query except the two help-table
' lookups builds its SQL against that stored _TableName. Reads go through GetEntityObject(Row),
' which the key and Id lookups reuse on the first matching row. Inserts and updates go to the
' shared InsertinBook/UpdateinBook routines under BookName. Option Strict Off lets the untyped
' DataRow values and ExecuteScalar results be assigned straight to typed properties and Integer
' results.
Option Strict Off
Option Explicit On

Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.InternalBooks
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer
Imports LORVAVEX.PROCNASA
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.PROCNASA.EntityObjects
Imports LORVAVEX.PROCNASA.[GLOBAL]

Namespace eBook.DataLayer.InternalBooks

    ''' <summary>
    ''' Each instance keeps its own table name and connection string, so callers should create it
    ''' after global configuration is loaded.
    ''' </summary>
    Public Class CLS_CicloDeFirmasDAL
        ''' <summary>
        ''' Used both to resolve the header table in the constructor and as the book key passed to
        ''' InsertinBook and UpdateinBook.
        ''' </summary>
        Public Const BookName As String = "iCicloDeFirmas"
        Public Const BookName2 As String = "ProceduresDb"

        ''' <summary>
        ''' Stays empty unless the constructor finds a configured connection string; no other member
        ''' of this class sets it.
        ''' </summary>
        Private _TableName As String = String.Empty
        Private _ConnectionString As String

        Public Sub New()
            ' Both the configuration object and its connection string must be present, or neither
            ' the connection nor the table name is filled in.
            If Not LORVAVEX.PROCNASA.[GLOBAL].CONFIG Is Nothing AndAlso Not String.IsNullOrEmpty(LORVAVEX.PROCNASA.[GLOBAL].CONFIG.SystemConnectionString) Then
                _ConnectionString = LORVAVEX.PROCNASA.[GLOBAL].CONFIG.SystemConnectionString
                Dim crk As New CLS_MAESTRA
                _TableName = crk.GetHeaderTableName(BookName)
            End If
        End Sub

        ''' <summary>
        ''' Setting this changes the connection used by later queries, but it does not re-resolve
        ''' _TableName.
        ''' </summary>
        Public Property ConnectionString() As String
            Get
                Return _ConnectionString
            End Get
            Set(ByVal Value As String)
                _ConnectionString = Value
            End Set
        End Property

        ''' <summary>
        ''' Never returns Nothing: a Nothing row yields a freshly constructed object with default
        ''' values. For non-text columns, a DBNull value leaves the property at its default rather
        ''' than failing the conversion.
        ''' </summary>
        Public Function GetEntityObject(Row As DataRow) As CLS_CicloDeFirmasInfo
            Dim item As New CLS_CicloDeFirmasInfo

            If Not Row Is Nothing Then
                With item
                    If Not IsDBNull(Row("Id")) Then
                        .Id = Row("Id")
                    End If

                    ' Text columns are not null-checked because DBNull.ToString gives an empty
                    ' string, so a null Clave becomes "".
                    .Clave = Row("Clave").ToString.Trim

                    If Not IsDBNull(Row("BookId")) Then
                        .BookId = Row("BookId")
                    End If

                    .Descripcion = Row("Descripcion").ToString.Trim
                    .Nombre = Row("Nombre").ToString.Trim
                    If Not IsDBNull(Row("TipodeCiclo")) Then
                        .TipodeCiclo = Row("TipodeCiclo")
                    End If
                    If Not IsDBNull(Row("PermitirCancelar")) Then
                        .PermitirCancelar = Row("PermitirCancelar")
                    End If
                    If Not IsDBNull(Row("PermitirDescartar")) Then
                        .PermitirDescartar = Row("PermitirDescartar")
                    End If
                    If Not IsDBNull(Row("ProcesoTerminalCiclo")) Then
                        .ProcesoTerminalCiclo = Row("ProcesoTerminalCiclo")
                    End If
                    If Not IsDBNull(Row("UseSchedule")) Then
                        .UseSchedule = Row("UseSchedule")
                    End If
                    If Not IsDBNull(Row("ScheduleId")) Then
                        .ScheduleId = Row("ScheduleId")
                    End If
                    If Not IsDBNull(Row("ActivarFirmaLote")) Then
                        .ActivarFirmaLote = Row("ActivarFirmaLote")
                    End If
                    If Not IsDBNull(Row("AutoFinalizaProceso")) Then
                        .AutoFinalizaProceso = Row("AutoFinalizaProceso")
                    End If
                    If Not IsDBNull(Row("ReporteLotes")) Then
                        .ReporteLotes = Row("ReporteLotes")
                    End If
                    If Not IsDBNull(Row("ActivaDevolucion")) Then
                        .ActivaDevolucion = Row("ActivaDevolucion")
                    End If
                    If Not IsDBNull(Row("ReporteDevolucion")) Then
                        .ReporteDevolucion = Row("ReporteDevolucion")
                    End If
                    If Not IsDBNull(Row("CamposValidacionSustitucion")) Then
                        .CamposValidacionSustitucion = Row("CamposValidacionSustitucion")
                    End If
                End With
            End If

            Return item

        End Function

        ''' <summary>
        ''' Returns every row of the table unfiltered, as a raw DataTable rather than mapped
        ''' objects.
        ''' </summary>
        Public Function GetEntityObject() As DataTable

            Return SqlHelper.ExecuteDatatable(String.Format("SELECT * FROM {0}", _TableName), ConnectionString)

        End Function

        ''' <summary>
        ''' Returns Nothing when no row matches; if several rows share the key, only the first
        ''' returned row is mapped.
        ''' </summary>
        Public Function GetEntityObject(Clave As String) As CLS_CicloDeFirmasInfo
            Dim item As CLS_CicloDeFirmasInfo = Nothing

            ' A Nothing key is searched as an empty string, and single quotes are doubled so the
            ' value stays inside the SQL literal, e.g. O'Neil becomes 'O''Neil'.
            Dim rsTemp As DataTable = SqlHelper.ExecuteDatatable(String.Format("SELECT * FROM {0} WHERE {1} = '{2}'", _TableName, "Clave", If(Clave, String.Empty).Replace("'", "''")), ConnectionString)
            If Not rsTemp Is Nothing AndAlso rsTemp.Rows.Count > 0 Then
                item = GetEntityObject(rsTemp.Rows(0))
            End If

            Return item

        End Function

        ''' <summary>
        ''' Because Id is an Integer it is formatted directly into the WHERE clause with no quoting.
        ''' </summary>
        Public Function GetEntityObject(Id As Integer) As CLS_CicloDeFirmasInfo

            Dim rsTemp As DataTable = SqlHelper.ExecuteDatatable(String.Format("SELECT * FROM {0} WHERE Id = {1}", _TableName, Id), ConnectionString)

            If rsTemp Is Nothing OrElse rsTemp.Rows.Count = 0 Then
                Return Nothing
            End If
            Return GetEntityObject(rsTemp.Rows(0))

        End Function

        ''' <summary>
        ''' Returns the value reported by InsertinBook, or 0 when the object is Nothing, since
        ''' result keeps its Integer default. Id is not part of the field list here, unlike in
        ''' Update.
        ''' </summary>
        Public Function Insert(CicloDeFirmasInfo As CLS_CicloDeFirmasInfo) As Integer
            Dim result As Integer

            If Not CicloDeFirmasInfo Is Nothing Then

                With CicloDeFirmasInfo
                    Dim listaCampos As New List(Of CLS_FieldValues)
                    listaCampos.Add(New CLS_FieldValues("Clave", .Clave, ModEnums.FieldType.Clave))
                    listaCampos.Add(New CLS_FieldValues("BookId", .BookId, ModEnums.FieldType.Numero))
                    listaCampos.Add(New CLS_FieldValues("Descripcion", .Descripcion, ModEnums.FieldType.Texto))
                    listaCampos.Add(New CLS_FieldValues("Nombre", .Nombre, ModEnums.FieldType.Texto))
                    ' TipodeCiclo is converted with CInt, so the stored value is its integer form.
                    listaCampos.Add(New CLS_FieldValues("TipodeCiclo", CInt(.TipodeCiclo), ModEnums.FieldType.Texto))
                    listaCampos.Add(New CLS_FieldValues("PermitirCancelar", .PermitirCancelar, ModEnums.FieldType.SiNo))
                    listaCampos.Add(New CLS_FieldValues("PermitirDescartar", .PermitirDescartar, ModEnums.FieldType.SiNo))
                    listaCampos.Add(New CLS_FieldValues("ProcesoTerminalCiclo", .ProcesoTerminalCiclo, ModEnums.FieldType.Numero))
                    listaCampos.Add(New CLS_FieldValues("UseSchedule", .UseSchedule, ModEnums.FieldType.SiNo))
                    listaCampos.Add(New CLS_FieldValues("ScheduleId", .ScheduleId, ModEnums.FieldType.Numero))
                    listaCampos.Add(New CLS_FieldValues("ActivarFirmaLote", .ActivarFirmaLote, ModEnums.FieldType.SiNo))
                    listaCampos.Add(New CLS_FieldValues("AutoFinalizaProceso", .AutoFinalizaProceso, ModEnums.FieldType.SiNo))
                    listaCampos.Add(New CLS_FieldValues("ReporteLotes", .ReporteLotes, ModEnums.FieldType.Numero))
                    listaCampos.Add(New CLS_FieldValues("ActivaDevolucion", .ActivaDevolucion, ModEnums.FieldType.SiNo))
                    listaCampos.Add(New CLS_FieldValues("ReporteDevolucion", .ReporteDevolucion, ModEnums.FieldType.Numero))
                    listaCampos.Add(New CLS_FieldValues("CamposValidacionSustitucion", .CamposValidacionSustitucion, ModEnums.FieldType.Texto))
                    result = eBOOK.DataLayer.Functions.InsertinBook(BookName, listaCampos, Nothing, ConnectionString)
                End With

            End If

            Return result

        End Function

        ''' <summary>
        ''' Mirrors Insert but also adds Id to the field list, and passes .Id separately as the row
        ''' to update. Returns 0 for a Nothing object.
        ''' </summary>
        Public Function Update(CicloDeFirmasInfo As CLS_CicloDeFirmasInfo) As Integer
            Dim result As Integer

            If Not CicloDeFirmasInfo Is Nothing Then

                With CicloDeFirmasInfo
                    Dim listaCampos As New List(Of CLS_FieldValues)
                    listaCampos.Add(New CLS_FieldValues("Clave", .Clave, ModEnums.FieldType.Clave))
                    listaCampos.Add(New CLS_FieldValues("BookId", .BookId, ModEnums.FieldType.Numero))
                    listaCampos.Add(New CLS_FieldValues("Descripcion", .Descripcion, ModEnums.FieldType.Texto))
                    listaCampos.Add(New CLS_FieldValues("Id", .Id, ModEnums.FieldType.Numero))
                    listaCampos.Add(New CLS_FieldValues("Nombre", .Nombre, ModEnums.FieldType.Texto))
                    listaCampos.Add(New CLS_FieldValues("TipodeCiclo", CInt(.TipodeCiclo), ModEnums.FieldType.Texto))
                    listaCampos.Add(New CLS_FieldValues("PermitirCancelar", .PermitirCancelar, ModEnums.FieldType.SiNo))
                    listaCampos.Add(New CLS_FieldValues("PermitirDescartar", .PermitirDescartar, ModEnums.FieldType.SiNo))
                    listaCampos.Add(New CLS_FieldValues("ProcesoTerminalCiclo", .ProcesoTerminalCiclo, ModEnums.FieldType.Numero))
                    listaCampos.Add(New CLS_FieldValues("UseSchedule", .UseSchedule, ModEnums.FieldType.SiNo))
                    listaCampos.Add(New CLS_FieldValues("ScheduleId", .ScheduleId, ModEnums.FieldType.Numero))
                    listaCampos.Add(New CLS_FieldValues("ActivarFirmaLote", .ActivarFirmaLote, ModEnums.FieldType.SiNo))
                    listaCampos.Add(New CLS_FieldValues("AutoFinalizaProceso", .AutoFinalizaProceso, ModEnums.FieldType.SiNo))
                    listaCampos.Add(New CLS_FieldValues("ReporteLotes", .ReporteLotes, ModEnums.FieldType.Numero))
                    listaCampos.Add(New CLS_FieldValues("ActivaDevolucion", .ActivaDevolucion, ModEnums.FieldType.SiNo))
                    listaCampos.Add(New CLS_FieldValues("ReporteDevolucion", .ReporteDevolucion, ModEnums.FieldType.Numero))
                    listaCampos.Add(New CLS_FieldValues("CamposValidacionSustitucion", .CamposValidacionSustitucion, ModEnums.FieldType.Texto))

                    ' The Id passed here selects the target row, so an object with an unset Id
                    ' does not refer to any existing record.
                    result = eBOOK.DataLayer.Functions.UpdateinBook(BookName, listaCampos, Nothing, .Id, ConnectionString)
                End With

            End If

            Return result

        End Function

        ''' <summary>
        ''' Deletes by Id and reports how many rows were removed, so 0 means no row had that Id.
        ''' </summary>
        Public Function Delete(Id As Integer) As Integer
            Dim result As Integer

            ' The DELETE and SELECT @@ROWCOUNT run as one batch, so the scalar returned is the
            ' delete's affected-row count.
            result = SqlHelper.ExecuteScalar(String.Format("DELETE FROM {0} WHERE Id = {1}; SELECT @@ROWCOUNT", _TableName, Id), ConnectionString)

            Return result

        End Function

        ''' <summary>
        ''' Returns all cycles linked to one book as a raw DataTable.
        ''' </summary>
        Public Function getEntityObjectByBookId(BookId As Integer) As DataTable
            Return SqlHelper.ExecuteDatatable(String.Format("SELECT * FROM {0} WHERE {1} = {2}", _TableName, "BookId", BookId), ConnectionString)
        End Function

        ''' <summary>
        ''' Returns Id, Clave and Nombre sorted by Nombre for pick lists, or Nothing when the table
        ''' name cannot be resolved. It looks up the table name again through
        ''' Functions.GetHeaderTableName rather than using _TableName.
        ''' </summary>
        Public Function GetSimpleHelpTable() As DataTable
            Dim TablaCiclosDeFirmas As DataTable = Nothing

            Dim CiclosDeFirmasTable As String = eBOOK.DataLayer.Functions.GetHeaderTableName(iCicloDeFirmasInfo.BookName)
            If Not String.IsNullOrEmpty(CiclosDeFirmasTable) Then
                TablaCiclosDeFirmas = SqlHelper.ExecuteDatatable(String.Format("SELECT t.{0}, t.{1}, t.{2} FROM {3} t ORDER BY t.{2}", "Id", "Clave", "Nombre", CiclosDeFirmasTable), ConnectionString)
            End If

            Return TablaCiclosDeFirmas

        End Function

        ''' <summary>
        ''' Same pattern as GetSimpleHelpTable, but lists signature processes, sorted by
        ''' Descripcion. Returns Nothing when that table's name is empty.
        ''' </summary>
        Public Function GetProcessHelpTable() As DataTable
            Dim TablaProcessCiclosDeFirmas As DataTable = Nothing

            Dim ProcesosDeFirmaTable As String = eBOOK.DataLayer.Functions.GetHeaderTableName(iProcesoDeFirmaInfo.BookName)
            If Not String.IsNullOrEmpty(ProcesosDeFirmaTable) Then
                TablaProcessCiclosDeFirmas = SqlHelper.ExecuteDatatable(String.Format("SELECT t.{0}, t.{1}, t.{2} FROM {3} t ORDER BY t.{2}", "Id", "Clave", "Descripcion", ProcesosDeFirmaTable), ConnectionString)
            End If

            Return TablaProcessCiclosDeFirmas

        End Function

        ''' <summary>
        ''' Finds the terminal process of one cycle by joining the cycle's ProcesoTerminalCiclo to
        ''' the process Id. For example, cycle 7 with ProcesoTerminalCiclo 12 yields the Id, Clave
        ''' and Descripcion of process 12. Any exception, including a missing global configuration,
        ''' is swallowed and Nothing is returned.
        ''' </summary>
        Public Function GetProcessHelpById(CicloId As Integer) As DataTable
            Dim TablaProcessCiclosDeFirmas As DataTable = Nothing
            Try
                ' The table name is resolved with the global system connection, while the query
                ' below runs on this instance's _ConnectionString.
                Dim ProcesosDeFirmaTable As String = eBOOK.DataLayer.Functions.GetHeaderTableName(iProcesoDeFirmaInfo.BookName, LORVAVEX.PROCNASA.[GLOBAL].CONFIG.SystemConnectionString)
                ' Placeholders 0 to 6 are, in order: Id, Clave, Descripcion, ProcesoTerminalCiclo,
                ' the cycle table, the process table and CicloId. The c and p aliases keep the
                ' repeated Id column names apart.
                TablaProcessCiclosDeFirmas = SqlHelper.ExecuteDatatable(String.Format("SELECT p.{0}, p.{1}, p.{2} FROM {4} c INNER JOIN {5} p ON c.{3} = p.{0} WHERE c.{0} = {6}", "Id", "Clave", "Descripcion", "ProcesoTerminalCiclo", _TableName, ProcesosDeFirmaTable, CicloId), _ConnectionString)
            Catch
            End Try

            Return TablaProcessCiclosDeFirmas

        End Function

        ''' <summary>
        ''' Runs the given SQL text exactly as received and returns the first column of the first
        ''' row as an Integer. Any exception is swallowed, so a failure returns 0, which cannot be
        ''' told apart from a real zero result.
        ''' </summary>
        Public Function ExecuteProcedureTerminalCF(query As String) As Integer
            Dim result As Integer

            Try
                ' A Nothing scalar converts to 0; a value that cannot convert to Integer throws,
                ' is caught, and also leaves 0.
                result = SqlHelper.ExecuteScalar(query, ConnectionString)
            Catch

            End Try


            Return result

        End Function

    End Class

End Namespace
