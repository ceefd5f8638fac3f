#Region " Imports "
Imports System.ComponentModel
Imports System.Drawing.Design
Imports LORVAVEX.PROCNASA
Imports LORVAVEX.PROCNASA.DataAccess
Imports System.IO
Imports System.Data
Imports System.Text
#End Region

Namespace eBOOK.DataLayer

''' <summary>
''' Class that manages the information for document details to be captured with the 
''' assistant. 
''' </summary>
''' <remarks></remarks>
Public Class CLS_WSMAXDETAIL
    '
    ' Memeber variables.
    '
    Public Const BookName As String = "WSMaxDetail_Sist"

#Region "Constructors"
    ''' <summary>
    ''' Class constructor.
    ''' </summary>
    Public Sub New()

    End Sub

    ''' <summary>
    ''' Class constructor that loads the detail of the provided workspace.
    ''' </summary>
    ''' <param name="WS_Id"></param>
    Public Sub New(ByVal WS_Id As Integer)
        LoadData(WS_Id)
    End Sub
#End Region

#Region "Class Properties"
    ''' <summary>
    ''' Indicates the id of the Detail object.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Category("Datos"), Browsable(False), _
    Description("Indicates the id of the Detail object."), _
    [ReadOnly](True), Bindable(False), DesignOnly(False)> _
    Public Property Id() As Integer

    ''' <summary>
    ''' Indicates the id of the Workspace.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Category("Datos"), Browsable(False), _
    Description("Indicates the id of the Workspace."), _
    [ReadOnly](True), Bindable(False), DesignOnly(False)> _
    Public Property WS_Id() As Integer

    ''' <summary>
    ''' Indicates the id of the book to be detailed.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Category("Datos"), Browsable(False), _
    Description("Indicates the id of the book to be detailed."), _
    [ReadOnly](True), Bindable(False), DesignOnly(False)> _
    Public Property DetailBookId() As Integer

    ''' <summary>
    ''' Indicates the book view id to be detailed.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Category("Datos"), Browsable(False), _
    Description("Indicates the book view id to be detailed."), _
    [ReadOnly](False), Bindable(False), DesignOnly(False), _
    DefaultValue("Nombre")> _
    Public Property DetailViewId() As Integer

    ''' <summary>
    ''' Indicates the column name that contains the document number of the detailed book.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Category("Datos"), Browsable(False), _
    Description("Indicates the column name that contains the document number of the detailed book."), _
    [ReadOnly](False), Bindable(False), DesignOnly(False), _
    DefaultValue("Descripción")> _
    Public Property NumDocColumn() As String = String.Empty
#End Region

