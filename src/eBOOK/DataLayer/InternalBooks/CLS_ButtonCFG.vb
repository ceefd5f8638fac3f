Namespace eBOOK.DataLayer.InternalBooks

    ''' <summary>
    ''' Columns, SQL and messages of CLS_Button (imported there as CFG), and the system database it uses.
    ''' </summary>
    Public NotInheritable Class CLS_ButtonCFG

        ''' <summary>
        ''' Read on each access and never cached, so it always returns what the global configuration
        ''' holds at that moment.
        ''' </summary>
        Public Shared ReadOnly Property SystemConnectionString As String
            Get
                Return LORVAVEX.PROCNASA.[GLOBAL].CONFIG.SystemConnectionString
            End Get
        End Property

        ''' <summary>
        ''' Column names of a button row. The SQL below writes Id and Seccion, ConfiguracionId and
        ''' Prompt literally, so a rename here does not reach that SQL text.
        ''' </summary>
        Public Const CONFIG_PROGRAMA As String = "Programa"
        Public Const CONFIG_SECCION As String = "Seccion"
        Public Const CONFIG_PROMPT As String = "Prompt"
        Public Const CONFIG_EXE_FULL_PATH As String = "ExeFullPath"
        Public Const CONFIG_EXE_PARAMETERS As String = "ExeParameters"
        Public Const CONFIG_STORE_PROCEDURE As String = "StoreProcedure"
        Public Const CONFIG_ICON_PATH As String = "IconPath"
        Public Const CONFIG_OPTION_ID As String = "OptionId"
        Public Const CONFIG_CONFIGURACION_ID As String = "ConfiguracionId"
        ''' <summary>
        ''' The member is spelled Paramters, but its value is the column MinetraParameters.
        ''' </summary>
        Public Const CONFIG_MINETRA_PARAMTERS As String = "MinetraParameters"
        Public Const CONFIG_UPDATE_AFTER_EXE As String = "UpdateAfterExe"
        Public Const CONFIG_ENABLED As String = "Enabled"
        Public Const CONFIG_GROUP_KEY As String = "GroupKey"

        ''' <summary>
        ''' AND_ joins conditions made from CONSULTA_CAMPO_ (numbers, unquoted),
        ''' CONSULTA_CAMPO_STRING_ (text, inside single quotes) and ACTIVOS, which keeps rows whose
        ''' column is above zero. For example, Enabled with ACTIVOS gives "Enabled &gt; 0", and
        ''' OptionId with CONSULTA_CAMPO_ and 7 gives "OptionId = 7".
        ''' </summary>
        Public Const AND_ As String = " AND "
        Public Const CONSULTA_CAMPO_ As String = "{0} = {1}"
        Public Const CONSULTA_CAMPO_STRING_ As String = "{0} = '{1}'"
        Public Const ACTIVOS As String = "{0} > 0"
        ''' <summary>
        ''' In each of these, {0} is the book's table. For example, SQL_CONSULTA_PROCESOS with table
        ''' T, condition "Enabled &gt; 0" and Orden gives SELECT * FROM T WHERE Enabled &gt; 0 ORDER
        ''' BY Orden.
        ''' </summary>
        Public Const SQL_CONSULTA_PROCESO As String = "SELECT * FROM {0} WHERE {1} = {2}"
        Public Const SQL_CONSULTA_PROCESOS As String = "SELECT * FROM {0} WHERE {1} ORDER BY {2}"
        Public Const SQL_BORRAR_PROCESO As String = "DELETE FROM {0} WHERE Id = {1}"
        ''' <summary>
        ''' MIN returns the lowest Id when several rows share the code. With no match it returns
        ''' NULL, unlike the ISNULL form below, which returns 0.
        ''' </summary>
        Public Const SQL_CONSULTA_ID_PROCESO As String = "SELECT MIN(Id) FROM {0} WHERE Codigo = '{1}'"
        ''' <summary>{1} configuration, {2} section, {3} the button's own id, {4} prompt: another button with that place, or 0.</summary>
        Public Const SQL_CONSULTA_ID_PROCESO_ As String = "SELECT ISNULL(MAX(Id), 0) FROM {0} WHERE ConfiguracionId = {1} AND Seccion = '{2}' AND Id <> {3} AND Prompt = '{4}'"

        ''' <summary>
        ''' ERROR_HEADER_NOT_FOUND takes the book name as {0}. The other messages that have {0} put
        ''' the detail after their colon.
        ''' </summary>
        Public Const ERROR_SIN_RESULTADOS As String = "No hay datos del proceso."
        Public Const ERROR_HEADER_NOT_FOUND As String = "No se encontró la tabla del libro {0}."
        Public Const ERROR_CONSULTAR_PROCESO As String = "Error al consultar el proceso: {0}"
        Public Const ERROR_CONSULTAR_PROCESOS As String = "Error al consultar los procesos: {0}"
        Public Const ERROR_OBTENER_ID_ As String = "Error al obtener el identificador del proceso: {0}"
        Public Const ERROR_CONSULTAR_ID As String = "Error al consultar el identificador del proceso: {0}"

    End Class

End Namespace
