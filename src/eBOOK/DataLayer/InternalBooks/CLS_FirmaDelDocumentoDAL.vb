Imports System.Data.SqlClient
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.InternalBooks
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer
Imports LORVAVEX.PROCNASA
Imports LORVAVEX.PROCNASA.DataAccess

Namespace eBook.DataLayer.InternalBooks

    ''' Clase que gestiona los datos del libro iFirmaDelDocumento

    Public Class CLS_FirmaDelDocumentoDAL

#Region " Declaraciones "

        Public Const BookName As String = "iFirmaDelDocumento"
#End Region

#Region " Constructor "

        ''' <summary>
        ''' The header table name is resolved only here, so setting ConnectionString later does not
        ''' change which table the queries target. When CONFIG is missing or has no connection
        ''' string, both fields stay empty.
        ''' </summary>
        Sub New()
            If Not [GLOBAL].CONFIG Is Nothing AndAlso Not String.IsNullOrEmpty([GLOBAL].CONFIG.SystemConnectionString) Then
                _strConnectionString = [GLOBAL].CONFIG.SystemConnectionString
                Dim _mastertable As New CLS_MAESTRA
                _strTableName = _mastertable.GetHeaderTableName("iFirmaDelDocumento")
            End If
        End Sub

#End Region

#Region " Propiedades "

        Private _strTableName As String = String.Empty

        Private _strConnectionString As String

        Public Property ConnectionString() As String
            Get
                Return _strConnectionString
            End Get
            Set(ByVal Value As String)
                _strConnectionString = Value
            End Set
        End Property

#End Region

#Region " Metodos "