#Region "Class Methods."

    ''' <summary>
    ''' Public function to insert a new WorkSpace Detail.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks>
    ''' CREATION DATE:              09/oct/2008                                     <para></para>
    ''' MODIFICATION DATE:          20/oct/2008
    ''' </remarks>
    Public Function insert() As Integer
        Dim id As Integer
        Dim sqlStatement As String
        Dim dtUserData As DataTable
        Dim EncTabName As String = String.Empty
        Dim EncFldTab As String = String.Empty
        Dim UserInits As String = String.Empty

        Try
            If PROCNASA.GLOBAL.CONFIG IsNot Nothing AndAlso PROCNASA.GLOBAL.CONFIG.SystemConnectionString.Trim <> String.Empty Then
                'First we must get user table info.
                sqlStatement = "SELECT EncTabName, EncFldTab FROM Afuser_L"
                dtUserData = PROCNASA.DataAccess.SqlHelper.ExecuteDatatable(sqlStatement, PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
                If dtUserData IsNot Nothing AndAlso dtUserData.Rows.Count > 0 Then
                    EncTabName = dtUserData.Rows(0).Item("EncTabName").ToString.Trim
                    EncFldTab = dtUserData.Rows(0).Item("EncFldTab").ToString.Trim
                    If PROCNASA.GLOBAL.gUsuario IsNot Nothing AndAlso PROCNASA.GLOBAL.gUsuario.Login.Trim <> String.Empty Then
                        UserInits = PROCNASA.GLOBAL.gUsuario.Iniciales
                    End If

                    If EncTabName.Trim <> String.Empty AndAlso EncFldTab.Trim <> String.Empty Then

                        sqlStatement = "INSERT INTO"
                        sqlStatement &= " " & EncTabName & "(DateI,UserI,WS_Id,DetailBookId,DetailViewId,NumDocColumn)  VALUES (GETDATE(),'" & _
                            UserInits & "'," & _WS_Id & "," & _DetailBookId & "," & _DetailViewId & "," & _
                            "'" & Funciones.sqlEscape(_NumDocColumn) & "');"
                        sqlStatement &= " Select Cast(SCOPE_IDENTITY() as Integer)"
                        sqlStatement &= "; "

                        sqlStatement = "BEGIN " & sqlStatement & " END"
                        id = SqlHelper.ExecuteScalar(sqlStatement, PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
                        Return id
                    Else
                        Console.WriteLine("ERROR: Information for session was not found.")
                    End If
                Else
                    Console.WriteLine("ERROR: Information for session was not found.")
                End If
            Else
                Console.WriteLine("INVALID CONNECTION: Please make sure and properly connect to the database.")
            End If
        Catch ex As Exception
            Console.WriteLine("ERROR - " & ex.TargetSite.Name & " - " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Public function to update a WorkSpace Detail.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks>
    ''' CREATION DATE:              09/oct/2008                                     <para></para>
    ''' MODIFICATION DATE:          20/oct/2008                                     <para></para>
    ''' </remarks>
    Public Function update() As Integer
        Dim sqlStatement As String
        Dim dtUserData As DataTable
        Dim EncTabName As String
        Dim EncFldTab As String
        Dim UserInits As String
        Dim id As Integer

        Try
            If PROCNASA.GLOBAL.CONFIG IsNot Nothing AndAlso PROCNASA.GLOBAL.CONFIG.SystemConnectionString.Trim <> String.Empty Then
                'First we must get user table info.
                sqlStatement = "SELECT EncTabName, EncFldTab FROM Afuser_L"
                dtUserData = PROCNASA.DataAccess.SqlHelper.ExecuteDatatable(sqlStatement, PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
                If dtUserData IsNot Nothing AndAlso dtUserData.Rows.Count > 0 Then
                    EncTabName = dtUserData.Rows(0).Item("EncTabName").ToString.Trim
                    EncFldTab = dtUserData.Rows(0).Item("EncFldTab").ToString.Trim
                    If PROCNASA.GLOBAL.gUsuario IsNot Nothing AndAlso PROCNASA.GLOBAL.gUsuario.Login.Trim <> String.Empty Then
                        UserInits = PROCNASA.GLOBAL.gUsuario.Iniciales
                    End If

                    If EncTabName.Trim <> String.Empty AndAlso EncFldTab.Trim <> String.Empty Then

                        sqlStatement = "DECLARE @CADU1 VARCHAR(128), @CadV1 VARCHAR(5) SELECT @CADU1='" & EncTabName & "', @CadV1='WS" & _Id & "' "
                        sqlStatement &= "SET @CADU1 = (ISNULL(Replace('" & EncTabName & "',@CadV1,''),@CADU1)) " & _
                            "EXEC(' UPDATE ' + @CADU1 + ' SET DateU = GETDATE(), UserU = ''" & UserInits & "'' WHERE Id = " & _Id & _
                            "; UPDATE ' + @CADU1 + ' SET WS_Id=" & _WS_Id & ",DetailBookId=" & _DetailBookId & ",DetailViewId=" & _DetailViewId & _
                            ",NumDocColumn=''" & Funciones.sqlEscape(Funciones.sqlEscape(_NumDocColumn)) & "'' WHERE Id = " & Math.Abs(_Id) & "')"
                        sqlStatement &= " SELECT @@ROWCOUNT"
                        sqlStatement = "BEGIN " & sqlStatement & " END"
                        id = SqlHelper.ExecuteScalar(sqlStatement, PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
                        Return id
                    Else
                        Console.WriteLine("ERROR: Information for session was not found.")
                    End If
                Else
                    Console.WriteLine("ERROR: Information for session was not found.")
                End If
            Else
                Console.WriteLine("INVALID CONNECTION: Please make sure and properly connect to the database.")
            End If
        Catch ex As Exception
            Console.WriteLine("ERROR - " & ex.TargetSite.Name & " - " & ex.Message)
        End Try
    End Function
#End Region

#Region "Private Methods."
    ''' <summary>
    ''' Loads the class properties of the provided id.
    ''' </summary>
    ''' <param name="WS_Id"></param>
    ''' <remarks>
    ''' CREATION_DATE:              20/10/2008
    ''' LAST MODIFICATION_DATE:     20/10/2008
    ''' </remarks>
    Private Sub LoadData(ByVal WS_Id As Integer)
        Try
            Dim dtWorkSpaceAttrib As DataTable = getWSMaxDetailEnc(WS_Id)
            If dtWorkSpaceAttrib IsNot Nothing AndAlso dtWorkSpaceAttrib.Rows.Count > 0 Then
                If Not IsDBNull(dtWorkSpaceAttrib.Rows(0).Item("Id")) Then _
                    Me._Id = dtWorkSpaceAttrib.Rows(0).Item("Id")
                If Not IsDBNull(dtWorkSpaceAttrib.Rows(0).Item("WS_Id")) Then _
                    Me._WS_Id = dtWorkSpaceAttrib.Rows(0).Item("WS_Id")

                If Not IsDBNull(dtWorkSpaceAttrib.Rows(0).Item("DetailBookId")) Then _
                    Me._DetailBookId = dtWorkSpaceAttrib.Rows(0).Item("DetailBookId")
                If Not IsDBNull(dtWorkSpaceAttrib.Rows(0).Item("DetailViewId")) Then _
                    Me._DetailViewId = dtWorkSpaceAttrib.Rows(0).Item("DetailViewId")
                Me._NumDocColumn = dtWorkSpaceAttrib.Rows(0).Item("NumDocColumn").ToString.Trim
            Else
                Console.WriteLine("ERROR: Unknown error.")
            End If
        Catch ex As Exception
            Console.WriteLine("ERROR - " & ex.TargetSite.Name & " - " & ex.Message)
        End Try
    End Sub

#End Region

#Region "Static Methods."
    ''' <summary>
    ''' Returns the Id of the working book.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks>
    ''' CREATION_DATE:          20/oct/2008
    ''' LAST MODIFICATION_DATE: 20/oct/2008
    ''' </remarks>
    Public Shared Function getInternalBookId() As Integer
        Try
            If Not PROCNASA.GLOBAL.CONFIG Is Nothing AndAlso PROCNASA.GLOBAL.CONFIG.SystemConnectionString <> String.Empty Then
                getInternalBookId = SqlHelper.ExecuteScalar("SELECT Id FROM tBOOK WHERE Nombre = '" & BookName & "'", _
                                                             PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
            Else
                Console.WriteLine("ERROR: Unable to recover Connection string from config file.")
            End If
        Catch ex As Exception
            Console.WriteLine("ERROR - " & ex.TargetSite.Name & " - " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Return the Encrypted Table Name.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks>
    ''' CREATION_DATE:                  21/oct/2008         <para></para>
    ''' LAST MODIFICATION_DATE:         21/oct/2008         <para></para>
    ''' </remarks>
    Public Shared Function getEncTableName() As String
        Dim dtUserData As DataTable
        getEncTableName = String.Empty
        Try
            If Not PROCNASA.GLOBAL.CONFIG Is Nothing AndAlso PROCNASA.GLOBAL.CONFIG.SystemConnectionString <> String.Empty Then
                dtUserData = PROCNASA.DataAccess.SqlHelper.ExecuteDatatable("SELECT EncTabName FROM Afuser_L", _
                    PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
                If dtUserData IsNot Nothing AndAlso dtUserData.Rows.Count > 0 Then
                    getEncTableName = dtUserData.Rows(0).Item("EncTabName").ToString.Trim
                Else
                    getEncTableName = String.Empty
                End If
            Else
                Console.WriteLine("ERROR: Unable to load parameters from application config file.")
            End If
        Catch ex As Exception
            Console.WriteLine("ERROR - " & ex.TargetSite.Name & " - " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Retrieves the WorkSpace Maximun Detail information.
    ''' </summary>
    ''' <remarks>
    ''' CREATION_DATE:      20/oct/2008                                     <para></para>
    ''' LAST MODIFICATION_DATE:     20/oct/2008                             <para></para>
    ''' </remarks>
    Public Shared Function getWSMaxDetailEnc(ByVal Ws_id As Integer) As System.Data.DataTable
        Dim EncTabName As String
        getWSMaxDetailEnc = Nothing
        Try
            EncTabName = getEncTableName()
            getWSMaxDetailEnc = SqlHelper.ExecuteDatatable("SELECT * FROM " & EncTabName & _
                " WITH (NOLOCK) WHERE WS_Id=" & Ws_id & " Order by Id asc", PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
        Catch ex As Exception
            Console.WriteLine("ERROR - " & ex.TargetSite.Name & " - " & ex.Message)
        End Try
    End Function
#End Region

End Class

''' <summary>
''' Represent the workspace definition.
''' </summary>
Public Class CLS_WorkSpace

    Inherits CLS_CONF_REPORTES

    ''' <summary>
    ''' Class constructor.
    ''' </summary>
    Public Sub New()

    End Sub
    ''' <summary>
    ''' Builds the Table from the sql statement
    ''' that implements the Workspace.
    ''' </summary>
    ''' <param name="SqlStatement"></param>
    ''' <remarks>
    ''' CREATION_DATE:          22/09/2010                                          <para></para>
    ''' LAST MODIFICATION_DATE:     22/09/2010                                      <para></para>
    ''' </remarks>
    Public Shared Sub ReBuildTable(ByVal SqlStatement As String, ByVal TableName As String)
        Try
            BuildTable(SqlStatement, TableName)
            SqlHelper.ExecuteNonQuery("UPDATE tBOOKM SET Estado = 1 WHERE TableName = '" & TableName & "'", PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 90)
            SqlHelper.ExecuteNonQuery("UPDATE tREPM SET MaxIndexFolder = '" & TableName & _
                "', MaxIndexUser = '" & PROCNASA.GLOBAL.gUsuario.Iniciales & "' WHERE ISNULL(MaxIndexFolder,'') <> ''", PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 90)
        Catch ex As Exception
            Dim msg = "Building Table from workspace: " & ex.Message
            Console.WriteLine(msg)
            Throw New Exception(msg)
        End Try
    End Sub
    ''' <summary>
    ''' Builds the Table from the sql statement
    ''' that implements the Workspace.
    ''' </summary>
    ''' <param name="SqlStatement"></param>
    ''' <remarks>
    ''' CREATION_DATE:          30/08/2008                                          <para></para>
    ''' LAST MODIFICATION_DATE:     30/08/2008                                      <para></para>
    ''' </remarks>
    Public Shared Sub BuildTable(ByVal SqlStatement As String, ByVal TableName As String)
        Dim sqlCommand As StringBuilder
        Try
            'First try to drop the table.
            sqlCommand = New StringBuilder()
            sqlCommand.AppendLine("DROP TABLE IF EXISTS " & TableName & ";")
            sqlCommand.AppendLine(Mid(SqlStatement.Trim.ToUpper, 1, InStr(SqlStatement.Trim.ToUpper, " FROM") - 1) & " INTO " & TableName & _
                                  " " & Mid(SqlStatement.Trim.ToUpper, InStr(SqlStatement.Trim.ToUpper, " FROM")) & " ")
            SqlHelper.ExecuteNonQuery(sqlCommand.ToString, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 90)

            'Then recreate Folder Column, be sure that it is unique by Id.
            sqlCommand = New StringBuilder("ALTER TABLE " & TableName & " ADD Id int Identity(1,1)")
            Using con As New SqlClient.SqlConnection(PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
                con.Open()
                Using cmd As New SqlClient.SqlCommand(sqlCommand.ToString, con)
                    Dim dbCon As SqlClient.SqlDataReader = cmd.ExecuteReader

                    If dbCon.HasRows Then
                        SqlHelper.ExecuteNonQuery("UPDATE tBOOKM SET Estado = 1 WHERE TableName = '" & TableName & _
                            "' AND ISNULL(MaxAllowedLevels,0) <> (" & dbCon.GetValue(0).ToString.Trim & ")", PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
                        SqlHelper.ExecuteNonQuery("UPDATE tREPM SET MaxIndexFolder = '" & TableName & "', MaxIndexLevels = " & _
                            dbCon.GetValue(0).ToString.Trim & " WHERE ISNULL(MaxIndexLevels,0) <> " & dbCon.GetValue(0).ToString.Trim & " ", PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
                        SqlHelper.ExecuteNonQuery("UPDATE tBOOK SET TableNameM = '" & TableName & "', MaxIndPerDoc = " & dbCon.GetValue(0).ToString.Trim & _
                            " WHERE ISNULL(MaxIndPerDoc,0) <> " & dbCon.GetValue(0).ToString.Trim & " AND ISNULL(TableNameM,'') <> ''", PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
                    End If
                    dbCon.Close()
                    If con IsNot Nothing Then
                        con.Close()
                        con.Dispose()
                    End If
                End Using
            End Using

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Builds the select SQL string for a help button.
    ''' </summary>
    ''' <remarks>
    ''' CREATION_DATE:              30/08/2010
    ''' LAST_MODIFICATION_DATE:     30/08/2010
    ''' </remarks>
    Public Shared Function GetSimpleHelpTable() As DataTable
        Try
            Return SqlHelper.ExecuteDatatable("SELECT TOP 1 * FROM tBOOK WHERE ISNULL(MaxIndFolder,'') <> ''", _
                PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
        Catch ex As Exception
            Dim msg = String.Format("Error - Unable to build simple workspace help table: {0}.", ex.Message)
            Console.WriteLine(msg)
            Throw New Exception(msg)
        End Try
    End Function

    ''' <summary>
    ''' Return the workspaces available in the system.
    ''' </summary>
    ''' <remarks></remarks>
    Public Shared Function GetWorkSpacesAvailable() As DataTable
        Try
            Return SqlHelper.ExecuteDatatable("SELECT B.Id, B.TableName + ' - '  + B.Nombre NWorkSpace " & _
                "FROM tBOOKM B INNER JOIN tREPM R ON R.MaxIndexFolder = B.TableName WHERE ISNULL(B.Estado,0) = 3 " & _
                "ORDER BY 2 ASC", PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
        Catch ex As Exception
            Dim msg = String.Format("Error - Unable to build workspace list: {0}.", ex.Message)
            Console.WriteLine(msg)
            Throw New Exception(msg)
        End Try
    End Function

End Class

End Namespace
