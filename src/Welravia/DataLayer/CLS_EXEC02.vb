Imports System.Text
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.DataAccess
Imports LORVAVEX.MINETRA.CoreFoundation.Welravia.EntityObjects

Namespace Welravia.DataLayer
''' <summary>
''' Persists option-type records (an option type name, a path and an icon) in the [PROC].OPTIONTYPE
''' table and reads them back as CLS_OptionTypeInfo objects. Insert, Update, Delete, GetId and
''' FindBy build SQL text with escaped values, while the two key-based GetEntityObject overloads
''' call the BD_OPTIONTYPE procedure with a filter mode. Every returned row goes through the DataRow
''' overload of GetEntityObject, so its column names (ID, OPTIONTYPE, PATH, ICON) must be present in
''' each result set. All members share the connection string held in _ConnectionString, which must
''' be set before any database call.
''' </summary>
Public Class CLS_EXEC02

#Region "Declarations"
    Private _ConnectionString As String
#End Region

#Region "Constructors"
    ''' <summary>
    ''' Reads the connection string from the global configuration only when that configuration
    ''' exists; otherwise the field stays Nothing until the ConnectionString property is assigned.
    ''' </summary>
    Sub New()
        If Not (PROCNASA.GLOBAL.CONFIG Is Nothing) Then
            _ConnectionString = PROCNASA.GLOBAL.CONFIG.WelraviaConnectionString
        End If
    End Sub

    Sub New(ByVal ConnectionString As String)
        _ConnectionString = ConnectionString
    End Sub

#End Region

#Region "Properties"
    ''' <summary>
    ''' Obtiene o establece el valor de la cadena de conexion a la base de datos
    ''' </summary>
    Public Property ConnectionString As String
        Get
            Return _ConnectionString
        End Get
        Set(ByVal value As String)
            _ConnectionString = value
        End Set
    End Property