#Region " Functions "

        '''Retorna todos los datos de un objeto dataRow.
        '''Fila específica del objeto datase que se va a obtener.
        '''Retorna todos los datos de un objeto dataRow.
        '''---

        Public Function GetEntityObject(ByVal Row As DataRow) As CLS_FirmaDelDocumentoInfo
            ' A Nothing row yields an empty entity, never Nothing, so callers cannot tell it apart
            ' from a row whose columns are all NULL.
            Dim objEntityObject As New CLS_FirmaDelDocumentoInfo

            If Not Row Is Nothing Then
                With objEntityObject
                    ' Each nullable column is checked for DBNull so the property keeps its default
                    ' instead of the cast throwing.
                    If Not IsDBNull(Row.Item("Numero1evento")) Then .Id = CType(Row.Item("Numero1evento"), Integer)
                    If Not IsDBNull(Row.Item("DataData1")) Then .FechaFirmado = CType(Row.Item("DataData1"), Date)
                    If Not IsDBNull(Row.Item("Numero2")) Then .GrupoFirmante = CType(Row.Item("Numero2"), Integer)
                    ' Text columns skip the DBNull check because ToString on DBNull gives an empty
                    ' string, so Iniciales and FirmaEncriptada are never Nothing.
                    .Iniciales = Row.Item("Text1").ToString.Trim
                    If Not IsDBNull(Row.Item("NumeroLink1")) Then .DocId = CType(Row.Item("NumeroLink1"), Integer)
                    If Not IsDBNull(Row.Item("Numero3")) Then .Ciclo = CType(Row.Item("Numero3"), Integer)
                    .FirmaEncriptada = Row.Item("Texto1evento").ToString.Trim
                    ' Flag1 is read as Integer while Flagevento below is read as Boolean, so the
                    ' two flags keep different types on the entity.
                    If Not IsDBNull(Row.Item("Flag1")) Then .Cancelada = CType(Row.Item("Flag1"), Integer)
                    If Not IsDBNull(Row.Item("DataData2")) Then .FechaCancelacion = CType(Row.Item("DataData2"), Date)
                    If Not IsDBNull(Row.Item("Orden")) Then .GrupoOrden = CType(Row.Item("Orden"), Integer)
                    If Not IsDBNull(Row.Item("DocIdBook")) Then .DocumentoBookId = CType(Row.Item("DocIdBook"), Integer)
                    If Not IsDBNull(Row.Item("Flagevento")) Then .Devuelto = CType(Row.Item("Flagevento"), Boolean)
                    If Not IsDBNull(Row.Item("DataData4")) Then .FechaDevolucion = CType(Row.Item("DataData4"), Date)
                End With
            End If

            Return objEntityObject
        End Function

        '''Devuelve todos los datos del objeto.
        '''Retorna todos los datos del objeto.
        '''---

        Public Function GetEntityObject() As DataTable
            ' The header table name fills placeholder {0} of every query resource in this class.
            Dim sql As String = String.Format(My.Resources.iFirmaDelDocumentoGetEntityObjectSql, _strTableName)
            Return SqlHelper.ExecuteDatatable(sql, ConnectionString)
        End Function


        '''Carga un objeto iFirmaDelDocumento de la base de datos.
        '''Identificador iIdentificador del objeto que se va a cargar.
        '''The object loaded.
        '''--- 

        Public Function GetEntityObject(ByVal Id As Integer) As CLS_FirmaDelDocumentoInfo
            Dim ObjDT As DataTable = SqlHelper.ExecuteDatatable(String.Format(My.Resources.iFirmaDelDocumentoGetEntityObjectId, _strTableName, Id), ConnectionString)
            If ObjDT Is Nothing OrElse ObjDT.Rows.Count = 0 Then Return Nothing
            Return Me.GetEntityObject(ObjDT.Rows(0))
        End Function

        '''Crea una nueva entidad iFirmaDelDocumento en la base de datos.
        '''Un objeto iFirmaDelDocumento con los datos que se van a crear.
        '''Cantidad de filas creadas (1) o 0 en caso de que suceda alguna excepción.
        '''---

        Public Function Insert(ByVal FirmaDelDocumentoInfo As CLS_FirmaDelDocumentoInfo) As Integer
            ' A Nothing argument falls through to the end of the function, which returns the
            ' Integer default 0.
            If Not FirmaDelDocumentoInfo Is Nothing Then
                With FirmaDelDocumentoInfo
                    Dim listaDeCampos As New List(Of CLS_FieldValues)
                    listaDeCampos.Add(New CLS_FieldValues("DataData1", .FechaFirmado, FieldType.Fecha))
                    listaDeCampos.Add(New CLS_FieldValues("Numero2", .GrupoFirmante, FieldType.Numero))
                    listaDeCampos.Add(New CLS_FieldValues("Text1", .Iniciales, FieldType.Texto))
                    listaDeCampos.Add(New CLS_FieldValues("NumeroLink1", .DocId, FieldType.Numero))
                    listaDeCampos.Add(New CLS_FieldValues("Numero3", .Ciclo, FieldType.Numero))
                    listaDeCampos.Add(New CLS_FieldValues("Texto1evento", .FirmaEncriptada, FieldType.Texto))
                    listaDeCampos.Add(New CLS_FieldValues("Flag1", .Cancelada, FieldType.SiNo))
                    ' A Date equal to Nothing is Date.MinValue, so an unset cancellation date is
                    ' left out of the column list rather than written as year 1. The same applies
                    ' to FechaDevolucion below.
                    If .FechaCancelacion <> Nothing Then listaDeCampos.Add(New CLS_FieldValues("DataData2", .FechaCancelacion, FieldType.Fecha))
                    listaDeCampos.Add(New CLS_FieldValues("Orden", .GrupoOrden, FieldType.Numero))
                    listaDeCampos.Add(New CLS_FieldValues("DocIdBook", .DocumentoBookId, FieldType.Numero))
                    listaDeCampos.Add(New CLS_FieldValues("Flagevento", .Devuelto, FieldType.SiNo))
                    If .FechaDevolucion <> Nothing Then listaDeCampos.Add(New CLS_FieldValues("DataData4", .FechaDevolucion, FieldType.Fecha))
                    Return InsertinBook("iFirmaDelDocumento", listaDeCampos, Nothing, ConnectionString)
                End With
            End If
        End Function

        '''Actualiza un objeto iFirmaDelDocumento en la base de datos.
        '''Un objeto iFirmaDelDocumento con los datos que se van a actualizar.
        '''Cantidad de filas afectadas (1) or 0 en caso de que se presente alguna excepción.
        '''---

        Public Function Update(ByVal FirmaDelDocumentoInfo As CLS_FirmaDelDocumentoInfo) As Integer
            ' As in Insert, a Nothing argument returns 0.
            If Not FirmaDelDocumentoInfo Is Nothing Then
                With FirmaDelDocumentoInfo
                    Dim listaDeCampos As New List(Of CLS_FieldValues)
                    listaDeCampos.Add(New CLS_FieldValues("DataData1", .FechaFirmado, FieldType.Fecha))
                    listaDeCampos.Add(New CLS_FieldValues("Numero2", .GrupoFirmante, FieldType.Numero))
                    listaDeCampos.Add(New CLS_FieldValues("Text1", .Iniciales, FieldType.Texto))
                    listaDeCampos.Add(New CLS_FieldValues("NumeroLink1", .DocId, FieldType.Numero))
                    listaDeCampos.Add(New CLS_FieldValues("Numero3", .Ciclo, FieldType.Numero))
                    ' Texto1evento is not in this list, so an update never writes FirmaEncriptada;
                    ' only Insert sets the signature text.
                    listaDeCampos.Add(New CLS_FieldValues("Flag1", .Cancelada, FieldType.SiNo))
                    If .FechaCancelacion <> Nothing Then listaDeCampos.Add(New CLS_FieldValues("DataData2", .FechaCancelacion, FieldType.Fecha))
                    listaDeCampos.Add(New CLS_FieldValues("Orden", .GrupoOrden, FieldType.Numero))
                    listaDeCampos.Add(New CLS_FieldValues("DocIdBook", .DocumentoBookId, FieldType.Numero))
                    listaDeCampos.Add(New CLS_FieldValues("Flagevento", .Devuelto, FieldType.SiNo))
                    If .FechaDevolucion <> Nothing Then listaDeCampos.Add(New CLS_FieldValues("DataData4", .FechaDevolucion, FieldType.Fecha))
                    ' The record is addressed by .Id, which GetEntityObject fills from
                    ' Numero1evento.
                    Return UpdateinBook("iFirmaDelDocumento", listaDeCampos, Nothing, .Id, ConnectionString)
                End With
            End If
        End Function

        ''' Elimina un objeto iFirmaDelDocumento de la base de datos. 
        ''' Identificador interno del objeto que se va a eliminar.
        ''' Cantidad de filas eliminadas (1) o 0 en caso de que ocurra alguna excepción.
        ''' <remarks>---</remarks>

        Public Function Delete(ByVal Id As Integer) As Integer
            Return SqlHelper.ExecuteScalar(String.Format(My.Resources.iFirmaDelDocumentoDeleteSql, _strTableName, Id), ConnectionString)
        End Function

        Public Function GetEntityObjectByGrupo(ByVal GroupCode As Integer) As DataTable
            ' The column name goes in placeholder {1} and the group code in {2}.
            Dim sql As String = String.Format(My.Resources.iFirmaDelDocumentoGetEntityObjectByGrupoSql, _strTableName, "Numero2", GroupCode)
            Return SqlHelper.ExecuteDatatable(sql, ConnectionString)
        End Function


        '''Carga informacion de todas las entidades de la tabla
        '''segun CicloId y Documento
        '''Tabla con todos los datos de la consulta
        '''---

        Public Function getEntityObjectByCicloDocumentoDataTable(ByVal CicloId As Integer, ByVal DocId As Integer) As DataTable
            ' The ordering resource is joined to the query before formatting, so both pieces share
            ' one argument list: {0} table, {1} and {2} cycle column and value, {3} and {4}
            ' document column and value.
            Return SqlHelper.ExecuteDatatable(String.Format(My.Resources.GetEntityObjectReadCicloDocumento & My.Resources.OrderByorden, _
                                                            _strTableName, "Numero3", CicloId, "NumeroLink1", DocId), _
                                              ConnectionString)

        End Function


        '''Carga informacion de todas las entidades de la tabla
        '''segun CicloId, Documento y grupo de orden
        '''Entidad con los datos de la consulta
        '''---
        Public Function getEntityObjectByCicloDocumentoCancelar(ByVal CicloId As Integer, ByVal DocId As Integer, ByVal GrupoOrden As Integer) As CLS_FirmaDelDocumentoInfo
            Dim objDT As DataTable = SqlHelper.ExecuteDatatable(String.Format(My.Resources.GetEntityObjectReadCicloDocumentoOrden, _
                                                            _strTableName, "Numero3", CicloId, "NumeroLink1", DocId, "Orden", GrupoOrden), _
                                              ConnectionString)

            ' Zero rows and more than one row both return Nothing, so a caller gets an entity only
            ' when cycle, document and order match a single signature.
            If Not objDT Is Nothing AndAlso objDT.Rows.Count = 1 Then
                Return Me.GetEntityObject(objDT.Rows(0))
            End If
            Return Nothing
        End Function

        Public Function getEntityObjectsbyCicloGrupo(ByVal CicloId As Integer, ByVal GrupoId As Integer) As DataTable
            Dim sql As String = String.Format(My.Resources.iFirmaDelDocumentoGetEntityObjectByCicloGrupoSql, _strTableName, "Numero3", CicloId, "Numero2", GrupoId)
            Return SqlHelper.ExecuteDatatable(sql, ConnectionString)
        End Function

        '''Carga un objeto iFirmaDelDocumento de la base de datos a traves
        ''' de un documento del eBook
        '''Id del documento que se quiere obtener
        '''Estado del documento
        '''Tabla con los datos de la consulta
        '''---
        Public Function getEntityObjectByIdDoc(ByVal IdCiclo As Integer, ByVal IdDoc As Integer, ByVal Cancelado As Integer) As DataTable

            'Obtenemos nombre de la tabla maestra
            Dim BookName As String = "iDocumento"
            ' The local BookName hides the class constant inside this method.
            Dim TableName As String = String.Empty
            Dim _mastertable As New CLS_MAESTRA
            ' The iDocumento header table is looked up on every call and fills placeholder {1}.
            TableName = _mastertable.GetHeaderTableName(BookName)

            ' Cancelado = 1 adds a filter that keeps only rows with Flag1 = 0. Any other value
            ' applies no Flag1 filter.
            Dim SQL As String = String.Format(My.Resources.iFirmaDelDocumentoGetEntityObjectByIdDoc, _strTableName, TableName, IdCiclo, IdDoc, If(Cancelado = 1, "AND Flag1  = 0", String.Empty))

            Return SqlHelper.ExecuteDatatable(SQL, ConnectionString)
        End Function

        '''Verifica si existe o no, el trigger de default en la base de datos actual.
        '''Tipos de trigger que se va a validar.
        '''TTrue o false, depende de si el trigger existe o no.
        '''---

        Public Function ExistsDefaultTrigger_Config(ByVal trigger As Integer) As Boolean
            ' False means either that the trigger is absent or that the check failed; callers
            ' cannot tell the two apart.
            Try

                ' Trigger 0 selects the insert trigger name, and every other value selects the
                ' update trigger.
                Dim TriggerName As String = If(trigger = 0, My.Resources.TriggerInsert, My.Resources.TriggerUpdate)

                Dim dtTrngr As DataTable
                dtTrngr = SqlHelper.ExecuteDatatable(String.Format(My.Resources.ExistsDefaultTrigger, TriggerName), _strConnectionString)

                If Not dtTrngr Is Nothing AndAlso dtTrngr.Rows.Count > 0 Then Return True Else Return False

            Catch
                'Si llega un error por algun motivo (excepcion, cadena de conexion, ...), devolver que no existe el trigger
                Return False
            End Try
        End Function

        '''Verifica si existe o no, el trigger validador en la base de datos actual.
        '''Tipos de trigger que se va a validar.
        '''Cierto o falso, depende de si el trigger existe o no.
        '''---

        Public Function ExistsBookTrigger(ByVal trigger As Integer) As Boolean
            ' As in ExistsDefaultTrigger_Config, any failure is reported as a missing trigger.
            Try

                Dim TriggerName As String = If(trigger = 0, My.Resources.TriggerInsert, My.Resources.TriggerUpdate)


                Dim dtTrngr As DataTable
                dtTrngr = SqlHelper.ExecuteDatatable(String.Format(My.Resources.ExistsBookTrigger, TriggerName), _strConnectionString)

                If Not dtTrngr Is Nothing AndAlso dtTrngr.Rows.Count > 0 Then Return True Else Return False

            Catch
                'Si llega un error por algun motivo (excepcion, cadena de conexion, ...), devolver que no existe el trigger
                Return False
            End Try
        End Function

        '''Obtiene las definiciones de los trigger del sistema (de configuracion o validadores)
        '''Nombre del trigger.
        '''Definicion del trigger en el sistema
        '''---

        Public Function getTriggerData(ByVal trigger As String) As String
            ' This resource definition is the fallback when the trigger is not found, has no body
            ' rows, or the lookup throws.
            Dim triggerDefinition As String = My.Resources.iFirmaDelDocumentoTriggerDef
            Dim encontreComentario As Boolean = True
            Try
                Dim triggerDefinitionQuery As String = String.Empty


                ' A Nothing name becomes empty, and single quotes are doubled so the name stays
                ' within one SQL string literal.
                Dim DT As DataTable = SqlHelper.ExecuteDatatable(String.Format(My.Resources.GetTriggerDefinition, If(trigger, String.Empty).Replace("'", "''")), _strConnectionString)
                If Not DT Is Nothing AndAlso DT.Rows.Count > 0 Then
                    Dim comentario As Integer = 0

                    For Each row As DataRow In DT.Rows
                        Dim linea As String = row("comment").ToString.Trim

                        ' Rows before the first line equal to BEGIN are skipped and counted. When
                        ' BEGIN is reached, comentario equals that row's index, and from then on
                        ' it tracks the current row index.
                        If encontreComentario AndAlso linea <> "BEGIN" Then
                            comentario = comentario + 1
                            Continue For
                        End If

                        encontreComentario = False

                        ' Only rows with index 5 through Count - 2 are appended, untrimmed, and
                        ' the last row is always dropped. Example: 10 rows with BEGIN at index 2
                        ' append rows 5 to 8, while rows 2 to 4 and row 9 are left out.
                        If comentario > 4 And comentario <= DT.Rows.Count - 2 Then
                            triggerDefinitionQuery += DT.Rows(comentario).Item("comment")
                        End If
                        comentario += 1
                    Next

                    ' If BEGIN never appears, or no row falls in that range, the default
                    ' definition is returned.
                    Return If(Not String.IsNullOrEmpty(triggerDefinitionQuery), triggerDefinitionQuery, triggerDefinition)
                Else
                    'SI no se encontro el trigger, agregar por default el codigo aqui (la primera vez)
                    Return triggerDefinition
                End If

            Catch
                Return triggerDefinition
            End Try
        End Function

#End Region

#End Region

    End Class

End Namespace
