Namespace Common.DataLayer.DataAccess.SQL
''' <summary>
''' Mensajes de error de las clases de acceso a SQL.
''' </summary>
Public Class SQLErrorMessages
    ''' <summary>
    ''' InvalidQuery and InvalidGetLastKey take no argument and have no separator for appended
    ''' detail.
    ''' </summary>
    Public Const InvalidQuery As String = "Consulta o cadena de conexión no válida"
    ''' <summary>
    ''' ErrorSearchingData and TableExists end in ": " so that detail can be appended. The others
    ''' take their detail through String.Format placeholders.
    ''' </summary>
    Public Const ErrorSearchingData As String = "Error al buscar los datos: "
    Public Const ErrorSearchingStoredProcedureData As String = "Error al buscar los datos del procedimiento almacenado: {0}"
    ''' <summary>
    ''' This message takes two arguments: {0} is the query and {1} is the detail. Formatting it with
    ''' only one argument throws a FormatException.
    ''' </summary>
    Public Const ScalarQueryError As String = "Error al ejecutar la consulta escalar {0}: {1}"
    Public Const NonQueryError As String = "Error al ejecutar la instrucción: {0}"
    Public Const TableExists As String = "Error al verificar si existe la tabla: "
    Public Const InvalidGetLastKey As String = "Tabla, campo o cadena de conexión no válidos"
    Public Const GetLastKey As String = "Error al obtener la última clave asignada: {0}"
    Public Const BackupDB As String = "Error al respaldar la base de datos: {0}"
    Public Const BackupInfo As String = "Error al leer la información del respaldo: {0}"
    Public Const RestoreDB As String = "Error al restaurar la base de datos: {0}"
    Public Const Version As String = "Error al obtener la versión del servidor: {0}"
End Class
End Namespace
