' Wraps one database table as an in-memory DataTable and keeps it in step with the database
' through the data adapter held by CLS_DATA. The constructors call Inicialize, which builds that
' adapter and loads only the table's schema. Setting Num_Doc then refills the rows for one
' NumEncDoc value, and PredefinedFilter must be set before that to be used. Update writes changes
' back, and on the first header update it first swaps in a rewritten insert command. Every failure
' is printed to the console and rethrown as a new Exception that carries only the original
' message.
Imports System.Data.SqlClient
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.PROCNASA.[GLOBAL]

Namespace eBOOK.DataLayer

    Public Class CLS_Book_Document

#Region "Atributos"
        Private A_Dta As CLS_DATA
        Private A_Dtb As String
        ''' <summary>
        ''' Becomes True once Update has rewritten the insert command, so the rewrite happens at
        ''' most once per instance through Update.
        ''' </summary>
        Private A_SchOnly As Boolean = False
        Private A_ConnString As String
        Private A_dtDoc As DataTable
        Private A_NumDoc As Integer
        ''' <summary>
        ''' Only LoadDocument reads this value, appending it after " AND ". It therefore has no
        ''' effect on rows that are already loaded.
        ''' </summary>
        Private A_PredeterminedFilter As String = String.Empty
#End Region

#Region "Constructor"
        Public Sub New(ByVal TableName As String)
            'Inicializamos las variables de conexión tomándolas del config
            Inicialize(TableName, CONFIG.SystemConnectionString)
        End Sub
        Public Sub New(ByVal TableName As String, ByVal ConnectionString As String)
            'Inicializamos las variables de conexión pasadas
            Inicialize(TableName, ConnectionString)
        End Sub

#End Region

