Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.PROCNASA.[GLOBAL]
Imports System.Data.SqlClient

Namespace eBOOK.DataLayer
    ''' <summary>Clase para administrar la estructura relacional de los campos por documento.</summary>
    ''' <remarks>Es la que controla la relación 1 a 1 y 1 a n </remarks>
    Public Class CLS_IDRELACIONAL
        ''' <summary>
        ''' Inicializa una instancia de la clase <see cref="CLS_IDRELACIONAL"/>
        ''' </summary>
        ''' <remarks>Agrega una nueva instancia</remarks>
        Public Sub New()
        End Sub


        ''' <summary>
        ''' Inicializa una instancia de la clase <see cref="CLS_IDRELACIONAL"/>
        ''' </summary>
        ''' <remarks>Carga en la instancia de relaciones el ID</remarks>
        Public Sub New(Id As Integer)
            CARGAR_(Id)
        End Sub

#Region "Propiedades"
        ''' <summary>Propiedad que indica el ID de la relación</summary>
        Public Property Id As Integer

        ''' <summary>Propiedad que indica el nombre de la tabla</summary>
        Public Property Tab_Ayuda As String = String.Empty

        ''' <summary>Propiedad que indica el nombre del campo clave de la tabla</summary>
        Public Property Campo_Ayuda As String = String.Empty

        ''' <summary>Propiedad que indica el numero del encabezado o del detalle al cual pertenece</summary>
        Public Property Enc_DetAyuda As Integer

        ''' <summary>Propiedad que indica que tipo de ayuda es 
        ''' 0 = Única: Cuando sólo se puede relacionar un solo documento
        ''' 1 = Múltiple: Cuando se puede relacionar uno o más documentos del mismo origen.
        ''' </summary>
        Public Property Tipo_Ayuda As ModEnums.HelpType

        ''' <summary>Propiedad numérica para saber a que documento en específico pertenece esa llave dentro del bloqueador</summary>
        Public Property Cve_Bloq As Integer

        ''' <summary>Propiedad que indica el nombre de la tabla bloqueadora</summary>
        Public Property Tab_Bloq As String = String.Empty

        ''' <summary>Propiedad que indica el "Numero" de documento que se va a integrar en el bloqueador (puede sobrepasar 255)</summary>
        Public Property Num_Doc As Integer

        ''' <summary>Tipo Doc que se va a integrar en el bloqueador (Es tipo caracter (si por ejemplo en el detalle, es un documento 
        ''' que esta en el detalle))</summary>
        Public Property TipoSec As String

        ''' <summary>Propiedad que indica el numero secuencial del documento Encabezado/Detalle de donde se obtiene la referencia para ingresar
        ''' ó validar si se integra o no el documento en la tabla Det que pertenece a la tabla del Bloqueador.</summary>
        Public Property Enc_Det As Integer

        ''' <summary>Propiedad que indica el nombre del campo de la tabla "Tab_Bloq" que se esta relacionando.</summary>
        Public Property Campo As String

        ''' <summary>Propiedad que indica si depende directamente de un ID o por un Campo Relacionado al ID</summary>
        ''' <remarks>Ejemplo que depende directamente del ID -1 y si es indirecto integraria el valor del documento de acuerdo 
        ''' a lo que se tenga definido en el archivo de integración</remarks>
        Public Property Dato As Integer
#End Region

#Region "Funciones"
        Private Sub CARGAR_(Nid As Integer)
            Try
                Dim DT As DataTable = SqlHelper.ExecuteDatatable($"SELECT * FROM Tb_IDRELACIONAL WHERE nid = '{Nid}'", CONFIG.SystemConnectionString)
                If DT IsNot Nothing Then
                    If DT.Rows.Count > 0 Then
                        Dim R As DataRow = DT.Rows(0)
                        If Not IsDBNull(R("NID")) Then Id = CInt(R("NID"))
                        Tab_Ayuda = R("TAB_Ayuda").ToString.Trim()
                        Campo_Ayuda = R("Cpo_Ayuda").ToString.Trim()
                        If Not IsDBNull(R("Enc_DetAyuda")) Then Enc_DetAyuda = CInt(R("Enc_DetAyuda"))
                        If Not IsDBNull(R("Tipo_Ayuda")) AndAlso R("Tipo_Ayuda").ToString.Trim.ToUpper = "M" Then
                            Tipo_Ayuda = ModEnums.HelpType.Multiple
                        Else
                            Tipo_Ayuda = ModEnums.HelpType.Unique
                        End If
                        If Not IsDBNull(R("Cve_Bloq")) Then Cve_Bloq = CInt(R("Cve_Bloq"))
                        Tab_Bloq = R("Tab_Bloq").ToString.Trim
                        If Not IsDBNull(R("Num_Doc")) Then Num_Doc = CInt(R("Num_Doc"))
                        TipoSec = R("TipoSec").ToString.Trim
                        If Not IsDBNull(R("Enc_Det")) Then Enc_Det = CInt(R("Enc_Det"))
                        Campo = R("Campo").ToString.Trim
                        If Not IsDBNull(R("DATO")) Then Dato = CInt(R("DATO"))
                    End If
                End If
            Catch ex As Exception
                Console.WriteLine("Error al ejecutar la consulta >>>" & ex.Message)
                Throw ex
            End Try
        End Sub


        ''' <summary>Metodo que inserta un dato</summary>
        Public Shared Sub GUARDAR_(CVE_BLOQ As Integer, NUM_DOC As Integer)
            Dim CONEXION As SqlConnection = Nothing
            Dim COMANDO As SqlCommand = Nothing
            Try
                CONEXION = New SqlClient.SqlConnection(CONFIG.SystemConnectionString)
                CONEXION.Open()
                COMANDO = New SqlCommand
                COMANDO.Connection = CONEXION
                Dim cnt As Integer = COMANDO.Connection.ConnectionTimeout 'Cantidad del tiempo de espara 
                COMANDO.CommandTimeout = 99
                COMANDO.CommandText = "INSERTAR_IDBLOQUEADOR"
                COMANDO.CommandType = CommandType.StoredProcedure
                COMANDO.Parameters.AddWithValue("@CVE_BLOQ", CVE_BLOQ)
                COMANDO.Parameters.AddWithValue("@NUM_DOC", NUM_DOC)
                COMANDO.ExecuteNonQuery()
            Catch ex As Exception
                Console.WriteLine("Error al ejecutar la consulta >>>" & ex.Message)
                Throw ex
            Finally
                If CONEXION IsNot Nothing Then CONEXION.Close()
                If COMANDO IsNot Nothing Then COMANDO.Dispose()
                If CONEXION IsNot Nothing Then CONEXION.Dispose()
            End Try
        End Sub

        ''' <summary>Metodo que actualiza un dato en el bloqueador</summary>
        Public Shared Sub ACTUALIZAR_(CVE_BLOQ As Integer, NUM_DOC As Integer, CVE_ENC As Integer)
            Dim CONEXION As SqlConnection = Nothing
            Dim COMANDO As SqlCommand = Nothing
            Try
                CONEXION = New SqlClient.SqlConnection(CONFIG.SystemConnectionString)
                CONEXION.Open()
                COMANDO = New SqlCommand
                COMANDO.Connection = CONEXION
                Dim cnt As Integer = COMANDO.Connection.ConnectionTimeout 'Cantidad del tiempo de espara 
                COMANDO.CommandTimeout = 99
                COMANDO.CommandText = "ACTUALIZA_IDBLOQUEADOR"
                COMANDO.CommandType = CommandType.StoredProcedure
                COMANDO.Parameters.AddWithValue("@Num_Bloq", CVE_BLOQ)
                COMANDO.Parameters.AddWithValue("@NUM_DOC", NUM_DOC)
                COMANDO.Parameters.AddWithValue("@Cve_Enc", CVE_ENC)
                COMANDO.ExecuteNonQuery()
            Catch ex As Exception
                Console.WriteLine("Error al ejecutar la consulta >>>" & ex.Message)
                Throw ex
            Finally
                If CONEXION IsNot Nothing Then CONEXION.Close()
                If COMANDO IsNot Nothing Then COMANDO.Dispose()
                If CONEXION IsNot Nothing Then CONEXION.Dispose()
            End Try
        End Sub
        ''' <summary>Métodpo que recupera los datos almacenddos en la clase <see cref="CLS_IDRELACIONAL"/></summary>
        Public Shared Function FindBy(IdRelacional As CLS_IDRELACIONAL) As List(Of CLS_IDRELACIONAL)
            Dim SQL As String = String.Empty
            Dim IdRelacionalTemp As CLS_IDRELACIONAL
            Try
                If IdRelacional IsNot Nothing Then
                    IdRelacionalTemp = New CLS_IDRELACIONAL()
                    Dim Rel As CLS_IDRELACIONAL = IdRelacional
                    If Not If(Rel.Campo, String.Empty).Trim.ToUpper = If(IdRelacionalTemp.Campo, String.Empty).Trim.ToUpper Then
                        If SQL.Trim = String.Empty Then
                            SQL += $" WHERE CAMPO = '{Rel.Campo.Replace("'", "''")}'"
                        Else
                            SQL += $" AND CAMPO = '{Rel.Campo.Replace("'", "''")}'"
                        End If
                    End If
                    If Not Rel.Campo_Ayuda.Trim.ToUpper = IdRelacionalTemp.Campo_Ayuda.Trim.ToUpper Then
                        If SQL.Trim = String.Empty Then
                            SQL += $" WHERE CPO_AYUDA = '{Rel.Campo_Ayuda.Replace("'", "''")}'"
                        Else
                            SQL += $" AND CPO_AYUDA = '{Rel.Campo_Ayuda.Replace("'", "''")}'"
                        End If
                    End If
                    If Not Rel.Cve_Bloq = IdRelacionalTemp.Cve_Bloq Then
                        If SQL.Trim = String.Empty Then
                            SQL += $" WHERE CVE_BLOQ = " & Rel.Cve_Bloq
                        Else
                            SQL += $" AND CVE_BLOQ = " & Rel.Cve_Bloq
                        End If
                    End If
                    If Not Rel.Dato = IdRelacionalTemp.Dato Then
                        If SQL.Trim = String.Empty Then
                            SQL += $" WHERE DATO = " & Rel.Dato
                        Else
                            SQL += $" AND DATO = " & Rel.Dato
                        End If
                    End If
                    If Not Rel.Enc_Det = IdRelacionalTemp.Enc_Det Then
                        If SQL.Trim = String.Empty Then
                            SQL += $" WHERE ENC_DET = " & Rel.Enc_Det
                        Else
                            SQL += $" AND ENC_DET = " & Rel.Enc_Det
                        End If
                    End If
                    If Not Rel.Enc_DetAyuda = IdRelacionalTemp.Enc_DetAyuda Then
                        If SQL.Trim = String.Empty Then
                            SQL += $" WHERE ENC_DETAYUDA = " & Rel.Enc_DetAyuda
                        Else
                            SQL += $" AND ENC_DETAYUDA = " & Rel.Enc_DetAyuda
                        End If
                    End If
                    If Not Rel.Id = IdRelacionalTemp.Id Then
                        If SQL.Trim = String.Empty Then
                            SQL += $" WHERE NID = " & Rel.Id
                        Else
                            SQL += $" AND NID = " & Rel.Id
                        End If
                    End If
                    If Not Rel.Num_Doc = IdRelacionalTemp.Num_Doc Then
                        If SQL.Trim = String.Empty Then
                            SQL += $" WHERE NUM_DOC = " & Rel.Num_Doc
                        Else
                            SQL += $" AND NUM_DOC = " & Rel.Num_Doc
                        End If
                    End If
                    If Not Rel.Tab_Ayuda.Trim.ToUpper = IdRelacionalTemp.Tab_Ayuda.Trim.ToUpper Then
                        If SQL.Trim = String.Empty Then
                            SQL += $" WHERE TAB_AYUDA = '{Rel.Tab_Ayuda.Replace("'", "''")}'"
                        Else
                            SQL += $" AND TAB_AYUDA = '{Rel.Tab_Ayuda.Replace("'", "''")}'"
                        End If
                    End If
                    If Not Rel.Tab_Bloq.Trim.ToUpper = IdRelacionalTemp.Tab_Bloq.Trim.ToUpper Then
                        If SQL.Trim = String.Empty Then
                            SQL += $" WHERE TAB_BLOQ = '{Rel.Tab_Bloq.Replace("'", "''")}'"
                        Else
                            SQL += $" AND TAB_BLOQ = '{Rel.Tab_Bloq.Replace("'", "''")}'"
                        End If
                    End If
                    If Not Rel.Tipo_Ayuda = IdRelacionalTemp.Tipo_Ayuda Then
                        If SQL.Trim = String.Empty Then
                            SQL &= " WHERE TIPO_AYUDA = '" & IIf(Rel.Tipo_Ayuda = ModEnums.HelpType.Multiple, "M", "U") & "'"
                        Else
                            SQL &= " AND TIPO_AYUDA = '" & IIf(Rel.Tipo_Ayuda = ModEnums.HelpType.Multiple, "M", "U") & "'"
                        End If
                    End If
                    If Not Rel.TipoSec = IdRelacionalTemp.TipoSec Then
                        If SQL.Trim = String.Empty Then
                            SQL += $" WHERE TIPOSEC = '{Rel.TipoSec.Replace("'", "''")}'"
                        Else
                            SQL += $" AND TIPOSEC = '{Rel.TipoSec.Replace("'", "''")}'"
                        End If
                    End If
                    SQL = IIf(SQL.Trim = String.Empty, "", " " & SQL & " ")
                    Dim DT As DataTable = SqlHelper.ExecuteDatatable("SELECT * FROM Tb_IDRELACIONAL" & SQL, CONFIG.SystemConnectionString)
                    If DT IsNot Nothing Then
                        If DT.Rows.Count > 0 Then
                            Dim IdListaRelacional As List(Of CLS_IDRELACIONAL) = New List(Of CLS_IDRELACIONAL)
                            For Each R As DataRow In DT.Rows
                                If Not IsDBNull(R("NID")) Then IdListaRelacional.Add(New CLS_IDRELACIONAL(CInt(R("NID"))))
                            Next
                            Return IdListaRelacional
                        End If
                    End If
                    Rel = Nothing
                Else
                    Throw New Exception("No se envió el valor de la Configuración de ID Relacional a Buscar.")
                End If
            Catch ex As Exception
                Console.WriteLine("Error al ejecutar la consulta >>>" & ex.Message)
                Throw ex
            End Try
        End Function

        ''' <summary>Funcion que indica que si el documento con el numero de secuencia "Enc_Det" de la bitacora:
        ''' se encuentra o no en la tabla Det que esta en la tabla bloqueadora</summary>
        Public Shared Function DocumentisUsedinHelp(HeaderTablename As String, Enc_Det As Integer) As Boolean
            Try
                If HeaderTablename IsNot Nothing AndAlso HeaderTablename.Trim <> String.Empty AndAlso Enc_Det > 0 Then
                    Dim mNumDoc As Integer
                    mNumDoc = CInt(SqlHelper.ExecuteScalar($"SELECT COUNT(DISTINCT ENC_DET) FROM {HeaderTablename}_Det WHERE ENC_DET = " & Enc_Det & " ", CONFIG.SystemConnectionString))
                    If mNumDoc = 1 Then
                        Return True
                    End If
                Else
                    Throw New Exception("No se ha configurado el ID Relacional")
                End If
            Catch ex As Exception
                Console.WriteLine("Error al ejecutar la consulta >>>" & ex.Message)
                Throw ex
            End Try
        End Function

#End Region


    End Class
End Namespace
