Imports System.Data.SqlClient
Imports LORVAVEX.PROCNASA.DataAccess.SqlHelper
Imports LORVAVEX.PROCNASA.[GLOBAL]
Imports LORVAVEX.PROCNASA.Funciones
Imports LORVAVEX.MINETRA.CoreFoundation.Welravia.EntityObjects

Namespace Welravia.DataLayer
Public Class CLS_ModuleVariablesDAL
    Public Sub New()

    End Sub

    ''' <summary>
    ''' Constructor que instancia la clase especificando su valor
    ''' </summary>
    ''' <param name="ModuleVariablesInfo"></param>
    ''' <remarks></remarks>
    Public Sub New(ByVal ModuleVariablesInfo As CLS_ModuleVariablesInfo)
        ' Fills the passed object in place; the caller's reference sees the loaded values, and
        ' nothing is kept on this instance.
        loadModuleVariablesInfo(ModuleVariablesInfo)
    End Sub

    ''' <summary>
    ''' Backing field for ConnectionString; only the GetSimpleHelpTable methods read it.
    ''' </summary>
    Private FCadenaconexion As String
    Public Property ConnectionString() As String
        Get
            Return FCadenaconexion
        End Get
        Set(ByVal Value As String)
            FCadenaconexion = Value
        End Set
    End Property

    ''' <summary>
    ''' Doubles single quotes for use inside quoted literals, e.g. it's becomes it''s; Nothing
    ''' passes through as Nothing.
    ''' </summary>
    Private Shared Function SqlText(value As String) As String
        If value Is Nothing Then Return Nothing
        Return value.Replace("'", "''")
    End Function

    Private Shared Function CreateCommand(sql As String, cn As SqlConnection, values() As Object) As SqlCommand
        Dim cmd As New SqlCommand(sql, cn)
        For i As Integer = 0 To values.Length - 1
            cmd.Parameters.AddWithValue("@p" & i.ToString(), If(values(i), DBNull.Value))
        Next
        Return cmd
    End Function

    ''' <summary>
    ''' The connection opens only after the command is built, and both are disposed by Using even
    ''' when Return exits early. ExecuteScalar returns the first column of the first row, or Nothing
    ''' when no row comes back.
    ''' </summary>
    Private Shared Function ExecuteScalarWith(sql As String, connString As String, ParamArray values() As Object) As Object
        Using cn As New SqlConnection(connString)
            Using cmd As SqlCommand = CreateCommand(sql, cn, values)
                cn.Open()
                Return cmd.ExecuteScalar()
            End Using
        End Using
    End Function

    ''' <summary>
    ''' SqlDataAdapter.Fill opens and closes the connection itself, so no explicit Open is needed
    ''' here.
    ''' </summary>
    Private Shared Function ExecuteDatatableWith(sql As String, connString As String, ParamArray values() As Object) As DataTable
        Using cn As New SqlConnection(connString)
            Using cmd As SqlCommand = CreateCommand(sql, cn, values)
                Using da As New SqlDataAdapter(cmd)
                    Dim dt As New DataTable()
                    da.Fill(dt)
                    Return dt
                End Using
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Permite ingresar una Variable
    ''' </summary>
    ''' <param name="ModuleVariablesInfo">Argumento tipo Objeto</param>
    ''' <returns>Integer</returns>
    ''' <remarks></remarks>
    Public Function Insert(ByVal ModuleVariablesInfo As CLS_ModuleVariablesInfo) As Integer
        Try
            ' The scalar result goes through CInt. If no row comes back, the Nothing becomes 0. A
            ' DBNull or non-numeric result throws and ends in the Catch, which returns -1.
            Insert = CInt(ExecuteScalarWith("Exec XIMODVARIABLES_INSERT @p0, @p1, @p2, @p3, @p4, @p5", _
                                   CONFIG.WelraviaConnectionString, _
                                   ModuleVariablesInfo.ModuleName, _
                                   ModuleVariablesInfo.VariableName, _
                                   ModuleVariablesInfo.Description, _
                                   ModuleVariablesInfo.Type, _
                                   ModuleVariablesInfo.CreateDate, _
                                   ModuleVariablesInfo.Mode))
        Catch ex As Exception
            ' No exception leaves this method, so callers must test for -1 to detect failure.
            Console.WriteLine("Error en " + ex.TargetSite.Name + " => " + ex.Message)
            Insert = -1
        End Try
        Return Insert
    End Function

    ''' <summary>
    ''' Modifica una Variable
    ''' </summary>
    ''' <param name="ModuleVariablesInfo">Argumento tipo Objeto</param>
    ''' <returns>Integer</returns>
    ''' <remarks></remarks>
    Public Function Update(ByVal ModuleVariablesInfo As CLS_ModuleVariablesInfo) As Integer
        Try
            ' Eight positional values are sent: the six field values, then ModuleName and
            ' VariableName again as @p6 and @p7.
            Update = CInt(ExecuteScalarWith("Exec XIMODVARIABLES_UPDATE @p0, @p1, @p2, @p3, @p4, @p5, @p6, @p7", _
                                        CONFIG.WelraviaConnectionString, _
                                        ModuleVariablesInfo.ModuleName, _
                                        ModuleVariablesInfo.VariableName, _
                                        ModuleVariablesInfo.Description, _
                                        ModuleVariablesInfo.Type, _
                                        ModuleVariablesInfo.CreateDate, _
                                        ModuleVariablesInfo.Mode, _
                                        ModuleVariablesInfo.ModuleName, _
                                        ModuleVariablesInfo.VariableName))
        Catch ex As Exception
            Console.WriteLine("Error en " + ex.TargetSite.Name + " => " + ex.Message)
            Update = -1
        End Try
        Return Update
    End Function

    ''' <summary>
    ''' Elimina una variable
    ''' </summary>
    ''' <param name="ModuleVarianlesInfo">Argumento tipo Objeto</param>
    ''' <returns>Integer</returns>
    ''' <remarks></remarks>
    Public Function Delete(ByVal ModuleVarianlesInfo As CLS_ModuleVariablesInfo) As Integer

        Try
            ' Identifies the row only by ModuleName and VariableName; the other fields are not
            ' sent.
            Delete = CInt(ExecuteScalarWith("Exec XIMODVARIABLES_DELETE @p0, @p1", _
                                   CONFIG.WelraviaConnectionString, _
                                   ModuleVarianlesInfo.ModuleName, _
                                   ModuleVarianlesInfo.VariableName))
        Catch ex As Exception
            Console.WriteLine("Error en " + ex.TargetSite.Name + " => " + ex.Message)
            Delete = -1
        End Try

        Return Delete
    End Function

    ''' <summary>
    ''' Devuelve un datatable con los datos del objeto ModuleVariables
    ''' </summary>
    ''' <returns>DataTable</returns>
    ''' <remarks></remarks>
    Public Function GetSimpleHelpTable() As DataTable

        Dim Dt As DataTable = Nothing

        Try
            ' Unlike the CRUD methods, this logs and rethrows, so the caller sees the failure.
            Dt = ExecuteDatatable("Select * FROM [viwXIMODVARIABLES]", ConnectionString)
        Catch ex As Exception
            Console.WriteLine("Error en Leer tabla de Ayuda Sencilla => " + ex.Message)
            Throw ex
        End Try

        Return Dt

    End Function

    ''' <summary>
    ''' Devuelve un datatable con los datos del objeto ModuleVariables
    ''' </summary>
    ''' <returns>DataTable</returns>
    ''' <remarks></remarks>
    Public Function GetSimpleHelpTable(OptionType As String) As DataTable

        Dim Dt As DataTable = Nothing

        Try
            ' Filters on XIType with the value quote-escaped; Nothing produces an empty literal.
            Dt = ExecuteDatatable($"SELECT * FROM dbo.viwXIMODVARIABLES WHERE XIType = '{SqlText(OptionType)}'", ConnectionString)
        Catch ex As Exception
            Console.WriteLine("Error en Leer tabla de Ayuda Sencilla => " + ex.Message)
            Throw ex
        End Try

        Return Dt

    End Function

    ''' <summary>
    ''' Balance a un objeto ModuleVariables
    ''' </summary>
    ''' <param name="ModuleVariablesInfo">Argumento tipo objeto</param>
    ''' <remarks></remarks>
    Private Sub loadModuleVariablesInfo(ByVal ModuleVariablesInfo As CLS_ModuleVariablesInfo)

        ' The query is parameterized. ReportName and ItemName correspond to ModuleName and
        ' VariableName, and only the first matching row is used. Text fields are trimmed, and
        ' CreateDate is left unchanged when it is DBNull. When nothing matches or a query fails,
        ' the object keeps its incoming values, and the error is written to the console rather
        ' than thrown.
        Try

            'Llena el datatable con la informacion encontrada en la tabla
            Dim Dt As DataTable = ExecuteDatatableWith("select * from XIModuleVariables " _
                                                   + "Where ReportName = @p0" _
                                                   + " and ItemName = @p1", _
                                                   CONFIG.WelraviaConnectionString, _
                                                   ModuleVariablesInfo.ModuleName, _
                                                   ModuleVariablesInfo.VariableName)


            '--------------------------------Publica los datos del ModuleVariables retornado en el objeto-----------------------------
            If Not Dt Is Nothing Then
                If Dt.Rows.Count > 0 Then
                    ModuleVariablesInfo.ModuleName = Dt.Rows(0)("ReportName").ToString().Trim
                    ModuleVariablesInfo.VariableName = Dt.Rows(0)("ItemName").ToString().Trim
                    ModuleVariablesInfo.Description = Dt.Rows(0)("LongName").ToString().Trim
                    ModuleVariablesInfo.Type = Dt.Rows(0)("Type").ToString().Trim
                    If Not IsDBNull(Dt.Rows(0)("CreateDate")) Then
                        ModuleVariablesInfo.CreateDate = CDate(Dt.Rows(0)("CreateDate"))
                    End If
                    ModuleVariablesInfo.Mode = Dt.Rows(0)("Mode").ToString().Trim
                End If
            End If

        Catch ex As Exception
            Console.WriteLine("Error en " + ex.TargetSite.Name + " => " + ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Devuelve las Variables que cumplen con las condiciones
    ''' </summary>
    ''' <param name="Var">Argumento tipo objeto</param>
    ''' <returns>Arreglo de objetos o Nothing</returns>
    ''' <remarks></remarks>
    Public Function findBy(ByVal Var As CLS_ModuleVariablesInfo) As CLS_ModuleVariablesInfo()
        ' Each field of Var is compared with a new CLS_ModuleVariablesInfo, and only differing
        ' fields become filters joined with and. The string fields of both objects must not be
        ' Nothing, since Trim is called on them. Comparison ignores case and surrounding spaces,
        ' but the value is sent as given.
        Dim sqlCriteria As String = ""
        Dim tmp As CLS_ModuleVariablesInfo
        Dim Dt As DataTable

        findBy = Nothing
        sqlCriteria = String.Empty

        Try

            If Not Var Is Nothing Then

                tmp = New CLS_ModuleVariablesInfo

#Region "Filtra por Nombre"

                If Not Var.CreateDate = tmp.CreateDate Then
                    If (sqlCriteria.Trim = String.Empty) Then
                        sqlCriteria += "Where CreateDate='" + SqlText(Var.CreateDate) + "'"
                    Else
                        sqlCriteria += " and CreateDate='" + SqlText(Var.CreateDate) + "'"
                    End If

                End If

                ' Example: ModuleName PAY and Type N, with everything else at defaults, give Where
                ' ReportName='PAY' and Type='N'.
                If Not Var.ModuleName.Trim.ToUpper = tmp.ModuleName.Trim.ToUpper Then
                    If (sqlCriteria.Trim = String.Empty) Then
                        sqlCriteria += "Where ReportName='" + SqlText(Var.ModuleName) + "'"
                    Else
                        sqlCriteria += " and ReportName='" + SqlText(Var.ModuleName) + "'"
                    End If

                End If

                If Not Var.Description.Trim.ToUpper = tmp.Description.Trim.ToUpper Then
                    If (sqlCriteria.Trim = String.Empty) Then
                        ' Only a leading wildcard is added, so Rate matches Base Rate but not Rate
                        ' limit.
                        sqlCriteria += "Where LongName like '%" + SqlText(Var.Description) + "'"
                    Else
                        sqlCriteria += " and LongName like '%" + SqlText(Var.Description) + "'"
                    End If

                End If

                If Not Var.Mode.Trim.ToUpper = tmp.Mode.Trim.ToUpper Then
                    If (sqlCriteria.Trim = String.Empty) Then
                        sqlCriteria += "Where Mode='" + SqlText(Var.Mode) + "'"
                    Else
                        sqlCriteria += " and Mode='" + SqlText(Var.Mode) + "'"
                    End If

                End If

                If Not Var.VariableName.Trim.ToUpper = tmp.VariableName.Trim.ToUpper Then
                    If (sqlCriteria.Trim = String.Empty) Then
                        sqlCriteria += "Where ItemName='" + SqlText(Var.VariableName) + "'"
                    Else
                        sqlCriteria += " and ItemName='" + SqlText(Var.VariableName) + "'"
                    End If

                End If

                If Not Var.Type.Trim.ToUpper = tmp.Type.Trim.ToUpper Then
                    If (sqlCriteria.Trim = String.Empty) Then
                        sqlCriteria += "Where Type='" + SqlText(Var.Type) + "'"
                    Else
                        sqlCriteria += " and Type='" + SqlText(Var.Type) + "'"
                    End If

                End If

                ' The leading space separates the clause from the table name. With no filters,
                ' every row is returned, ordered by ReportName and ItemName.
                If Not sqlCriteria.Trim = String.Empty Then
                    sqlCriteria = " " + sqlCriteria
                End If

#End Region

                Dt = ExecuteDatatable("Select * from XIModuleVariables " + sqlCriteria + " Order by ReportName,ItemName", CONFIG.WelraviaConnectionString)

#Region "Devuelve el objeto"

                If Not Dt Is Nothing AndAlso Dt.Rows.Count > 0 Then

                    ' The result stays Nothing when no row matches. Otherwise it starts as an
                    ' empty array and grows by one per row, reaching lengths 1, 2 and 3 for three
                    ' rows.
                    ReDim findBy(-1)
                    For Each row As DataRow In Dt.Rows

                        ReDim Preserve findBy(findBy.Length)
                        Dim Item As New CLS_ModuleVariablesInfo With {.ModuleName = row("ReportName").ToString(), .VariableName = row("ItemName").ToString()}
                        ' Each match triggers a second query to fill its remaining fields, so N
                        ' matches cost N+1 round trips.
                        loadModuleVariablesInfo(Item)
                        findBy.SetValue(Item, findBy.Length - 1)

                    Next

                End If

#End Region

            Else
                ' A Nothing argument is only logged, and the function returns Nothing.
                Console.WriteLine("El objeto de Variables CLS_ModuleVariablesInfo, no se encontro")
            End If

        Catch ex As Exception
            ' Throw without an argument rethrows the original exception with its stack trace
            ' intact.
            Console.WriteLine("Error en " + ex.TargetSite.Name + " => " + ex.Message)
            Throw
        End Try

    End Function

End Class
End Namespace
