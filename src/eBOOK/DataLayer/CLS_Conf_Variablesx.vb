' Maps rows of the Conf_Variables table to objects and writes them back with SQL text built by
' string concatenation. A record is loaded by passing its Id to the constructor, which reads one
' row; Insert, Update and Delete then act on whatever the properties currently hold. FindBy takes
' a sample object as a filter: each property that differs from a freshly constructed instance adds
' a condition, the matching Ids are selected, and each one is reloaded through the Id constructor,
' so a search returning n rows runs n+1 queries. Errors are written to the console and rethrown to
' the caller.
Option Strict On

Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer
Imports LORVAVEX.PROCNASA.[GLOBAL]
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.PROCNASA

Namespace eBOOK.DataLayer

Public Class CLS_Conf_Variablesx
#Region "Propiedades"
    Public Property Id As Integer
    Public Property Variable As String = String.Empty
    Public Property Descripcion As String = String.Empty
    Public Property Tipo_Dato As String = String.Empty
    Public Property TablaDato As String = String.Empty
    Public Property Campo As String = String.Empty
    Public Property Comparativo As String = String.Empty
    Public Property DefValue As String = String.Empty
    Public Property Id_Conf As Integer
    Public Property HelpId As Integer
    ''' <summary>
    ''' Stored in and read from the table's Tag column, not a column of this name.
    ''' </summary>
    Public Property EnvironmentVariable As Integer
#End Region
    Public Sub New()
    End Sub

    ''' <summary>
    ''' Loads the row with this Id. A non-positive Id throws; an Id with no row leaves every
    ''' property at its default, so Id stays 0.
    ''' </summary>
    Public Sub New(Id As Integer)
        MapFromDb(Id)
    End Sub

    Private Sub MapFromDb(ByVal s As Integer)
        Try
            If s > 0 Then
                ' The Id is an Integer, so concatenating it cannot add quotes or other SQL text.
                Dim dt As DataTable = PROCNASA.DataAccess.SqlHelper.ExecuteDatatable("Select Id,Variable,Descripcion,Tipo_Dato,TablaDato,Campo,Comparativo,DefValue,Id_Conf,HelpId,Tag from Conf_Variables where Id = " & s, CONFIG.SystemConnectionString)
                If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
                    Dim dr As DataRow = dt.Rows(0)
                    ' String columns go through ToString, which turns DBNull into an empty string.
                    ' The integer columns are checked with IsDBNull first, because CType on DBNull
                    ' would throw.
                    Campo = dr("Campo").ToString.Trim()
                    Comparativo = dr("Comparativo").ToString.Trim().Trim()
                    DefValue = dr("DefValue").ToString.Trim()
                    Descripcion = dr("Descripcion").ToString.Trim()
                    If Not IsDBNull(dr("Id")) Then Id = CType(dr("Id"), Integer)
                    If Not IsDBNull(dr("Id_Conf")) Then Id_Conf = CType(dr("Id_Conf"), Integer)
                    If Not IsDBNull(dr("HelpId")) Then HelpId = CType(dr("HelpId"), Integer)
                    TablaDato = dr("TablaDato").ToString.Trim()
                    Tipo_Dato = dr("Tipo_Dato").ToString.Trim()
                    Variable = dr("Variable").ToString.Trim()
                    If Not IsDBNull(dr("Tag")) Then EnvironmentVariable = CType(dr("Tag"), Integer)
                End If
            Else
                ' The check runs before any query, and the catch below logs this exception and
                ' then rethrows it.
                Throw New Exception("El id debe ser mayor que cero para realizar el insert.")
            End If
        Catch ex As Exception
            ' Logging does not swallow the error; every failure still reaches the caller.
            Console.WriteLine("Error en MapFromDb class CLS_Conf_Variables: " & ex.Message)
            Throw ex
        End Try
    End Sub

    Public Function Insert() As Integer
        Try
            ' The VALUES list has no column list, so it follows the table's column order, with
            ' EnvironmentVariable in the last slot (Tag). Strings are escaped and quoted, and
            ' integers are inlined. The second statement returns the new identity as the result,
            ' but Id is not set from it, so the caller must assign Id before calling Update or
            ' Delete.
            Return CType(Common.DataLayer.DataAccess.SQL.SQLDisconectedSchema.ExecuteScalar("insert into Conf_Variables values ('" & Funciones.sqlEscape(Variable) & "','" & Funciones.sqlEscape(Descripcion) & "','" & Funciones.sqlEscape(Tipo_Dato) & "','" & Funciones.sqlEscape(TablaDato) & "','" & Funciones.sqlEscape(Campo) & "','" & Funciones.sqlEscape(Comparativo) & "','" & Funciones.sqlEscape(DefValue) & "'," & Id_Conf & "," & HelpId & "," & EnvironmentVariable & "); select cast(@@identity as int); ", CONFIG.SystemConnectionString), Integer)
        Catch ex As Exception
            Console.WriteLine("Error en Insert class CLS_Conf_Variables: " & ex.Message)
            Throw ex
        End Try
    End Function

    Public Function Update() As Integer
        Try
            ' Returns @@rowcount. This is 0 when no row has this Id, for example when Id is still
            ' 0 after the parameterless constructor.
            Return CType(Common.DataLayer.DataAccess.SQL.SQLDisconectedSchema.ExecuteScalar("update Conf_Variables set Variable = '" & Funciones.sqlEscape(Variable) & "', Descripcion = '" & Funciones.sqlEscape(Descripcion) & "', Tipo_Dato = '" & Funciones.sqlEscape(Tipo_Dato) & "', TablaDato = '" & Funciones.sqlEscape(TablaDato) & "', Campo = '" & Funciones.sqlEscape(Campo) & "', Comparativo = '" & Funciones.sqlEscape(Comparativo) & "', DefValue = '" & Funciones.sqlEscape(DefValue) & "', Id_Conf = " & Id_Conf & ", HelpId = " & HelpId & ", Tag = " & EnvironmentVariable & " where Id = " & Id & "; select @@rowcount", CONFIG.SystemConnectionString), Integer)
        Catch ex As Exception
            Console.WriteLine("Error en Update class CLS_Conf_Variables: " & ex.Message)
            Throw ex
        End Try
    End Function

    Public Function GetDeleteScript() As String
        Try
            ' Ends with CR LF so that several of these scripts can be joined into one batch, as
            ' Delete does by appending a select.
            Return "delete from Conf_Variables where id = " & Id & "; " & ChrW(13) & ChrW(10)
        Catch ex As Exception
            Dim msg As String = "Error en Delete class CLS_Conf_Variables: " & ex.Message
            Console.WriteLine(msg)
            Throw New Exception(msg)
        End Try
    End Function

    Public Function Delete() As Integer
        Try
            ' Returns the number of rows the delete removed, read through the appended @@rowcount
            ' select.
            Return CType(Common.DataLayer.DataAccess.SQL.SQLDisconectedSchema.ExecuteScalar(GetDeleteScript & "select @@rowcount as n", CONFIG.SystemConnectionString), Integer)
        Catch ex As Exception
            Dim msg As String = "Error en Delete class CLS_Conf_Variables: " & ex.Message
            Console.WriteLine(msg)
            Throw New Exception(msg)
        End Try
    End Function

    ''' <summary>
    ''' Only single quotes are doubled. The % and _ characters in the value pass through, so they
    ''' act as LIKE wildcards in FindBy.
    ''' </summary>
    Private Shared Function EscaparLike(ByVal valor As String) As String
        Return valor.Replace("'", "''")
    End Function

    ''' <summary>
    ''' A property becomes a filter only when it differs from the defaults of a new instance, so a
    ''' zero integer or a blank string can never be searched for. Example: Id_Conf = 3 and Variable
    ''' = "abc" give " where  Id_Conf = 3 and Variable like '%abc%'", because conditions follow the
    ''' fixed order of the checks below, not the order the properties were set.
    ''' </summary>
    Public Shared Function FindBy(ByVal Variable As CLS_Conf_Variablesx) As List(Of CLS_Conf_Variablesx)
        Dim filtros As String = String.Empty
        Try
            If Not Variable Is Nothing Then
                Dim o As New CLS_Conf_Variablesx
                With Variable
                    ' The default instance o supplies the "not set" values: empty strings and zero
                    ' integers. Upper-casing both sides makes the comparison ignore case.
                    If .Campo.Trim.ToUpper <> o.Campo.Trim.ToUpper Then
                        ' Only the first condition goes in without a leading "and". The same
                        ' pattern repeats for every property.
                        If filtros.Trim = String.Empty Then
                            filtros &= " Campo like '%" & EscaparLike(.Campo.Trim) & "%'"
                        Else
                            filtros &= " and Campo like '%" & EscaparLike(.Campo.Trim) & "%'"
                        End If
                    End If
                    If .Comparativo.Trim.ToUpper <> o.Comparativo.Trim.ToUpper Then
                        If filtros.Trim = String.Empty Then
                            filtros &= " Comparativo like '%" & EscaparLike(.Comparativo.Trim) & "%'"
                        Else
                            filtros &= " and Comparativo like '%" & EscaparLike(.Comparativo.Trim) & "%'"
                        End If
                    End If
                    If .DefValue.Trim.ToUpper <> o.DefValue.Trim.ToUpper Then
                        If filtros.Trim = String.Empty Then
                            filtros &= " DefValue like '%" & EscaparLike(.DefValue.Trim) & "%'"
                        Else
                            filtros &= " and DefValue like '%" & EscaparLike(.DefValue.Trim) & "%'"
                        End If
                    End If
                    If .Descripcion.Trim.ToUpper <> o.Descripcion.Trim.ToUpper Then
                        If filtros.Trim = String.Empty Then
                            filtros &= " Descripcion like '%" & EscaparLike(.Descripcion.Trim) & "%'"
                        Else
                            filtros &= " and Descripcion like '%" & EscaparLike(.Descripcion.Trim) & "%'"
                        End If
                    End If
                    If .HelpId <> o.HelpId Then
                        If filtros.Trim = String.Empty Then
                            filtros &= " HelpId = " & .HelpId
                        Else
                            filtros &= " and HelpId = " & .HelpId
                        End If
                    End If
                    If .Id <> o.Id Then
                        If filtros.Trim = String.Empty Then
                            filtros &= " Id = " & .Id
                        Else
                            filtros &= " and Id = " & .Id
                        End If
                    End If
                    If .Id_Conf <> o.Id_Conf Then
                        If filtros.Trim = String.Empty Then
                            filtros &= " Id_Conf = " & .Id_Conf
                        Else
                            filtros &= " and Id_Conf = " & .Id_Conf
                        End If
                    End If
                    If .TablaDato.Trim.ToUpper <> o.TablaDato.Trim.ToUpper Then
                        If filtros.Trim = String.Empty Then
                            ' Unlike the earlier string filters, TablaDato, Tipo_Dato and Variable
                            ' are escaped untrimmed. Surrounding spaces therefore become part of
                            ' the LIKE pattern, even though the comparison above trimmed them.
                            filtros &= " TablaDato like '%" & EscaparLike(.TablaDato) & "%'"
                        Else
                            filtros &= " and TablaDato like '%" & EscaparLike(.TablaDato) & "%'"
                        End If
                    End If
                    If .Tipo_Dato.Trim.ToUpper <> o.Tipo_Dato.Trim.ToUpper Then
                        If filtros.Trim = String.Empty Then
                            filtros &= " Tipo_Dato like '%" & EscaparLike(.Tipo_Dato) & "%'"
                        Else
                            filtros &= " and Tipo_Dato like '%" & EscaparLike(.Tipo_Dato) & "%'"
                        End If
                    End If
                    If .Variable.Trim.ToUpper <> o.Variable.Trim.ToUpper Then
                        If filtros.Trim = String.Empty Then
                            filtros &= " Variable like '%" & EscaparLike(.Variable) & "%'"
                        Else
                            filtros &= " and Variable like '%" & EscaparLike(.Variable) & "%'"
                        End If
                    End If
                    ' With no conditions, no where clause is added, and every Id in the table is
                    ' selected.
                    If filtros.Trim <> String.Empty Then
                        filtros = " where " & filtros
                    End If
                    Dim dt As DataTable = PROCNASA.DataAccess.SqlHelper.ExecuteDatatable("Select Id from Conf_Variables" & filtros, CONFIG.SystemConnectionString)
                    If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
                        Dim lista As New List(Of CLS_Conf_Variablesx)
                        For Each dr As DataRow In dt.Rows
                            If Not IsDBNull(dr("Id")) Then
                                ' Each match is fully reloaded by the Id constructor, which runs
                                ' one more query per row.
                                lista.Add(New CLS_Conf_Variablesx(CType(dr("Id"), Integer)))
                            End If
                        Next
                        ' When nothing matches, control leaves the With block without a Return,
                        ' and the function yields Nothing rather than an empty list.
                        Return lista
                    End If
                End With
            Else
                ' A Nothing filter is rejected; to fetch all rows, pass a new, empty instance
                ' instead.
                Throw New Exception("El objeto Variable no puede ser nulo. ")
            End If
        Catch ex As Exception
            Console.WriteLine("Error en class CLS_Conf_Variables método Find y sus sobrecargas: " & ex.Message)
            Throw ex
        End Try
    End Function

End Class

End Namespace