#Region "Propiedades"


        Public Property dtDocument() As DataTable
            Get
                Return A_dtDoc
            End Get
            Set(ByVal Value As DataTable)
                A_dtDoc = Value
            End Set
        End Property

        ''' <summary>
        '''  Establece el ID del Documento para mostrar o actualizar información
        ''' </summary>
        Public WriteOnly Property Num_Doc() As Integer
            Set(ByVal Value As Integer)
                A_NumDoc = Value
                ' Assigning a value reloads the rows at once, using whatever PredefinedFilter
                ' holds at that moment.
                LoadDocument(Value)
            End Set
        End Property

        Public WriteOnly Property PredefinedFilter() As String
            Set(ByVal Value As String)
                A_PredeterminedFilter = Value
            End Set
        End Property


#End Region

#Region "Private Method"

        Public Sub Inicialize(ByVal TableName As String, ByVal ConnectionString As String)
            A_ConnString = ConnectionString
            A_Dta = New CLS_DATA(ConnectionString)
            A_dtDoc = New DataTable(TableName)
            ' The DataTable keeps the untrimmed name, while the SQL statements use the trimmed
            ' one.
            A_Dtb = TableName.Trim()
            Schema()
        End Sub

        '''<summary>
        '''EL Esquema de datos para la tabla
        '''</summary>
        Public Sub Schema()
            Try
                If Not A_Dtb Is Nothing AndAlso A_Dtb.Trim() <> String.Empty Then
                    ' LoadDocument later rewrites this adapter's SelectCommand, and
                    ' ModifyInsertCommand replaces its InsertCommand.
                    A_Dta.SetDataAdapter_("SELECT * FROM " & A_Dtb)
                    ' Mapped schema loading adds columns, keys and constraints without rows. When
                    ' the ObjectIdField column exists, every new row then gets a fresh Guid in
                    ' that column.
                    A_Dta.DataAdapter.FillSchema(A_dtDoc, SchemaType.Mapped)
                    'Se pone autogenerado para los identificadores de fila tipo Uniqueidentifier
                    If Not A_dtDoc Is Nothing AndAlso A_dtDoc.Columns.Contains(DB_CONFIG.ObjectIdField) Then AddHandler A_dtDoc.TableNewRow, Sub(o, e) e.Row(DB_CONFIG.ObjectIdField) = Guid.NewGuid()
                End If
            Catch ex As Exception
                ' The original exception is not kept as the inner exception, so its stack trace is
                ' lost.
                Dim msg As String = "Se produjo un error al intentar obtener el esquema de los datos.  " & ex.Message
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try
        End Sub

        Private Sub LoadDocument(ByVal itm As Integer)
            Try
                ' When the table name is blank, nothing is loaded and no error is raised.
                If Not A_Dtb Is Nothing AndAlso A_Dtb.Trim <> String.Empty AndAlso Not A_dtDoc Is Nothing Then

                    'Primero se quitan las filas de la tabla
                    A_Dta.DataAdapter.SelectCommand.CommandText = String.Format("SELECT * FROM {0} WHERE NumEncDoc={1}{2}", A_Dtb, itm, IIf(A_PredeterminedFilter.Trim() <> String.Empty, " AND " & A_PredeterminedFilter, String.Empty))
                    'Buscamos por NumEncDoc
                    A_dtDoc.Clear()
                    ' Clear runs first so rows from a previous document do not remain. For
                    ' example, Num_Doc = 5 with the filter "Activo=1" queries SELECT * FROM T
                    ' WHERE NumEncDoc=5 AND Activo=1.
                    A_Dta.DataAdapter.Fill(A_dtDoc)
                    ' Marks the fetched rows as Unchanged so the next Update does not send them
                    ' back as inserts.
                    A_dtDoc.AcceptChanges()
                End If

            Catch ex As Exception
                Dim msg As String = "Se produjo un error en la carga del documento: " & ex.Message
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try
        End Sub

        '''<summary>
        '''Actualiza los Datos en la BD
        '''</summary>
        Public Function Update(ByVal isHeader As Boolean) As Integer
            ' Nothing else assigns the result, so every call that does not throw returns 0.
            Update = 0
            Try
                ' A table with no columns or no rows sends nothing to the database.
                If Not A_dtDoc Is Nothing AndAlso A_dtDoc.Columns.Count > 0 AndAlso A_dtDoc.Rows.Count > 0 Then
                    ' Only a header update triggers the rewrite, and only the first such call
                    ' does.
                    If isHeader AndAlso Not A_SchOnly Then
                        'Actualizamos el setentencia de insert
                        ModifyInsertCommand()
                        A_SchOnly = True
                    End If

                    ' Sends the inserts, updates and deletes for each row's RowState, using the
                    ' commands the adapter holds at that point.
                    A_Dta.DataAdapter.Update(A_dtDoc)

                End If

            Catch ex As Exception
                Dim msg As String = "Se produjo un error en la operacion Update: " & ex.Message
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try
        End Function

        ''' <summary>
        ''' No value is ever assigned to the result, so the function returns 0.
        ''' </summary>
        Public Function ModifyInsertCommand() As Integer
            Dim iDisc As String = String.Empty
            Dim iVal As String = String.Empty
            Try
                If Not A_dtDoc Is Nothing AndAlso A_dtDoc.Columns.Count > 0 AndAlso A_dtDoc.Rows.Count > 0 Then
                    For Each _p As SqlParameter In A_Dta.DataAdapter.InsertCommand.Parameters
                        ' The upper-cased column name must equal the configured name exactly. If
                        ' several parameters match, the last one wins.
                        If _p.SourceColumn.Trim.ToUpper = DB_CONFIG.TableIdField Then
                            iDisc = _p.ParameterName
                        ElseIf _p.SourceColumn.Trim.ToUpper = DB_CONFIG.ObjectIdField Then
                            iVal = _p.ParameterName
                        End If
                    Next
                    ' If either parameter is missing, the adapter keeps its existing insert
                    ' command.
                    If iDisc.Trim() <> String.Empty AndAlso iVal.Trim() <> String.Empty Then
                        'Se modifica el comando
                        Dim idCmd As SqlCommand = A_Dta.DataAdapter.InsertCommand

                        ' Builds a batch from the insert text. It turns row counts on, declares a
                        ' variable named after the table-id parameter and selects the object-id
                        ' parameter name as text. Then it runs the original insert and finally
                        ' selects the object-id parameter's value.
                        Dim sqlQ As String = "SET NOCOUNT OFF;" & vbCr & vbLf & "declare @" & iDisc & " varchar(100);" & vbCr & vbLf & "select '" & iVal & "';" & vbCr & vbLf & A_Dta.DataAdapter.InsertCommand.CommandText & vbCr & vbLf & "select " & iVal & ";"

                        Dim _iCmd As New SqlCommand
                        _iCmd.CommandText = sqlQ
                        _iCmd.CommandTimeout = idCmd.CommandTimeout
                        _iCmd.CommandType = idCmd.CommandType
                        _iCmd.Connection = idCmd.Connection
                        If idCmd.Parameters.Count > 0 Then
                            For Each prm As SqlParameter In idCmd.Parameters
                                Select Case prm.SourceColumn.Trim.ToUpper
                                    Case DB_CONFIG.TableIdField
                                        ' The table-id parameter is made InputOutput so its value
                                        ' can flow back into the row after the insert.
                                        Dim prm2 As New SqlParameter(prm.ParameterName, prm.SqlDbType, prm.Size, prm.SourceColumn)
                                        prm2.Direction = ParameterDirection.InputOutput
                                        _iCmd.Parameters.Add(prm2)
                                    Case Else
                                        ' Other parameters are copied with only their name, type,
                                        ' size and source column, so any other settings take their
                                        ' defaults.
                                        _iCmd.Parameters.Add(New SqlParameter(prm.ParameterName, prm.SqlDbType, prm.Size, prm.SourceColumn))
                                End Select

                            Next
                        End If

                        ' Every later Update on this instance inserts through this new command.
                        A_Dta.DataAdapter.InsertCommand = _iCmd
                        idCmd = Nothing
                    End If

                End If

            Catch ex As Exception
                Dim msg As String = "Se produjo un error al modificar el insert command: " & ex.Message
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try
        End Function

        Public Function GetCve_Enc() As Integer
            Try
                ' Returns 0 when there are no rows, the column is missing or its first-row value
                ' is null. Otherwise the row's ObjectIdField value is matched against that column, with
                ' single quotes doubled.
                If Not A_dtDoc Is Nothing AndAlso A_dtDoc.Columns.Contains(DB_CONFIG.TableIdField) AndAlso A_dtDoc.Rows.Count > 0 AndAlso Not IsDBNull(A_dtDoc.Rows(0)(DB_CONFIG.TableIdField)) Then
                    ' Only the first row is consulted, and the single CveTab value is read from
                    ' the table itself.
                    Return CInt(SqlHelper.ExecuteScalar(String.Format("SELECT top 1 CveTab FROM {0} WHERE " & DB_CONFIG.ObjectIdField & "='{1}'", A_Dtb, A_dtDoc.Rows(0)(DB_CONFIG.ObjectIdField).ToString().Replace("'", "''")), A_ConnString))
                End If
            Catch ex As Exception
                ' Every failure, including a CveTab value that CInt cannot convert, surfaces as
                ' this exception.
                Dim msg As String = String.Format("Error al obtener la Cve del Directorio Personal. {0}", ex.Message)
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try

        End Function

#End Region

    End Class

End Namespace
