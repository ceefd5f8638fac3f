' Reads and writes CLS_ScheduleConfigInfo records held in a book table, whose physical name is
' looked up on each call from the book name through CLS_MAESTRA.GetHeaderTableName. Queries return
' DataTables from SqlHelper, and the DataRow overload of GetScheduleConfig turns each row into an
' entity; the Id and Code lookups and FindBy all go through it. Writes run the other way: Insert
' and Update pair each property with a column and a field type, then hand that list to the book
' Functions helpers, with updates keyed by the Id. ConnectionString is the only shared state; it
' is set at construction and read again on every call. CreateView builds a database view named
' after a configuration's code and stores that name on the object.
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.InternalBooks
Imports System.Text

Namespace eBook.DataLayer.InternalBooks

    ''' <summary>
    ''' Data access for one book table: the column names used here (iln_field as key, sfield as
    ''' code, nc, ds and the rest) must stay in step across the reader, the insert and update field
    ''' lists, and the FindBy filters.
    ''' </summary>
    Public Class CLS_ScheduleConfigDAL

#Region "Properties"

        ''' <summary>
        ''' Logical book name that CLS_MAESTRA resolves to the real table name. Because the table is
        ''' resolved per call, a changed mapping takes effect without recreating this object.
        ''' </summary>
        Public Const BookName As String = "iScheduleConfig"

        ''' <summary>
        ''' Cadena de conexion a la base de datos
        ''' </summary>
        ''' <remarks>
        ''' Created : 2007-02-01
        ''' Modified: 2007-02-01
        ''' </remarks>
        Public Property ConnectionString As String = String.Empty

#End Region

#Region "Constructors"

        ''' <summary>
        ''' Constructor.
        ''' </summary>
        ''' <remarks>
        ''' Created : 2007-02-01
        ''' Modified: 2007-02-01
        ''' </remarks>
        Public Sub New()
            ' The global connection string is copied only when the config object exists and the
            ' string is non-empty; otherwise ConnectionString stays empty. Every method reads the
            ' property when it runs, so a caller can still assign it after construction.
            If (PROCNASA.GLOBAL.CONFIG IsNot Nothing) AndAlso (Not String.IsNullOrEmpty(PROCNASA.GLOBAL.CONFIG.SystemConnectionString)) Then
                Me.ConnectionString = PROCNASA.GLOBAL.CONFIG.SystemConnectionString
            End If
        End Sub

#End Region

#Region "Methods"

        ''' <summary>
        ''' Construye un objeto de tipo CLS_ScheduleConfigInfo a partir de una fila de datos.
        ''' </summary>
        ''' <param name="Row">Fila del cual se obtiene los datos para armar la entidad.</param>
        ''' <remarks>
        ''' Created : 2007-02-01
        ''' Modified: 2007-02-01
        ''' </remarks>
        Public Function GetScheduleConfig(ByVal Row As DataRow) As CLS_ScheduleConfigInfo
            ' The result is either replaced by a new entity or the method throws; a caller never
            ' gets Nothing from this overload.
            GetScheduleConfig = Nothing
            If Row IsNot Nothing Then
                GetScheduleConfig = New CLS_ScheduleConfigInfo()
                With GetScheduleConfig
                    ' Nullable columns are guarded with IsDBNull, so a database null leaves the
                    ' entity property at its default value rather than failing the cast.
                    If Not IsDBNull(Row("ibk_00001")) Then .BookId = CType(Row("ibk_00001"), Integer)                                   ' Id del maestro (Header).
                    ' Code, Description and Name skip the null check: DBNull.ToString yields an
                    ' empty string, so a null column becomes "" after Trim. These three are
                    ' trimmed, while the text columns read below keep their spacing.
                    .Code = Row("sfield").ToString.Trim

                    .Description = Row("ds").ToString.Trim

                    If Not IsDBNull(Row("il_field1")) Then .Help1Id = CType(Row("il_field1"), Integer)
                    If Not IsDBNull(Row("il_field2")) Then .Help2Id = CType(Row("il_field2"), Integer)
                    If Not IsDBNull(Row("il_field3")) Then .Help3Id = CType(Row("il_field3"), Integer)

                    If Not IsDBNull(Row("iln_field")) Then .Id = CType(Row("iln_field"), Integer)
                    .Name = Row("nc").ToString.Trim
                    ' IsPublic is only ever set to True here, and only when the column equals 1. A
                    ' null, 0 or any other value leaves the default in place.
                    If Not IsDBNull(Row("if_pub")) AndAlso (Row.Item("if_pub") = 1) Then .IsPublic = True

                    If Not IsDBNull(Row("isview")) Then .ViewName = CType(Row.Item("isview"), String)

                    ' These flags are read with a Boolean cast, while Update and Insert write them
                    ' as "1" or "0" with the SiNo field type.
                    If Not IsDBNull(Row("if_field1")) Then .SeguimientoAlTerminar = CType(Row.Item("if_field1"), Boolean)
                    If Not IsDBNull(Row("if_field2")) Then .Notificar = CType(Row.Item("if_field2"), Boolean)

                    If Not IsDBNull(Row("ifield1")) Then .CampoFiltroHelp2 = CType(Row.Item("ifield1"), String)                                   ' Campo donde se va filtrar el tarea
                    If Not IsDBNull(Row("ifield2")) Then .ValorFiltroHelp2 = CType(Row.Item("ifield2"), String)
                    If Not IsDBNull(Row("ifield3")) Then .FiltroCadenaHelp2 = CType(Row.Item("ifield3"), String)

                    If Not IsDBNull(Row("il_field4")) Then .ReportId1 = CType(Row("il_field4"), Integer)
                    If Not IsDBNull(Row("il_field5")) Then .ReportId2 = CType(Row("il_field5"), Integer)
                    If Not IsDBNull(Row("il_field6")) Then .ReportId3 = CType(Row("il_field6"), Integer)

                    If Not IsDBNull(Row("il_field7")) Then .MailTemplateId1 = CType(Row("il_field7"), Integer)
                    If Not IsDBNull(Row("il_field8")) Then .MailTemplateId2 = CType(Row("il_field8"), Integer)
                    If Not IsDBNull(Row("il_field9")) Then .MailTemplateId3 = CType(Row("il_field9"), Integer)

                    ' EsAvanzada is read as text, not Boolean, and it is written back and filtered
                    ' in FindBy as text too.
                    If Not IsDBNull(Row("field1")) Then .EsAvanzada = CType(Row.Item("field1"), String)


                End With
            Else
                ' A missing row is an error here. The Id and Code overloads below check for an
                ' empty result first and return Nothing instead, so they never reach this line.
                Throw New Exception("No se puede obtener la configuración, porque no hay datos.")
            End If
        End Function

        ''' <summary>
        ''' Obtiene un Objeto de configuración de procesos atraves de un Id dado.
        ''' </summary>
        ''' <param name="Id">Id de la configuración.</param>
        ''' <remarks>
        ''' Created : 2007-02-01
        ''' Modified: 2007-02-01
        ''' </remarks>
        Public Function GetScheduleConfig(ByVal Id As Integer) As CLS_ScheduleConfigInfo
            GetScheduleConfig = Nothing
            ' The table name is resolved on every lookup, and no empty-name check is made before
            ' the query is built.
            Dim TableName As String = (New eBOOK.DataLayer.CLS_MAESTRA() With {.ConnectionString = Me.ConnectionString}).GetHeaderTableName(BookName)
            Dim Dt As DataTable
            ' The Id is a number, so it goes into the filter unquoted. For Id 42 the filter reads
            ' "iln_field = 42".
            Dt = PROCNASA.DataAccess.SqlHelper.ExecuteDatatable(String.Format("SELECT * FROM {0} WHERE {1} = {2}", TableName, "iln_field", Id), Me.ConnectionString)
            If (Dt IsNot Nothing) AndAlso (Dt.Rows.Count > 0) Then
                ' If more than one row matches, only the first is mapped and the rest are ignored.
                GetScheduleConfig = Me.GetScheduleConfig(Dt.Rows(0))
            End If
        End Function

        ''' <summary>
        ''' Obtiene un Objeto de configuración de procesos atraves de un código dado.
        ''' </summary>
        ''' <param name="Code">Código específico de la configuración de procesos.</param>
        ''' <remarks>
        ''' Created : 2007-02-01
        ''' Modified: 2007-02-01
        ''' </remarks>
        Public Function GetScheduleConfig(ByVal Code As String) As CLS_ScheduleConfigInfo
            GetScheduleConfig = Nothing
            Dim TableName As String = (New eBOOK.DataLayer.CLS_MAESTRA() With {.ConnectionString = Me.ConnectionString}).GetHeaderTableName(BookName)
            Dim Dt As DataTable
            ' A Nothing code is replaced by an empty string and escaped before being quoted. A
            ' null code therefore searches for sfield = '' instead of failing.
            Dt = PROCNASA.DataAccess.SqlHelper.ExecuteDatatable(String.Format("SELECT * FROM {0} WHERE {1} = '{2}'", TableName, "sfield", PROCNASA.Funciones.sqlEscape(If(Code, String.Empty))), Me.ConnectionString)
            If (Dt IsNot Nothing) AndAlso (Dt.Rows.Count > 0) Then
                GetScheduleConfig = Me.GetScheduleConfig(Dt.Rows(0))
            End If
        End Function

        ''' <summary>
        ''' Verifica que un objeto de configuración esté correctamente poblado antes
        ''' de guardarlo.
        ''' </summary>
        ''' <param name="ConfigurationInfo">Objeto de configuración de procesos.</param>
        ''' <returns>Resultado de la validación.</returns>
        ''' <remarks>
        ''' Created : 2007-02-01
        ''' Modified: 2007-02-01
        ''' </remarks>
        Public Function ConfigurationIsValid(ByVal ConfigurationInfo As CLS_ScheduleConfigInfo) As Boolean
            ' Assigning Nothing to a Boolean result gives False. Any check that throws jumps to
            ' the Catch, so the method returns False unless every check passes.
            ConfigurationIsValid = Nothing
            Try
                ' Checks run in this order, and only the first failure is reported. A record
                ' missing both Code and Name shows only the code message.
                If ConfigurationInfo Is Nothing Then Throw New Exception(My.Resources.ClsScheduleConfigDAL_ObjetoNoPoblado)
                If String.IsNullOrEmpty(ConfigurationInfo.BookId) Then Throw New Exception(My.Resources.ClsScheduleConfigDAL_IdDelMaestroNOValidoONoSuministrado)
                If String.IsNullOrEmpty(ConfigurationInfo.Code) Then Throw New Exception(My.Resources.ClsScheduleConfigDAL_CodigoNOValidoONoSuministrado)
                If String.IsNullOrEmpty(ConfigurationInfo.Description) Then Throw New Exception(My.Resources.ClsScheduleConfigDAL_DescripcionNOValidaONoSuministrada)
                If String.IsNullOrEmpty(ConfigurationInfo.Help1Id) Then Throw New Exception(My.Resources.ClsScheduleConfigDAL_IDAyudaNOValidoONoSuministrado)
                If String.IsNullOrEmpty(ConfigurationInfo.Help2Id) Then Throw New Exception(My.Resources.ClsScheduleConfigDAL_IDAyudaNOValidoONoSuministrado)
                If String.IsNullOrEmpty(ConfigurationInfo.Help3Id) Then Throw New Exception(My.Resources.ClsScheduleConfigDAL_IDAyudaNOValidoONoSuministrado)
                If String.IsNullOrEmpty(ConfigurationInfo.Id) Then Throw New Exception(My.Resources.ClsScheduleConfigDAL_IdNOValidoONoSuministrado)
                If String.IsNullOrEmpty(ConfigurationInfo.Name) Then Throw New Exception(My.Resources.ClsScheduleConfigDAL_NombreNOValidoONoSuministrado)
                If String.IsNullOrEmpty(ConfigurationInfo.ViewName) Then Throw New Exception(My.Resources.ClsScheduleConfigDAL_NombreDeLaVistaNOValidaONoSuministrada)
                ConfigurationIsValid = True
            Catch Ex As Exception
                ' Validation failures go to a message box rather than to the caller. This ties the
                ' method to a UI thread, and callers see only the False result.
                MessageBox.Show(My.Resources.ClsScheduleConfigDAL_Oops & Ex.Message, MSGBOX_INFO_TITLE, MessageBoxButtons.OK, MessageBoxIcon.Information)
            End Try
        End Function

        ''' <summary>
        ''' Elimina una Configuración de procesos del sistema por medio de su id.
        ''' </summary>
        ''' <remarks>
        ''' Created : 2007-02-01
        ''' Modified: 2007-02-01
        ''' </remarks>
        Public Function Delete(ByVal ConfigurationID As Integer) As Integer
            ' Returns 0 when the table name cannot be resolved, in which case no statement is
            ' sent.
            Delete = Nothing
            Dim TableName As String = (New eBOOK.DataLayer.CLS_MAESTRA() With {.ConnectionString = Me.ConnectionString}).GetHeaderTableName(BookName)
            If Not String.IsNullOrEmpty(TableName) Then
                ' This statement runs on ConnectionString and returns the number of rows deleted.
                Delete = CType(PROCNASA.DataAccess.SqlHelper.ExecuteScalar(String.Format("DELETE FROM {0} WHERE {1} = {2}; SELECT @@ROWCOUNT;", TableName, "iln_field", ConfigurationID), Me.ConnectionString), Integer)
            End If
        End Function

        ''' <summary>
        ''' Actualiza los datos de un objeto de Configuración de procesos.
        ''' </summary>
        ''' <param name="ScheduleConfigInfo">Objeto de configuración de procesos.</param>
        ''' <remarks>
        ''' Created : 2007-02-01
        ''' Modified: 2007-02-01
        ''' </remarks>
        Public Function Update(ByVal ScheduleConfigInfo As CLS_ScheduleConfigInfo) As Integer
            ' The columns match those read by GetScheduleConfig(Row) except iln_field. The Id is
            ' never written as a field; it is passed separately as the row key.
            Dim fields As New List(Of Common.DataLayer.CLS_FieldValues)
            With ScheduleConfigInfo
                fields.Add(New Common.DataLayer.CLS_FieldValues("ibk_00001", .BookId, ModEnums.FieldType.Numero))
                ' Code is the only field typed Clave; all other text columns use Texto.
                fields.Add(New Common.DataLayer.CLS_FieldValues("sfield", .Code, ModEnums.FieldType.Clave))
                fields.Add(New Common.DataLayer.CLS_FieldValues("ds", .Description, ModEnums.FieldType.Texto))

                fields.Add(New Common.DataLayer.CLS_FieldValues("il_field1", .Help1Id, ModEnums.FieldType.Numero))
                fields.Add(New Common.DataLayer.CLS_FieldValues("il_field2", .Help2Id, ModEnums.FieldType.Numero))
                fields.Add(New Common.DataLayer.CLS_FieldValues("il_field3", .Help3Id, ModEnums.FieldType.Numero))

                fields.Add(New Common.DataLayer.CLS_FieldValues("nc", .Name, ModEnums.FieldType.Texto))
                ' IIf returns 1 or 0, so a public record is written as "1". The reader treats
                ' exactly 1 as public.
                fields.Add(New Common.DataLayer.CLS_FieldValues("if_pub", CStr(IIf(.IsPublic, 1, 0)), ModEnums.FieldType.Numero))
                fields.Add(New Common.DataLayer.CLS_FieldValues("isview", .ViewName, ModEnums.FieldType.Texto))

                ' The two flags use the SiNo type, while if_pub above uses Numero, even though all
                ' three are written as "1" or "0".
                fields.Add(New Common.DataLayer.CLS_FieldValues("if_field1", CStr(IIf(.SeguimientoAlTerminar, 1, 0)), ModEnums.FieldType.SiNo))
                fields.Add(New Common.DataLayer.CLS_FieldValues("if_field2", CStr(IIf(.Notificar, 1, 0)), ModEnums.FieldType.SiNo))

                fields.Add(New Common.DataLayer.CLS_FieldValues("ifield1", .CampoFiltroHelp2, ModEnums.FieldType.Texto))
                fields.Add(New Common.DataLayer.CLS_FieldValues("ifield2", .ValorFiltroHelp2, ModEnums.FieldType.Texto))
                fields.Add(New Common.DataLayer.CLS_FieldValues("ifield3", .FiltroCadenaHelp2, ModEnums.FieldType.Texto))

                fields.Add(New Common.DataLayer.CLS_FieldValues("il_field4", .ReportId1, ModEnums.FieldType.Numero))
                fields.Add(New Common.DataLayer.CLS_FieldValues("il_field5", .ReportId2, ModEnums.FieldType.Numero))
                fields.Add(New Common.DataLayer.CLS_FieldValues("il_field6", .ReportId3, ModEnums.FieldType.Numero))

                fields.Add(New Common.DataLayer.CLS_FieldValues("il_field7", .MailTemplateId1, ModEnums.FieldType.Numero))
                fields.Add(New Common.DataLayer.CLS_FieldValues("il_field8", .MailTemplateId2, ModEnums.FieldType.Numero))
                fields.Add(New Common.DataLayer.CLS_FieldValues("il_field9", .MailTemplateId3, ModEnums.FieldType.Numero))

                fields.Add(New Common.DataLayer.CLS_FieldValues("field1", .EsAvanzada, ModEnums.FieldType.Texto))

            End With
            ' ScheduleConfigInfo.Id chooses which row UpdateinBook changes, and its integer result
            ' is returned unchanged. No validation or duplicate-code check runs before the update.
            Return eBOOK.DataLayer.Functions.UpdateinBook(BookName, fields, Nothing, ScheduleConfigInfo.Id, ConnectionString)
        End Function

        ''' <summary>
        ''' Inserta en la base de datos los datos del objeto de configuración de procesos indicado.
        ''' </summary>
        ''' <param name="ScheduleConfigInfo">Objeto de configuración de procesos.</param>
        ''' <remarks>
        ''' Created : 2007-02-01
        ''' Modified: 2007-02-01
        ''' </remarks>
        Public Function Insert(ByVal ScheduleConfigInfo As CLS_ScheduleConfigInfo) As Integer
            Try
                ' Uniqueness of the code is enforced here before anything is written. GetId
                ' returns 0 when no row has this code, so any positive Id means the code is taken
                ' and the insert is refused.
                If GetId(ScheduleConfigInfo.Code) > 0 Then Throw New Exception(My.Resources.ClsScheduleConfigDAL_YaExisteUnaConfiguracionDeProcesosConEseCodigo)
                ' Same field list as Update, built again here. A new column has to be added in
                ' both places and read in GetScheduleConfig(Row).
                Dim fields As New List(Of Common.DataLayer.CLS_FieldValues)
                With ScheduleConfigInfo
                    fields.Add(New Common.DataLayer.CLS_FieldValues("ibk_00001", .BookId, ModEnums.FieldType.Numero))
                    fields.Add(New Common.DataLayer.CLS_FieldValues("sfield", .Code, ModEnums.FieldType.Clave))
                    fields.Add(New Common.DataLayer.CLS_FieldValues("ds", .Description, ModEnums.FieldType.Texto))

                    fields.Add(New Common.DataLayer.CLS_FieldValues("il_field1", .Help1Id, ModEnums.FieldType.Numero))
                    fields.Add(New Common.DataLayer.CLS_FieldValues("il_field2", .Help2Id, ModEnums.FieldType.Numero))
                    fields.Add(New Common.DataLayer.CLS_FieldValues("il_field3", .Help3Id, ModEnums.FieldType.Numero))

                    fields.Add(New Common.DataLayer.CLS_FieldValues("nc", .Name, ModEnums.FieldType.Texto))
                    fields.Add(New Common.DataLayer.CLS_FieldValues("if_pub", CStr(IIf(.IsPublic, 1, 0)), ModEnums.FieldType.Numero))
                    fields.Add(New Common.DataLayer.CLS_FieldValues("isview", .ViewName, ModEnums.FieldType.Texto))
                    fields.Add(New Common.DataLayer.CLS_FieldValues("if_field1", CStr(IIf(.SeguimientoAlTerminar, 1, 0)), ModEnums.FieldType.SiNo))
                    fields.Add(New Common.DataLayer.CLS_FieldValues("if_field2", CStr(IIf(.Notificar, 1, 0)), ModEnums.FieldType.SiNo))

                    fields.Add(New Common.DataLayer.CLS_FieldValues("ifield1", .CampoFiltroHelp2, ModEnums.FieldType.Texto))
                    fields.Add(New Common.DataLayer.CLS_FieldValues("ifield2", .ValorFiltroHelp2, ModEnums.FieldType.Texto))
                    fields.Add(New Common.DataLayer.CLS_FieldValues("ifield3", .FiltroCadenaHelp2, ModEnums.FieldType.Texto))

                    fields.Add(New Common.DataLayer.CLS_FieldValues("il_field4", .ReportId1, ModEnums.FieldType.Numero))
                    fields.Add(New Common.DataLayer.CLS_FieldValues("il_field5", .ReportId2, ModEnums.FieldType.Numero))
                    fields.Add(New Common.DataLayer.CLS_FieldValues("il_field6", .ReportId3, ModEnums.FieldType.Numero))

                    fields.Add(New Common.DataLayer.CLS_FieldValues("il_field7", .MailTemplateId1, ModEnums.FieldType.Numero))
                    fields.Add(New Common.DataLayer.CLS_FieldValues("il_field8", .MailTemplateId2, ModEnums.FieldType.Numero))
                    fields.Add(New Common.DataLayer.CLS_FieldValues("il_field9", .MailTemplateId3, ModEnums.FieldType.Numero))

                    fields.Add(New Common.DataLayer.CLS_FieldValues("field1", .EsAvanzada, ModEnums.FieldType.Texto))
                End With

                ' Id is not in the field list, so InsertinBook's integer result is what the caller
                ' gets back; the entity's Id is not updated here.
                Return eBOOK.DataLayer.Functions.InsertinBook(BookName, fields, Nothing, Me.ConnectionString)
            Catch Ex As Exception
                ' The exception is logged to the console and then thrown again, so the
                ' duplicate-code error still reaches the caller.
                Console.WriteLine(String.Format(FMT_EXCEPTION, Ex.Message))
                Throw Ex
            End Try
        End Function

        ''' <summary>
        ''' Devuelve todos los objetos de configuraciones de procesos existentes de acuerdo a los criterios dados.
        ''' </summary>
        ''' <param name="ScheduleConfigInfo">Objeto de configuración usado como referencia para buscar en la base de datos.</param>
        ''' <returns>Lista de objetos de configuraciones de procesos que acicidan con los criterios suministrados.</returns>
        ''' <remarks>
        ''' Created : 2007-02-01
        ''' Modified: 2007-02-01
        ''' </remarks>
        Public Function FindBy(ByVal ScheduleConfigInfo As CLS_ScheduleConfigInfo) As List(Of CLS_ScheduleConfigInfo)
            ' A null criteria object is rejected before the table name is resolved, so no query is
            ' sent.
            If ScheduleConfigInfo Is Nothing Then Throw New Exception("No se puede buscar porque no se suministró un objeto maestro.")
            ' "1 = 1" lets every optional filter below begin with AND, whether or not earlier
            ' filters were added.
            Dim where As String = " WHERE  1 = 1 "
            ' A new entity supplies the default values. Only properties that differ from these
            ' defaults become filters, so an object left at its defaults returns every row.
            Dim DefaultInfo As New CLS_ScheduleConfigInfo()
            With ScheduleConfigInfo

                If .BookId <> DefaultInfo.BookId Then where &= String.Format(" AND  {0} =  {1}", "ibk_00001", .BookId)
                ' Text criteria are compared to the defaults without regard to case (third
                ' argument True), then escaped and quoted. With Code "ABC" and Id 5 set, the
                ' clause becomes " WHERE  1 = 1  AND  sfield =  'ABC' AND  iln_field =  5".
                If String.Compare(.Code, DefaultInfo.Code, True) <> 0 Then where &= String.Format(" AND  {0} =  '{1}'", "sfield", PROCNASA.Funciones.sqlEscape(.Code))

                If String.Compare(.Description, DefaultInfo.Description, True) <> 0 Then where &= String.Format(" AND  {0} =  '{1}'", "ds", PROCNASA.Funciones.sqlEscape(.Description))
                If .Help1Id <> DefaultInfo.Help1Id Then where &= String.Format(" AND  {0} =  {1}", "il_field1", .Help1Id)
                If .Help2Id <> DefaultInfo.Help2Id Then where &= String.Format(" AND  {0} =  {1}", "il_field2", .Help2Id)
                If .Help3Id <> DefaultInfo.Help3Id Then where &= String.Format(" AND  {0} =  {1}", "il_field3", .Help3Id)
                If .Id <> DefaultInfo.Id Then where &= String.Format(" AND  {0} =  {1}", "iln_field", .Id)
                If String.Compare(.Name, DefaultInfo.Name, True) <> 0 Then where &= String.Format(" AND  {0} =  '{1}'", "nc", PROCNASA.Funciones.sqlEscape(.Name))

                ' IsPublic, the two Boolean flags, the three filter text fields, the report ids
                ' and the mail template ids never take part in the search.
                If String.Compare(.ViewName, DefaultInfo.ViewName, True) <> 0 Then where &= String.Format(" AND  {0} =  '{1}'", "isview", PROCNASA.Funciones.sqlEscape(.ViewName))

                If String.Compare(.EsAvanzada, DefaultInfo.EsAvanzada, True) <> 0 Then where &= String.Format(" AND  {0} =  '{1}'", "field1", PROCNASA.Funciones.sqlEscape(.EsAvanzada))

            End With

            Dim Dt As DataTable
            Dim TableName As String = (New eBOOK.DataLayer.CLS_MAESTRA() With {.ConnectionString = Me.ConnectionString}).GetHeaderTableName(BookName)
            ' Unlike the single-record lookups, a missing table mapping here raises an error
            ' naming the book.
            If String.IsNullOrEmpty(TableName) Then Throw New Exception(String.Format("No se puede encontrar el maestro del proceso: {0}", BookName))
            ' Results always come back in ascending code order.
            Dt = PROCNASA.DataAccess.SqlHelper.ExecuteDatatable(String.Format("SELECT * FROM {0} {1} ORDER BY {2} ASC ", TableName, where, "sfield"), Me.ConnectionString)

            Dim ScheduleConfigInfoList As New List(Of CLS_ScheduleConfigInfo)
            ' No matching rows gives an empty list, never Nothing.
            If (Dt IsNot Nothing) AndAlso (Dt.Rows.Count > 0) Then
                For Each Row As DataRow In Dt.Rows
                    ' Each row goes through the DataRow overload, so the null handling and type
                    ' conversions match the single-record lookups exactly.
                    ScheduleConfigInfoList.Add(Me.GetScheduleConfig(Row))
                Next
            End If
            Return ScheduleConfigInfoList
        End Function

        ''' <summary>
        ''' Devuelve el id único de una configuración de procesos de la base de datos.
        ''' </summary>
        ''' <param name="ScheduleCode">Codigo de la configuración del proceso.</param>
        ''' <returns>Id de la configuración.</returns>
        ''' <remarks>
        ''' Created : 2007-02-01
        ''' Modified: 2007-02-01
        ''' </remarks>
        Public Function GetId(ByVal ScheduleCode As String) As Integer
            GetId = Nothing
            Dim TableName As String = (New eBOOK.DataLayer.CLS_MAESTRA() With {.ConnectionString = Me.ConnectionString}).GetHeaderTableName(BookName)
            If Not String.IsNullOrEmpty(TableName) Then
                Dim Value As Object
                ' Gets the key of the row with this code; a null code is searched as an empty
                ' string.
                Value = PROCNASA.DataAccess.SqlHelper.ExecuteScalar(String.Format("SELECT iln_field FROM {0} WHERE {1} = '{2}';", TableName, "sfield", PROCNASA.Funciones.sqlEscape(If(ScheduleCode, String.Empty))), Me.ConnectionString)
                ' When no row matches, Value is Nothing and the result stays 0, which Insert reads
                ' as "code not in use".
                If (Value IsNot Nothing) Then
                    GetId = CType(Value, Integer)
                End If
            Else
                ' A missing table mapping is an error here, whereas Delete quietly returns 0 in
                ' the same case.
                Throw New Exception(String.Format(ClsResources.ERR_COULD_NOT_FIND_BOOKNAME, BookName))
            End If
        End Function

        Public Function GetSimpleHelpTable() As DataTable
            ' This local shadows the BookName constant and holds the same text, so both resolve to
            ' the same table.
            Dim BookName As String = "iScheduleConfig"
            Dim TableName As String = (New eBOOK.DataLayer.CLS_MAESTRA() With {.ConnectionString = Me.ConnectionString}).GetHeaderTableName(BookName)
            ' Returns only key, code and name, sorted by code; sfield appears both as the second
            ' column and as the sort key through the repeated {1}.
            GetSimpleHelpTable = PROCNASA.DataAccess.SqlHelper.ExecuteDatatable(String.Format("SELECT {0}, {1}, {2} FROM {3} ORDER BY {1} ASC;", "iln_field", "sfield", "nc", TableName), Me.ConnectionString)
        End Function

        Public Function CreateView(ByVal ScheduleConfigInfo As CLS_ScheduleConfigInfo) As Integer
            CreateView = Nothing
            Try
                ' Here the table is resolved from the configuration's BookId instead of from
                ' BookName. The view is built over that book's header table, not over this class's
                ' own table.
                Dim ibTableName As String = (New eBOOK.DataLayer.CLS_MAESTRA() With {.ConnectionString = Me.ConnectionString}).GetHeaderTableName(ScheduleConfigInfo.BookId)
                Dim query As New StringBuilder
                query.Append(String.Format("SELECT a.* FROM {0} a ", ibTableName))
                ' The view keeps only rows of that table that have a matching entry in
                ' llantia_asigna_tareas1. The match requires ll_01527 to equal the row's ibk_00001
                ' and ll_tarea to equal this configuration's code.
                query.Append(String.Format(" WHERE EXISTS(SELECT ll_01527 FROM llantia_asigna_tareas1 lt WHERE lt.{0} = a.ibk_00001 AND lt.ll_tarea = '{1}')", "ll_01527", PROCNASA.Funciones.sqlEscape(If(ScheduleConfigInfo.Code, String.Empty))))
                ' The view name is "v_" followed by the raw code; a code "ABC" gives "v_ABC". The
                ' code is escaped inside the query but not in the name.
                Dim viewName As String = String.Format("v_{0}", ScheduleConfigInfo.Code)
                ' Dropping first lets the method run again for the same code and replace the view
                ' rather than clash with an existing one. The return values of both calls are kept
                ' but not checked.
                Dim DropResult As String = CStr(PROCNASA.DataAccess.SqlHelper.DropView(viewName))
                Dim CreateResult As String = CStr(PROCNASA.DataAccess.SqlHelper.CreateView(viewName, query.ToString))
                ' The new name is only set on the object passed in; it reaches the database only
                ' when the caller later saves with Insert or Update.
                ScheduleConfigInfo.ViewName = viewName

            Catch Ex As Exception
                ' Any failure, including one from the drop or create, is thrown again with the
                ' method name added, and the original exception type is replaced.
                Throw New Exception(String.Format("Error al crear la vista de constructos (CLS_ScheduleConfigDAL.CreateView): {0}", Ex.Message))
            End Try
        End Function

        Public Function GetSchedulesConfig() As DataTable
            Try
                Dim BookName As String = "iScheduleConfig"

                ' This CLS_MAESTRA is given ConnectionString, and the query uses it too.
                Dim TableName As String = (New eBOOK.DataLayer.CLS_MAESTRA() With {.ConnectionString = Me.ConnectionString}).GetHeaderTableName(BookName)

                ' Returns the raw table with every column instead of mapped entities, sorted by
                ' the cb column.
                GetSchedulesConfig = PROCNASA.DataAccess.SqlHelper.ExecuteDatatable(String.Format("SELECT * FROM {0} ORDER BY cb;", TableName), Me.ConnectionString)
            Catch Ex As Exception
                ' Errors are wrapped with the method name, so callers always receive a plain
                ' Exception.
                Throw New Exception(String.Format("Error al obtener las configuraciones de procesos (CLS_ScheduleConfigDAL.GetSchedulesConfig): {0}", Ex.Message))
            End Try
        End Function

#End Region

    End Class

End Namespace
