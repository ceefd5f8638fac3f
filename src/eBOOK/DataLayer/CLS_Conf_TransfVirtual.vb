' Maps one row of the Conf_TransfVirtual table to an object and back, holding connection settings
' (server, user, database, schema, table, key column, stored procedure, file and worksheet,
' protocol, port, provider) in private fields exposed through properties. Reads go through the
' two-argument LoadProperties, reached from the Id-based constructor or from getObjectFromBookId.
' Writes build INSERT or UPDATE text from the fields and run it through SqlHelper against
' CONFIG.SystemConnectionString. The Oracle-named methods and getConf_VirtualFromProcedure work
' from their arguments instead of the fields. findBy builds a filter from whichever properties
' differ from a fresh instance and reloads each match by Id_.
Imports System.Data.SqlClient
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.PROCNASA.GLOBAL
Imports LORVAVEX.PROCNASA
Imports System.Data
Imports System.Text

Namespace eBOOK.DataLayer
Public Class CLS_Conf_TransfVirtual
    ''' <summary>
    ''' Primary key Id_ of the loaded row and the WHERE target of GetUpdateScript, so an instance
    ''' that was never loaded keeps 0 and its update matches Id_ = 0.
    ''' </summary>
    Private m_uId As Integer
    ''' <summary>
    ''' Cve_Bloq value; getObjectFromBookId loads by this column instead of Id_.
    ''' </summary>
    Private m_ucve_bloq As Integer
    ''' <summary>
    ''' These string fields start as String.Empty, the value findBy treats as unset when it compares
    ''' a query object against a fresh instance.
    ''' </summary>
    Private m_userver As String = String.Empty
    Private m_uuser As String = String.Empty
    Private m_upass As String = String.Empty
    Private m_udatabase As String = String.Empty
    Private m_utsch As String = String.Empty
    Private m_utable As String = String.Empty
    Private m_ukey As String = String.Empty
    Private m_utabequiv As String = String.Empty
    Private m_ustoredprocedure As String = String.Empty
    Private m_uavanceact As Integer
    Private m_useFile As Integer
    ''' <summary>
    ''' From here the string fields start as Nothing; VB string comparison treats Nothing as equal
    ''' to an empty string, so findBy still sees an empty Protocolo or Service_Name as unset.
    ''' </summary>
    Private m_fileName As String
    Private m_worksheet As String
    ''' <summary>
    ''' Filled by LoadProperties from the Key_Col column; none of the SQL built in this class writes
    ''' it back.
    ''' </summary>
    Private m_colNames() As String
    Private m_protocolo As String
    Private m_puerto As Integer
    Private m_service_name As String
    ''' <summary>
    ''' Provider kept as a plain integer in the ProveedorBD column; a null column loads as 0.
    ''' </summary>
    Private m_ProveedorBD As Integer
    ''' <summary>
    ''' Enum-typed provider, SQLSERVER unless set; no SQL in this class reads or writes it, so it
    ''' exists only in memory.
    ''' </summary>
    Private m_ProveedorBDVirtual As ProveedorBDV = ProveedorBDV.SQLSERVER

    ''' <summary>
    ''' Values follow declaration order, so SQLSERVER is 0 and ORACLE is 1.
    ''' </summary>
    Enum ProveedorBDV
        SQLSERVER
        ORACLE
    End Enum
    ''' <summary>
    ''' Leaves every field at its default; findBy uses such an instance as its baseline of unset
    ''' values.
    ''' </summary>
    Public Sub New()

    End Sub

    ''' <summary>
    ''' Loads the row whose Id_ equals id; if no row exists or the read fails, the instance keeps
    ''' its defaults and no error reaches the caller.
    ''' </summary>
    Public Sub New(id As Integer)
        MyBase.New()

        LoadProperties(id)
    End Sub

    Public Property UId() As Integer
        Get
            Return m_uId
        End Get
        Set(ByVal value As Integer)
            m_uId = value
        End Set
    End Property
    Public Property UseFile() As Integer
        Get
            Return m_useFile
        End Get
        Set(ByVal value As Integer)
            m_useFile = value
        End Set
    End Property
    Public Property UCve_bloq() As Integer
        Get
            Return m_ucve_bloq
        End Get
        Set(ByVal value As Integer)
            m_ucve_bloq = value
        End Set
    End Property


    Public Property UServidor() As String
        Get
            Return m_userver
        End Get
        Set(ByVal Value As String)
            m_userver = Value
        End Set
    End Property

    Public Property UUsuario() As String
        Get
            Return m_uuser
        End Get
        Set(ByVal Value As String)
            m_uuser = Value
        End Set
    End Property

    Public Property UPassword() As String
        Get
            Return m_upass
        End Get
        Set(ByVal Value As String)
            m_upass = Value
        End Set
    End Property

    Public Property UDatabase() As String
        Get
            Return m_udatabase
        End Get
        Set(ByVal Value As String)
            m_udatabase = Value
        End Set
    End Property

    Public Property UTableSchema() As String
        Get
            Return m_utsch
        End Get
        Set(ByVal Value As String)
            m_utsch = Value
        End Set
    End Property

    Public Property UTable() As String
        Get
            Return m_utable
        End Get
        Set(ByVal Value As String)
            m_utable = Value
        End Set
    End Property

    Public Property UKeyCol() As String
        Get
            Return m_ukey
        End Get
        Set(ByVal Value As String)
            m_ukey = Value
        End Set
    End Property

    Public Property UTabEquiv() As String
        Get
            Return m_utabequiv
        End Get
        Set(ByVal Value As String)
            m_utabequiv = Value
        End Set
    End Property

    Public Property UStoredProcedure() As String
        Get
            Return m_ustoredprocedure
        End Get
        Set(ByVal Value As String)
            m_ustoredprocedure = Value
        End Set
    End Property

    Public Property UAvanceAct() As Integer
        Get
            Return m_uavanceact
        End Get
        Set(ByVal Value As Integer)
            m_uavanceact = Value
        End Set
    End Property

    Public Property FileName() As String
        Get
            Return m_fileName
        End Get
        Set(ByVal value As String)
            m_fileName = value
        End Set
    End Property

    Public Property WorkSheet() As String
        Get
            Return m_worksheet
        End Get
        Set(ByVal value As String)
            m_worksheet = value
        End Set
    End Property

    Public Property KeyColNames() As String()
        Get
            Return m_colNames
        End Get
        Set(ByVal value As String())
            m_colNames = value
        End Set
    End Property

    Public Property Protocolo() As String
        Get
            Return m_protocolo
        End Get
        Set(ByVal value As String)
            m_protocolo = value
        End Set
    End Property

    Public Property Puerto() As Integer
        Get
            Return m_puerto
        End Get
        Set(ByVal value As Integer)
            m_puerto = value
        End Set
    End Property

    Public Property Service_Name() As String
        Get
            Return m_service_name
        End Get
        Set(ByVal value As String)
            m_service_name = value
        End Set
    End Property

    Public Property ProveedorBD() As Integer
        Get
            Return m_ProveedorBD
        End Get
        Set(ByVal value As Integer)
            m_ProveedorBD = value
        End Set
    End Property

    Public Property ProveedorBDVirtual() As ProveedorBDV
        Get
            Return m_ProveedorBDVirtual
        End Get
        Set(ByVal value As ProveedorBDV)
            m_ProveedorBDVirtual = value
        End Set
    End Property

    ''' <summary>
    ''' Builds, but does not run, an INSERT covering every persisted column except Id_. Text values
    ''' go through sqlEscape and are wrapped in single quotes, while cve_Bloq, AvanceAct and UseFile
    ''' are written as bare numbers.
    ''' </summary>
    Public Function GetInsertScript() As String

        Dim strInsert As String = String.Empty

        Try

            Dim StrFields As New StringBuilder("INSERT INTO Conf_TransfVirtual(")
            StrFields.Append("cve_Bloq, ")
            StrFields.Append("Servidor, ")
            StrFields.Append("Usuario, ")
            StrFields.Append("Pass, ")
            StrFields.Append("[DataBase], ")
            StrFields.Append("Tbl_Schema, ")
            StrFields.Append("Tbl, ")
            StrFields.Append("Key_Col, ")
            StrFields.Append("Tbl_Equiv, ")
            StrFields.Append("Stor_Proc, ")
            StrFields.Append("AvanceAct, ")
            StrFields.Append("UseFile, ")
            StrFields.Append("FileName, ")
            StrFields.Append("WorkSheet, ")
            StrFields.Append("Service_Name, ")
            StrFields.Append("Protocolo, ")
            StrFields.Append("Puerto, ")
            StrFields.Append("ProveedorBD")
            StrFields.Append(") VALUES(")

            ' An appended Integer becomes its decimal text, e.g. m_ucve_bloq = 12 gives VALUES(12,
            ' '...
            StrFields.Append(m_ucve_bloq)
            StrFields.Append(", '")
            StrFields.Append(sqlEscape(m_userver))
            StrFields.Append("','")
            StrFields.Append(sqlEscape(m_uuser))
            StrFields.Append("','")
            StrFields.Append(sqlEscape(m_upass))
            StrFields.Append("','")
            StrFields.Append(sqlEscape(m_udatabase))
            StrFields.Append("','")
            StrFields.Append(sqlEscape(m_utsch))
            StrFields.Append("','")
            StrFields.Append(sqlEscape(m_utable))
            StrFields.Append("','")
            StrFields.Append(sqlEscape(m_ukey))
            StrFields.Append("','")
            StrFields.Append(sqlEscape(m_utabequiv))
            StrFields.Append("','")
            StrFields.Append(sqlEscape(m_ustoredprocedure))
            StrFields.Append("',")
            StrFields.Append(m_uavanceact)
            StrFields.Append(",")
            StrFields.Append(m_useFile)
            StrFields.Append(", '")
            StrFields.Append(sqlEscape(m_fileName))
            StrFields.Append("','")
            StrFields.Append(sqlEscape(m_worksheet))
            StrFields.Append("','")
            StrFields.Append(sqlEscape(m_service_name))
            StrFields.Append("','")
            StrFields.Append(sqlEscape(m_protocolo))
            StrFields.Append("',")
            ' Puerto and ProveedorBD pass through sqlEscape but get no quotes, so their text must
            ' read as a number in the statement.
            StrFields.Append(sqlEscape(m_puerto))
            StrFields.Append(",")
            StrFields.Append(sqlEscape(m_ProveedorBD))
            StrFields.Append(")"c)


            strInsert = StrFields.ToString()


        Catch ex As Exception
            Dim errormsg As String = "Error al formar el Query para insertar un registro a la tabla Conf_TransfVirtual. Error: " + ex.Message
            Console.WriteLine(errormsg)
            Throw New Exception(errormsg)
        End Try

        Return strInsert
    End Function

    ''' <summary>
    ''' Runs GetInsertScript through ExecuteScalar and returns whatever scalar the helper yields.
    ''' Any exception, including one rethrown by GetInsertScript, is caught here and turned into -1.
    ''' </summary>
    Public Function Insert() As Integer
        Dim IdNew As Integer
        Try
            Dim Query As String = GetInsertScript()
            IdNew = SqlHelper.ExecuteScalar(Query, CONFIG.SystemConnectionString)

        Catch ex As Exception
            Console.WriteLine("Error en " + ex.TargetSite.Name + ": " + ex.Message)
            IdNew = -1
        End Try
        Return IdNew

    End Function

    ''' <summary>
    ''' Builds an UPDATE that rewrites every persisted column of the row whose Id_ equals m_uId, so
    ''' the instance should first be loaded or have UId set. Puerto and ProveedorBD are written here
    ''' as quoted strings, unlike in GetInsertScript.
    ''' </summary>
    Function GetUpdateScript() As String
        Dim strUpdate As String
        Try

            Dim strFields As New Text.StringBuilder("UPDATE Conf_TransfVirtual SET ")
            strFields.Append("cve_Bloq=")
            strFields.Append(m_ucve_bloq)
            strFields.Append(", Servidor='")
            strFields.Append(sqlEscape(m_userver))
            strFields.Append("', Usuario='")
            strFields.Append(sqlEscape(m_uuser))
            strFields.Append("', Pass='")
            strFields.Append(sqlEscape(m_upass))
            strFields.Append("', [DataBase]='")
            strFields.Append(sqlEscape(m_udatabase))
            strFields.Append("', Tbl_Schema='")
            strFields.Append(sqlEscape(m_utsch))
            strFields.Append("', Tbl='")
            strFields.Append(sqlEscape(m_utable))
            strFields.Append("', Key_col='")
            strFields.Append(sqlEscape(m_ukey))
            strFields.Append("', Tbl_Equiv='")
            strFields.Append(sqlEscape(m_utabequiv))
            strFields.Append("', Stor_Proc='")
            strFields.Append(sqlEscape(m_ustoredprocedure))
            strFields.Append("', AvanceAct=")
            strFields.Append(m_uavanceact)
            strFields.Append(", UseFile=")
            strFields.Append(m_useFile)
            strFields.Append(", FileName='")
            strFields.Append(sqlEscape(m_fileName))
            strFields.Append("', WorkSheet='")
            strFields.Append(sqlEscape(m_worksheet))
            strFields.Append("', Service_Name='")
            strFields.Append(sqlEscape(m_service_name))
            strFields.Append("', Protocolo='")
            strFields.Append(sqlEscape(m_protocolo))
            strFields.Append("', Puerto='")
            strFields.Append(sqlEscape(m_puerto))
            strFields.Append("', ProveedorBD='")
            strFields.Append(sqlEscape(m_ProveedorBD))
            ' The trailing semicolon ends the statement so Update can add a second one to the same
            ' batch.
            strFields.Append("' WHERE Id_ = " & m_uId & ";")

            strUpdate = strFields.ToString

        Catch ex As Exception
            Dim errormsg As String = "Error al formar el Query para actualizar los datos de la tabla Conf_TransfVirtual. Error: " + ex.Message
            Console.WriteLine(errormsg)
            Throw New Exception(errormsg)
        End Try
        Return strUpdate
    End Function

    Public Function Update() As Integer
        Dim IdNew As Integer
        Try

            Dim Query As String = GetUpdateScript()

            IdNew = SqlHelper.ExecuteScalar(Query & " SELECT @@ROWCOUNT", CONFIG.SystemConnectionString)

        Catch ex As Exception
            Console.WriteLine("Error en " + ex.TargetSite.Name + ": " + ex.Message)
            IdNew = -1
        End Try
        Return IdNew

    End Function

    ''' <summary>
    ''' Loads by primary key; CStr turns the Integer id into a bare number in the filter.
    ''' </summary>
    Private Sub LoadProperties(id As Integer)

        Dim sql = "SELECT * FROM Conf_TransfVirtual WHERE Id_ = " + CStr(id)

        LoadProperties(id, sql)

    End Sub

    ''' <summary>
    ''' Filters on Cve_Bloq, the book of the settings.
    ''' </summary>
    Private Sub LoadPropertiesbyBook(id As Integer)

        ' Several rows may share a Cve_Bloq; the loader keeps only the first row returned, and no
        ' ORDER BY decides which row that is.
        Dim sql = "SELECT * FROM Conf_TransfVirtual WHERE Cve_Bloq = " + CStr(id)

        LoadProperties(id, sql)

    End Sub


    ''' <summary>
    ''' Shared loader: runs the given SELECT and copies columns from the first row only into the
    ''' fields. When the result is Nothing or has no rows, no field changes.
    ''' </summary>
    Private Sub LoadProperties(id As Integer, sql As String)

        Try
            Dim dt = SqlHelper.ExecuteDatatable(sql, CONFIG.SystemConnectionString)

            If Not dt Is Nothing AndAlso dt.Rows.Count > 0 Then


                ' Id_, Cve_Bloq and AvanceAct keep their previous values when the column is null,
                ' unlike UseFile, Puerto and ProveedorBD, which fall back to 0.
                If Not IsDBNull(dt.Rows(0)("Id_")) Then
                    m_uId = dt.Rows(0)("Id_")
                End If
                If Not IsDBNull(dt.Rows(0)("Cve_Bloq")) Then
                    m_ucve_bloq = CType(dt.Rows(0)("Cve_Bloq"), Integer)
                End If
                ' DBNull.ToString gives an empty string, so these text columns load as
                ' String.Empty when null and are trimmed otherwise.
                m_userver = dt.Rows(0)("Servidor").ToString.Trim
                m_uuser = dt.Rows(0)("Usuario").ToString.Trim
                m_upass = dt.Rows(0)("Pass").ToString.Trim
                m_udatabase = dt.Rows(0)("DataBase").ToString.Trim
                m_utsch = dt.Rows(0)("Tbl_Schema").ToString.Trim
                m_utable = dt.Rows(0)("Tbl").ToString.Trim
                m_ukey = dt.Rows(0)("Key_Col").ToString.Trim
                m_utabequiv = dt.Rows(0)("Tbl_Equiv").ToString.Trim
                m_ustoredprocedure = dt.Rows(0)("Stor_Proc").ToString.Trim
                If Not IsDBNull(dt.Rows(0)("AvanceAct")) Then
                    m_uavanceact = CType(dt.Rows(0)("AvanceAct"), Integer)
                End If
                If IsDBNull(dt.Rows(0)("UseFile")) Then
                    m_useFile = 0
                Else
                    ' Implicit conversion; a value that cannot become an Integer throws, the catch
                    ' below ends the load, and later fields keep their old values.
                    m_useFile = dt.Rows(0)("UseFile")
                End If
                If IsDBNull(dt.Rows(0)("FileName")) Then
                    m_fileName = String.Empty
                Else
                    m_fileName = dt.Rows(0)("FileName").ToString.Trim
                End If
                If IsDBNull(dt.Rows(0)("WorkSheet")) Then
                    m_worksheet = String.Empty
                Else
                    m_worksheet = dt.Rows(0)("WorkSheet").ToString.Trim
                End If
                ReDim Me.m_colNames(dt.Rows.Count)
                For index = 1 To dt.Rows.Count
                    m_colNames(index - 1) = dt.Rows(0)("Key_Col").ToString.Trim
                Next
                If IsDBNull(dt.Rows(0)("Protocolo")) Then
                    m_protocolo = String.Empty
                Else
                    ' Protocolo and Service_Name are not trimmed, unlike the other text columns.
                    m_protocolo = dt.Rows(0)("Protocolo").ToString
                End If
                If IsDBNull(dt.Rows(0)("Puerto")) Then
                    ' Assigning Nothing to an Integer stores 0.
                    m_puerto = Nothing
                Else
                    m_puerto = dt.Rows(0)("Puerto")
                End If
                If IsDBNull(dt.Rows(0)("Service_Name")) Then
                    m_service_name = String.Empty
                Else
                    m_service_name = dt.Rows(0)("Service_Name").ToString
                End If
                If IsDBNull(dt.Rows(0)("ProveedorBD")) Then
                    m_ProveedorBD = Nothing
                Else
                    m_ProveedorBD = dt.Rows(0)("ProveedorBD")
                End If

            End If
        Catch ex As Exception
            ' Errors are only written to the console and the caller gets no signal; fields set
            ' before the failing column keep their new values.
            Console.WriteLine("Error en " + ex.TargetSite.Name + ": " + ex.Message)

        End Try

    End Sub
    ''' <summary>
    ''' Returns every row whose Stor_Proc equals Procedure, including the Replicar column that the
    ''' class itself does not hold, or Nothing when no row matches. Nothing is caught here, so
    ''' helper exceptions reach the caller.
    ''' </summary>
    Public Function getConf_VirtualFromProcedure(Procedure As String) As DataTable
        Dim Sql As String = ""
        Sql += "SELECT cve_Bloq, "
        Sql += "Servidor, "
        Sql += "Usuario, "
        Sql += "Pass, "
        Sql += "[DataBase], "
        Sql += "Tbl_Schema, "
        Sql += "Tbl, "
        Sql += "Key_Col, "
        Sql += "Tbl_Equiv, "
        Sql += "Stor_Proc, "
        Sql += "AvanceAct, "
        Sql += "Id_, "
        Sql += "Replicar, "
        Sql += "UseFile, "
        Sql += "FileName, "
        Sql += "WorkSheet, "
        Sql += "Service_Name, "
        Sql += "Protocolo, "
        Sql += "Puerto, "
        Sql += "ProveedorBD "

        ' Single quotes are doubled before the value goes into the literal, so a name like a'b
        ' becomes 'a''b'. WITH (NOLOCK) reads without shared locks, so uncommitted rows from other
        ' transactions can appear.
        Sql += "FROM Conf_TransfVirtual WITH (NOLOCK) WHERE Stor_Proc = '" + Replace(Procedure, "'", "''") + "';"

        Dim dt = SqlHelper.ExecuteDatatable(Sql, CONFIG.SystemConnectionString)

        If Not dt Is Nothing AndAlso dt.Rows.Count > 0 Then


            Return dt
        End If

        Return Nothing
    End Function
    ''' <summary>
    ''' Despite its name, this builds and immediately executes an INSERT from its arguments and sets
    ''' only the nine listed columns. It declares no return type and has no Return, so callers
    ''' receive Nothing.
    ''' </summary>
    Public Function GetInsertScriptOracle(m_uservidor As String, m_uusuario As String, m_upassword As String, m_udatabase As String, m_ustoredprocedure As String, m_Service_Name As String, m_Protocolo As String, m_Puerto As String, m_ProveedorBD As String)
        Try

            Dim StrFields As New StringBuilder("INSERT INTO Conf_TransfVirtual (")

            StrFields.Append("Servidor, ")
            StrFields.Append("Usuario, ")
            StrFields.Append("Pass, ")
            StrFields.Append("[DataBase], ")
            StrFields.Append("Stor_Proc, ")
            StrFields.Append("Service_Name, ")
            StrFields.Append("Protocolo, ")
            StrFields.Append("Puerto, ")
            StrFields.Append("ProveedorBD")

            StrFields.Append(") VALUES(")
            StrFields.Append("'")
            StrFields.Append(sqlEscape(m_uservidor))
            StrFields.Append("','")
            StrFields.Append(sqlEscape(m_uusuario))
            StrFields.Append("','")
            StrFields.Append(sqlEscape(m_upassword))
            StrFields.Append("','")
            StrFields.Append(sqlEscape(m_udatabase))
            StrFields.Append("','")
            StrFields.Append(sqlEscape(m_ustoredprocedure))
            StrFields.Append("','")
            StrFields.Append(sqlEscape(m_Service_Name))
            StrFields.Append("','")
            StrFields.Append(sqlEscape(m_Protocolo))
            StrFields.Append("','")
            ' The port is written here as a quoted string, while the provider goes through
            ' ToSqlInteger and stays unquoted.
            StrFields.Append(sqlEscape(m_Puerto))
            StrFields.Append("',")
            ' ToSqlInteger throws for text that is not a whole number, such as an empty string or
            ' 2.5. The catch reports that as a query-building error and rethrows.
            StrFields.Append(ToSqlInteger(m_ProveedorBD))
            StrFields.Append(")"c)


            SqlHelper.ExecuteNonQuery(StrFields.ToString, CONFIG.SystemConnectionString)
        Catch ex As Exception
            Dim errormsg As String = "Error al formar el Query para insertar un registro a la tabla Conf_TransfVirtual. Error: " + ex.Message
            Console.WriteLine(errormsg)
            Throw New Exception(errormsg)
        End Try
    End Function
    ''' <summary>
    ''' Executes an UPDATE of the nine connection columns for row ID. The WHERE also requires
    ''' Stor_Proc to equal the new m_ustoredprocedure value, so the row changes only if its stored
    ''' procedure name stays the same; otherwise no row is affected and no error is raised.
    ''' </summary>
    Public Function GetUpdateScriptOracle(m_uservidor As String, m_uusuario As String, m_upassword As String, m_udatabase As String, m_ustoredprocedure As String, m_Service_Name As String, m_Protocolo As String, m_Puerto As String, m_ProveedorBD As String, ID As Integer)
        Try
            Dim strFields As New Text.StringBuilder("UPDATE Conf_TransfVirtual SET ")
            strFields.Append("Servidor='")
            strFields.Append(sqlEscape(m_uservidor))
            strFields.Append("', Usuario='")
            strFields.Append(sqlEscape(m_uusuario))
            strFields.Append("', Pass='")
            strFields.Append(sqlEscape(m_upassword))
            strFields.Append("', [DataBase]='")
            strFields.Append(sqlEscape(m_udatabase))
            strFields.Append("', Stor_Proc='")
            strFields.Append(sqlEscape(m_ustoredprocedure))
            strFields.Append("', Service_Name='")
            strFields.Append(sqlEscape(m_Service_Name))
            strFields.Append("', Protocolo='")
            strFields.Append(sqlEscape(m_Protocolo))
            strFields.Append("', Puerto=")
            ' Port and provider must parse as integers; a bad value throws before anything is sent
            ' to the database.
            strFields.Append(ToSqlInteger(m_Puerto))
            strFields.Append(", ProveedorBD=")
            strFields.Append(ToSqlInteger(m_ProveedorBD))
            strFields.Append(String.Format(" WHERE Stor_Proc = '{0}' And Id_ = {1}", sqlEscape(m_ustoredprocedure), ID))

            SqlHelper.ExecuteNonQuery(strFields.ToString, CONFIG.SystemConnectionString)

        Catch ex As Exception
            Dim errormsg As String = "Error al formar el Query para actualizar los datos de la tabla Conf_TransfVirtual. Error: " + ex.Message
            Console.WriteLine(errormsg)
            Throw New Exception(errormsg)
        End Try
    End Function
    ''' <summary>
    ''' Parses and reformats with the invariant culture so the number text never depends on the
    ''' machine's locale. NumberStyles.Integer allows surrounding spaces and a leading sign, so ' -7
    ''' ' becomes -7, while 1,000 or a value beyond the Int32 range throws.
    ''' </summary>
    Private Shared Function ToSqlInteger(value As String) As String
        Dim number As Integer = Integer.Parse(value, System.Globalization.NumberStyles.Integer, System.Globalization.CultureInfo.InvariantCulture)
        Return number.ToString(System.Globalization.CultureInfo.InvariantCulture)
    End Function
    Public Function Delete(ID As Integer) As Integer
        Dim IdNew As Integer
        Try

            Dim Query As String = "DELETE FROM Conf_TransfVirtual WHERE Id_ = " + CStr(ID) + "; SELECT @@ROWCOUNT"

            IdNew = SqlHelper.ExecuteScalar(Query, CONFIG.SystemConnectionString)

        Catch ex As Exception
            Console.WriteLine("Error en " + ex.TargetSite.Name + ": " + ex.Message)
            IdNew = -1
        End Try
        Return IdNew
    End Function
    ''' <summary>
    ''' Loads by Cve_Bloq. When nothing matches, the caller still gets a non-Nothing instance
    ''' holding only defaults, with UId 0.
    ''' </summary>
    Public Shared Function getObjectFromBookId(bookId As Integer) As CLS_Conf_TransfVirtual
        Dim CLS As New CLS_Conf_TransfVirtual()

        CLS.LoadPropertiesbyBook(bookId)

        Return CLS
    End Function
    ''' <summary>
    ''' Query by example: each supported property of Conf that differs from a fresh instance adds an
    ''' equality filter joined with AND. The matching Id_ values come back in ascending order, each
    ''' reloaded as a full object.
    ''' </summary>
    Public Shared Function findBy(Conf As CLS_Conf_TransfVirtual) As CLS_Conf_TransfVirtual()

        Dim filters As String = String.Empty
        Try
            If Not Conf Is Nothing Then
                Dim tmp = New CLS_Conf_TransfVirtual

                ' Integer defaults are 0, so a filter for AvanceAct, Cve_Bloq, Id_, Puerto or
                ' ProveedorBD equal to 0 cannot be expressed; the same holds for an empty string
                ' on any text column.
                If Conf.UAvanceAct <> tmp.UAvanceAct Then
                    ' The first filter is added without AND. For example, UCve_bloq = 5 and UTable
                    ' = X give WHERE  Cve_Bloq = 5 AND Tbl = 'X', in the fixed order of these
                    ' checks.
                    If filters.Trim = String.Empty Then
                        filters += " AvanceAct = " + CStr(Conf.UAvanceAct)
                    Else
                        filters += " AND AvanceAct = " + CStr(Conf.UAvanceAct)
                    End If
                End If
                If Conf.UCve_bloq <> tmp.UCve_bloq Then
                    If filters.Trim = String.Empty Then
                        filters += " Cve_Bloq = " + CStr(Conf.UCve_bloq)
                    Else
                        filters += " AND Cve_Bloq = " + CStr(Conf.UCve_bloq)
                    End If
                End If
                If Conf.UDatabase <> tmp.UDatabase Then
                    If filters.Trim = String.Empty Then
                        filters += " [DataBase] = " + "'" + sqlEscape(Conf.UDatabase) + "'"
                    Else
                        filters += " AND [DataBase] = " + "'" + sqlEscape(Conf.UDatabase) + "'"
                    End If
                End If
                If Conf.UId <> tmp.UId Then
                    If filters.Trim = String.Empty Then
                        filters += " Id_ = " + CStr(Conf.UId)
                    Else
                        filters += " AND Id_ = " + CStr(Conf.UId)
                    End If
                End If
                If Conf.UKeyCol <> tmp.UKeyCol Then
                    If filters.Trim = String.Empty Then
                        filters += " Key_Col = " + "'" + sqlEscape(Conf.UKeyCol) + "'"
                    Else
                        filters += " AND Key_Col = " + "'" + sqlEscape(Conf.UKeyCol) + "'"
                    End If
                End If
                If Conf.UPassword <> tmp.UPassword Then
                    If filters.Trim = String.Empty Then
                        filters += " Pass = " + "'" + sqlEscape(Conf.UPassword) + "'"
                    Else
                        filters += " AND Pass = " + "'" + sqlEscape(Conf.UPassword) + "'"
                    End If
                End If
                If Conf.UServidor <> tmp.UServidor Then
                    If filters.Trim = String.Empty Then
                        filters += " Servidor = " + "'" + sqlEscape(Conf.UServidor) + "'"
                    Else
                        filters += " AND Servidor = " + "'" + sqlEscape(Conf.UServidor) + "'"
                    End If
                End If
                If Conf.UStoredProcedure <> tmp.UStoredProcedure Then
                    If filters.Trim = String.Empty Then
                        filters += " Stor_Proc = " + "'" + sqlEscape(Conf.UStoredProcedure) + "'"
                    Else
                        filters += " AND Stor_Proc = " + "'" + sqlEscape(Conf.UStoredProcedure) + "'"
                    End If
                End If
                If Conf.UTabEquiv <> tmp.UTabEquiv Then
                    If filters.Trim = String.Empty Then
                        filters += " Tbl_Equiv = " + "'" + sqlEscape(Conf.UTabEquiv) + "'"
                    Else
                        filters += " AND Tbl_Equiv = " + "'" + sqlEscape(Conf.UTabEquiv) + "'"
                    End If
                End If
                If Conf.UTable <> tmp.UTable Then
                    If filters.Trim = String.Empty Then
                        filters += " Tbl = " + "'" + sqlEscape(Conf.UTable) + "'"
                    Else
                        filters += " AND Tbl = " + "'" + sqlEscape(Conf.UTable) + "'"
                    End If
                End If
                If Conf.UTableSchema <> tmp.UTableSchema Then
                    If filters.Trim = String.Empty Then
                        filters += " Tbl_Schema = " + "'" + sqlEscape(Conf.UTableSchema) + "'"
                    Else
                        filters += " AND Tbl_Schema = " + "'" + sqlEscape(Conf.UTableSchema) + "'"
                    End If
                End If
                If Conf.UUsuario <> tmp.UUsuario Then
                    If filters.Trim = String.Empty Then
                        filters += " Usuario = " + "'" + sqlEscape(Conf.UUsuario) + "'"
                    Else
                        filters += " AND Usuario = " + "'" + sqlEscape(Conf.UUsuario) + "'"
                    End If
                End If
                If Conf.Protocolo <> tmp.Protocolo Then
                    If filters.Trim = String.Empty Then
                        filters += " Protocolo = " + "'" + sqlEscape(Conf.Protocolo) + "'"
                    Else
                        filters += " AND Protocolo = " + "'" + sqlEscape(Conf.Protocolo) + "'"
                    End If
                End If
                If Conf.Puerto <> tmp.Puerto Then
                    If filters.Trim = String.Empty Then
                        filters += " Puerto = " + CStr(Conf.Puerto)
                    Else
                        filters += " AND Puerto = " + CStr(Conf.Puerto)
                    End If
                End If
                If Conf.Service_Name <> tmp.Service_Name Then
                    If filters.Trim = String.Empty Then
                        filters += " Service_Name = " + "'" + sqlEscape(Conf.Service_Name) + "'"
                    Else
                        filters += " AND Service_Name = " + "'" + sqlEscape(Conf.Service_Name) + "'"
                    End If
                End If
                If Conf.ProveedorBD <> tmp.ProveedorBD Then
                    If filters.Trim = String.Empty Then
                        filters += " ProveedorBD = " + CStr(Conf.ProveedorBD)
                    Else
                        filters += " AND ProveedorBD = " + CStr(Conf.ProveedorBD)
                    End If
                End If

                ' With no differing property, the query has no WHERE and returns every row.
                ' UseFile, FileName, WorkSheet and ProveedorBDVirtual never take part in the
                ' filter.
                If filters.Trim <> String.Empty Then
                    filters = " WHERE " + filters
                End If

                Dim dt = SqlHelper.ExecuteDatatable("SELECT Id_ FROM Conf_TransfVirtual" + filters + " ORDER BY Id_", CONFIG.SystemConnectionString)

                If Not dt Is Nothing AndAlso dt.Rows.Count > 0 Then

                    ' Starts as an empty array and grows by one slot per row. Each element comes
                    ' from the Id constructor, so every match costs one more SELECT.
                    Dim Conf_Virtuals(-1) As CLS_Conf_TransfVirtual
                    For Each dr As DataRow In dt.Rows
                        ReDim Preserve Conf_Virtuals(Conf_Virtuals.Length)
                        Conf_Virtuals(Conf_Virtuals.Length - 1) = New CLS_Conf_TransfVirtual(dr("Id_"))
                    Next

                    Return Conf_Virtuals

                End If


            Else
                ' A Nothing argument is only logged, and the method falls through to return
                ' Nothing.
                Console.WriteLine("valores reseteados")

            End If
        Catch ex As Exception
            Console.WriteLine("Error en " + ex.TargetSite.Name + ": " + ex.Message)

        End Try

        ' Nothing is returned when Conf is Nothing, when no row matches, or after any error, so
        ' callers cannot tell these cases apart.
        Return Nothing

    End Function
End Class
End Namespace
