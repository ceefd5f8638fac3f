Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.PROCNASA.[GLOBAL]
Imports System.Text
Namespace eBOOK.DataLayer
    ''' <summary>Clase Integrator, que es utilizada para llamar funciones dentro de la documentación que fueron creadas en 
    ''' LlamadorFunciones.xml, es decir funciones que son utilizadas para parametrización de libros</summary>
    Public Class CLS_INTEGRATOR

        ''' <summary>Initializes a new instance of the <see cref="CLS_INTEGRATOR"/> class.</summary>
        Public Sub New()
            If CONFIG IsNot Nothing AndAlso Not String.IsNullOrEmpty(CONFIG.SystemConnectionString) Then
                ConnectionString = CONFIG.SystemConnectionString.ToString()
            End If
        End Sub


        Public Property ConnectionString As String

        ''' <summary>
        ''' Arma una instrucción SQL dinámica con los argumentos que recibe y retorna
        ''' el Id del documento si la búsqueda es exitosa.
        ''' </summary>
        ''' <param name="BookName">Nombre del libro relacional / foliador.</param>
        ''' <param name="Filter">Filtro Válido configurado por la transacción en curso.</param>
        ''' <returns>Valor entero mayor a cero indicando el Id del docto.</returns>
        ''' <exception cref="System.Exception"></exception>
        Public Function GetDocumentId(BookName As String, Filter As String) As Integer
            Try
                Dim DocId As Integer = 0
                Dim masterLogic As New CLS_MAESTRA() With {
                    .ConnectionString = ConnectionString
                }
                ' Obtener nombre de la tabla de cabecera del libro
                Dim tbName As String = masterLogic.GetHeaderTableName(BookName)

                ' Validar datos generados
                If String.IsNullOrWhiteSpace(tbName) Then
                    Throw New Exception(String.Format("No fue Posible obtener el Nombre de Tabla, para Libro: {0}.", BookName))
                End If

                ' Validar que exista filtro
                If Not String.IsNullOrWhiteSpace(Filter) Then
                    Dim sql As New StringBuilder()
                    sql.AppendFormat("select nid from {0} where {1}", tbName, Filter)
                    Dim br As Object = SqlHelper.ExecuteScalar(sql.ToString(), ConnectionString)

                    If br IsNot Nothing AndAlso Not IsDBNull(br) Then
                        DocId = CInt(br)
                    End If
                End If
                Return DocId
            Catch ex As Exception
                Throw New Exception(String.Format("Error durante ejecución: {0}.", ex.Message))
            End Try
        End Function

        ''' <summary>
        ''' Guarda el valor de campos Relacionales / Foliadores tomando como base un DataTable.
        ''' Hace suposiciones sobre los nombres de columna que brinda el componente SpreadSheetXML.
        ''' </summary>
        ''' <param name="BookName">Nombre de libro destino.</param>
        ''' <param name="dt">Arreglo de Información de Formato libre</param>
        Public Sub SaveRelationalFieldValue(BookName As String, dt As DataTable)
            Try
                If dt Is Nothing OrElse dt.Rows.Count <= 0 Then Return
                Dim masterLogic As New CLS_MAESTRA() With {
                    .ConnectionString = ConnectionString
                }
                ' Obtener nombre de la tabla de cabecera del libro
                Dim tbname As String = masterLogic.GetHeaderTableName(BookName)

                ' Validar datos generados
                If String.IsNullOrWhiteSpace(tbname) Then Return

                Dim sql As New StringBuilder()
                sql.AppendFormat("INSERT INTO [{0}] (", tbname) ' Tabla
                Dim sql_Into As New StringBuilder(String.Empty)
                sql_Into.AppendLine()

                Dim sql_Select As New StringBuilder("SELECT ")
                sql_Select.AppendLine()
                ' Build Secuences
                Dim IsFirst As Boolean = True
                For Each r As DataRow In dt.Rows
                    If Not IsFirst Then
                        sql_Into.Append(",")
                        sql_Select.Append(",")
                    End If
                    sql_Into.AppendFormat("[{0}]", r("Field").ToString().Trim(), r("Type").ToString().Trim())
                    sql_Select.AppendFormat("'{1}'", r("Field").ToString().Trim(), r("Value").ToString().Trim().Replace("'", "''"))
                    IsFirst = False
                Next
                sql.AppendFormat("{0}) {1}", sql_Into.ToString(), sql_Select.ToString())
                SqlHelper.ExecuteNonQuery(sql.ToString(), ConnectionString)
            Catch ex As Exception
                Throw New Exception(String.Format("Error Insvertig Relational Values: {0}", ex.Message))
            End Try
        End Sub

    End Class
End Namespace