#End Region

    ''' <summary>
    ''' Almacena en la base de datos la informacion referente al ejecutable
    ''' </summary>
    Public Function Insert(ByVal ExeConfig As CLS_OptionTypeInfo) As Integer
        Try
            If Not (ExeConfig Is Nothing) Then
                With ExeConfig
                    ' The INSERT and a trailing SELECT @@IDENTITY run as one batch, so the scalar
                    ' result is the identity value generated for the new row.
                    Dim f As String = "    INSERT INTO [PROC].OPTIONTYPE" + _
                   " ([OPTIONTYPE]" + _
                   ",[PATH]" + _
                   ",[ICON])" + _
                   " VALUES" + _
                   " ( '" + PROCNASA.Funciones.sqlEscape(.OptionType) + _
                   "'  ,'" + PROCNASA.Funciones.sqlEscape(.Path) + _
                   "'  ,'" + PROCNASA.Funciones.sqlEscape(.Icon) + "')" + _
                     "  SELECT @@IDENTITY "

                    ' Returning the scalar from a function declared As Integer relies on implicit
                    ' conversion, so the caller receives the new key as an Integer.
                    Return SQL.SQLDisconectedSchema.ExecuteScalar(f, _ConnectionString)
                End With
            Else
                ' This exception is raised inside the Try, so the Catch below wraps it and the
                ' caller sees it prefixed with the generic addition error text.
                Throw New Exception("Se requiere una instancia válida para el ejecutable.")
            End If

        Catch ex As Exception
            ' Every failure is logged to the console and rethrown as a plain Exception that
            ' carries only the message, so the original exception type and stack trace are not
            ' passed to the caller.
            Dim err As String = String.Format("Se presento un error al realizar la adición del elemento {0}.", ex.Message)
            Console.WriteLine(err)
            Throw New Exception(err)
        End Try
    End Function
    ''' <summary>
    ''' Actualiza en la base de datos la informacion del ejecutable
    ''' </summary>
    Public Function Update(ByVal ExeConfig As CLS_OptionTypeInfo) As Integer
        Try
            If Not (ExeConfig Is Nothing) Then
                With ExeConfig
                    ' All three text columns are overwritten, including with empty values, and Id
                    ' is inserted unquoted as the numeric key.
                    Dim f As String = String.Format( _
                           "    UPDATE [PROC].OPTIONTYPE" & _
                           "    SET OPTIONTYPE = '{0}'" & _
                           "   ,  PATH = '{1}'" & _
                           "   ,  ICON = '{2}'" & _
                           "     WHERE OPTIONTYPEID ={3}; SELECT @@ROWCOUNT", _
                           PROCNASA.Funciones.sqlEscape(.OptionType), _
                           PROCNASA.Funciones.sqlEscape(.Path), _
                           PROCNASA.Funciones.sqlEscape(.Icon), _
                           .Id)
                    ' The scalar is @@ROWCOUNT, so the result is 0 when no row has the given Id
                    ' and 1 when a single row was updated.
                    Return SQL.SQLDisconectedSchema.ExecuteScalar(f, _ConnectionString)
                End With
            Else
                Throw New Exception("Se requiere una instancia válida para el ejecutable.")
            End If

        Catch ex As Exception
            Dim err As String = String.Format("Se presento un error al realizar la actualización del elemento {0}.", ex.Message)
            Console.WriteLine(err)
            Throw New Exception(err)
        End Try
    End Function
    ''' <summary>
    ''' Elimina en la base de datos la informacion del ejecutable
    ''' </summary>
    Public Function Delete(ByVal ExeConfig As CLS_OptionTypeInfo) As Integer
        Try
            If Not (ExeConfig Is Nothing) Then
                With ExeConfig
                    ' Only Id is used to choose the row; the other fields of the argument are
                    ' ignored, and the result is again the count of deleted rows.
                    Dim f As String = String.Format("   DELETE [PROC].OPTIONTYPE WHERE OPTIONTYPEID = {0}; SELECT @@ROWCOUNT", .Id)
                    Return SQL.SQLDisconectedSchema.ExecuteScalar(f, _ConnectionString)
                End With
            Else
                Throw New Exception("Se requiere una instancia válida para el ejecutable.")
            End If

        Catch ex As Exception
            Dim err As String = String.Format("Se presento un error al realizar la eliminación del elemento {0}.", ex.Message)
            Console.WriteLine(err)
            Throw New Exception(err)
        End Try
    End Function
    ''' <summary>
    ''' Obtiene un objeto del tipo CLS_OptionTypeInfo cargado con la informacion
    ''' del elemento identificado por el valor del Id suministrado como argumento
    ''' de entrada.
    ''' </summary>
    Public Function GetEntityObject(ByVal Id As Integer) As CLS_OptionTypeInfo
        Dim Result As CLS_OptionTypeInfo = Nothing
        Try

            Dim DT As DataTable
            ' The procedure is called in its 'ID' filter mode; its result must expose the column
            ' names read by the DataRow overload.
            Dim Query As String = String.Format("  EXEC [PROC].[BD_OPTIONTYPE] @FILTER = 'ID',  @ID = {0}", Id)
            DT = SQL.SQLDisconectedSchema.ExecuteDatatable(Query, _ConnectionString)
            ' When no row matches, a new default instance is returned instead of Nothing, so
            ' callers must compare against defaults to detect a miss.
            If Not (DT Is Nothing) AndAlso DT.Rows.Count > 0 Then
                Result = GetEntityObject(DT.Rows(0))
            Else
                Result = New CLS_OptionTypeInfo
            End If
        Catch ex As Exception
            Dim err As String = String.Format("Se presento un error al realizar la obtención del elemento {0}.", ex.Message)
            Console.WriteLine(err)
            Throw New Exception(err)
        End Try
        Return Result
    End Function

    ''' <summary>
    ''' Obtiene un objeto del tipo CLS_OptionTypeInfo cargado con la informacion
    ''' del elemento identificado por el valor de OptionType suministrado como argumento
    ''' de entrada.
    ''' </summary>
    Public Function GetEntityObject(ByVal OptionType As String) As CLS_OptionTypeInfo
        Dim Result As CLS_OptionTypeInfo = Nothing
        Try

            Dim DT As DataTable
            ' Same lookup through the procedure's 'OP' filter, with the option type name quoted
            ' and escaped, and the same default instance on a miss.
            Dim Query As String = String.Format("  EXEC [PROC].[BD_OPTIONTYPE] @FILTER = 'OP',  @OP = '{0}'", PROCNASA.Funciones.sqlEscape(OptionType))
            DT = SQL.SQLDisconectedSchema.ExecuteDatatable(Query, _ConnectionString)
            If Not (DT Is Nothing) AndAlso DT.Rows.Count > 0 Then
                Result = GetEntityObject(DT.Rows(0))
            Else
                Result = New CLS_OptionTypeInfo
            End If
        Catch ex As Exception
            Dim err As String = String.Format("Se presento un error al realizar la obtención del elemento {0}.", ex.Message)
            Console.WriteLine(err)
            Throw New Exception(err)
        End Try
        Return Result
    End Function

    ''' <summary>
    ''' Devuelve un objeto CLS_OptionTypeInfo cargado con la informacion 
    ''' almacenada  en el argumento objeto DataRow
    ''' </summary>
    Public Function GetEntityObject(ByVal Row As DataRow) As CLS_OptionTypeInfo
        Dim Result As CLS_OptionTypeInfo
        Try
            If Not (Row Is Nothing) Then
                Dim Tmp As New CLS_OptionTypeInfo
                With Tmp
                    ' ID is copied only when it is not DBNull, so the default Id stays in place
                    ' for rows without a key.
                    If Not IsDBNull(Row("ID")) Then
                        .Id = Row("ID")
                    End If
                    ' DBNull.ToString yields an empty string, so null text columns become empty
                    ' strings after Trim instead of Nothing.
                    .OptionType = Row("OPTIONTYPE").ToString.Trim
                    .Path = Row("PATH").ToString.Trim
                    .Icon = Row("ICON").ToString.Trim
                End With
                Result = Tmp
            Else
                Throw New Exception("No se ha proporcionado un elemento que pueda ser tomado como origen para la consulta.")
            End If
        Catch ex As Exception
            Dim err As String = String.Format("Se presento un error al realizar la obtención del elemento {0}.", ex.Message)
            Console.WriteLine(err)
            Throw New Exception(err)
        End Try
        Return Result
    End Function

    ''' <summary>
    ''' Obtiene el valor ID de la tabla OptionType para el 
    ''' registro con el valor suministrado en OptionType
    ''' </summary>
    Public Function GetId(ByVal OptionType As String) As Integer
        ' This query selects OPTIONTYPEID directly, not aliased as ID, because only the scalar
        ' value is used.
        Dim sql As String = "  SELECT OPTIONTYPEID FROM [PROC].OPTIONTYPE WHERE OPTIONTYPE = '{0}' "
        Dim f As String = String.Format(sql, PROCNASA.Funciones.sqlEscape(OptionType))
        ' Unlike the other members, this one has no Try block, so database errors reach the caller
        ' unwrapped.
        Return PROCNASA.DataAccess.SqlHelper.ExecuteScalar(f, ConnectionString)
    End Function

    ''' <summary>
    ''' Obtiene un objeto DataTable con la lista de tipo de opciones registrados en la tabla OptionType.
    ''' </summary>
    Public Function GetOptionTypeTable() As DataTable

        ' Only the procedure name is passed, with no filter arguments, and the table is returned
        ' as the helper produces it.
        Dim O As DataTable = PROCNASA.DataAccess.SqlHelper.ExecuteDatatable("[PROC].BD_OPTIONTYPE", _ConnectionString)
        Return O
    End Function
    ''' <summary>
    ''' Obtiene una lista de los 
    ''' elementos que satisfacen las condiciones suministradas 
    ''' en el objeto Executable utilizado como filtro de búsqueda.
    ''' </summary>
    Public Function FindBy(ByVal Executable As CLS_OptionTypeInfo) As List(Of CLS_OptionTypeInfo)
        Dim Result As List(Of CLS_OptionTypeInfo) = Nothing
        Try
            If Not (Executable Is Nothing) Then
                Dim Defaults As New CLS_OptionTypeInfo 'Se utiliza para obtener los valores 
                'por defecto de la clase, se utilizan estos valores para determinar qué campos deben 
                'ser tenidos en cuenta para componer la cláusula WHERE en la consulta
                Dim Sql As New StringBuilder
                With Executable

                    ' A field becomes a filter only when it differs from the default instance,
                    ' ignoring case and surrounding spaces; a field still at its default value
                    ' cannot be searched for, and a Nothing value makes Trim throw, which the
                    ' Catch wraps.
                    If (.Icon.Trim.ToUpper <> Defaults.Icon.Trim.ToUpper) Then
                        Sql.Append(FieldFilter(Sql.ToString, "ICON", .Icon))
                    End If

                    ' The integer Id is passed into FieldFilter's string parameter, so it is
                    ' compared as a quoted literal, for example ID = '5'.
                    If (.Id <> Defaults.Id) Then
                        Sql.Append(FieldFilter(Sql.ToString, "ID", .Id))
                    End If

                    If (.Path.Trim.ToUpper <> Defaults.Path.Trim.ToUpper) Then
                        Sql.Append(FieldFilter(Sql.ToString, "PATH", .Path))
                    End If

                    If (.OptionType.Trim.ToUpper <> Defaults.OptionType.Trim.ToUpper) Then
                        Sql.Append(FieldFilter(Sql.ToString, "OPTIONTYPE", .OptionType))
                    End If
                End With

                ' The WHERE keyword is added only when at least one filter was built, so an
                ' argument left at all defaults returns every row.
                If (Sql.ToString.Trim <> String.Empty) Then
                    Sql = New StringBuilder(String.Format(" WHERE {0} ", Sql.ToString))
                End If

                ' The inner query aliases OPTIONTYPEID as ID, which lets the ID filter and the
                ' DataRow overload's Row("ID") work on this result.
                Dim f As String = String.Format(" SELECT * FROM (SELECT OPTIONTYPEID ID, OPTIONTYPE, PATH, ICON FROM [PROC].OPTIONTYPE) o {0}", Sql)
                Dim Dt As DataTable = PROCNASA.DataAccess.SqlHelper.ExecuteDatatable(f, _ConnectionString)
                ' When nothing matches, Result remains Nothing rather than an empty list.
                If Not (Dt Is Nothing) AndAlso Dt.Rows.Count > 0 Then
                    Dim R As New List(Of CLS_OptionTypeInfo)
                    For Each Row As DataRow In Dt.Rows
                        R.Add(GetEntityObject(Row))
                    Next
                    Result = R
                End If
            Else
                ' A Nothing argument is only logged here, not thrown, so the method returns
                ' Nothing.
                Console.WriteLine("Se requiere una instancia valida del ejecutable.")
            End If
        Catch ex As Exception
            Dim err As String = String.Format("Se presento un error al realizar la obtención del conjunto de elementos que satisfacen la condición suministrada {0}.", ex.Message)
            Console.WriteLine(err)
            Throw New Exception(err)
        End Try
        Return Result
    End Function

    ''' <summary>
    ''' Returns one equality condition for column f, preceded by AND when s, the conditions built so
    ''' far, is not empty. For example, with Icon 'a.png' and Path 'x', the first call returns "
    ''' ICON = 'a.png' " and the second returns " AND  PATH = 'x' ".
    ''' </summary>
    Private Function FieldFilter(ByVal s As String, ByVal f As String, ByVal v As String) As String
        Dim R As New StringBuilder
        If Not String.IsNullOrEmpty(s) Then
            R.Append(" AND ")
        End If
        R.Append(String.Format(" {0} = '{1}' ", f, PROCNASA.Funciones.sqlEscape(v)))
        Return R.ToString
    End Function


End Class
End Namespace
