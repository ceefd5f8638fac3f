' Reads and writes account records of the RecepcionPagosCuenta book and maps rows to
' CLS_CuentaPagoInfo objects. Most readers first ask CLS_MAESTRA for the book's header table name
' and either skip the query or fail when none is found. Writes instead pass typed field lists to
' Functions.InsertinBook and UpdateinBook, keyed by the book name. GetCuentaByDescripcion works
' differently: it builds a three-part query, runs it through SQLDisconectedSchema and returns an
' empty string on any failure.
Imports System.Data
Imports System.Text
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.DataAccess.SQL
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.Facturak
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer
Imports LORVAVEX.PROCNASA
Imports LORVAVEX.PROCNASA.DataAccess

Namespace eBook.DataLayer.Facturak
Public Class CLS_CuentaPagoDAL

#Region "CONSTANTES"

    ''' <summary>
    ''' Book name used both to resolve the header table and as the target of the insert and update
    ''' helpers.
    ''' </summary>
    Public Const BookName As String = "RecepcionPagosCuenta"

#End Region

#Region " Ctors "

    ''' <summary>
    ''' Leaves ConnectionString as Nothing unless the global configuration holds a non-empty system
    ''' connection string.
    ''' </summary>
    Public Sub New()
        If [GLOBAL].CONFIG IsNot Nothing Then
            If Not String.IsNullOrEmpty([GLOBAL].CONFIG.SystemConnectionString) Then
                Me.ConnectionString = [GLOBAL].CONFIG.SystemConnectionString
            End If
        End If
    End Sub

#End Region

#Region "METODOS "

    ''' <summary>
    ''' Searches the header table by the Clave column, treating a Nothing code as an empty string;
    ''' returns Nothing when the table name cannot be resolved or no row matches.
    ''' </summary>
    Public Function GetEntityObject(Code As String) As CLS_CuentaPagoInfo
        Dim result As CLS_CuentaPagoInfo = Nothing
        Dim headertable As String = (New CLS_MAESTRA() With {.ConnectionString = Me.ConnectionString}).GetHeaderTableName(BookName)
        If Not String.IsNullOrEmpty(headertable) Then
            Dim dt As DataTable = SqlHelper.ExecuteDatatable(String.Format(ConnectorStringSql.GETITEMINBOOK_FORMAT, headertable, "Clave", If(Code, String.Empty).Replace("'", "''")), Me.ConnectionString)
            If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
                result = getEntityObjectFromDataRow(dt.Rows(0))
            End If
        End If
        Return result
    End Function

    ''' <summary>
    ''' Transforma una fila de datos en un entity object
    ''' </summary>
    ''' <param name="row">datarow con los datos a transformar en entity object</param>
    Private Function getEntityObjectFromDataRow(row As DataRow) As CLS_CuentaPagoInfo
        Dim item As CLS_CuentaPagoInfo = Nothing
        If row IsNot Nothing Then
            item = New CLS_CuentaPagoInfo
            With item
                .Clave = row.Item("Clave").ToString.Trim
                .CuentaContable = row.Item("CuentaContable").ToString.Trim
                .Descripcion = row.Item("Descripcion").ToString.Trim
                ' When CONSECUTIVO is null, Id is left unset, and Update would pass that value as
                ' the record to change.
                If Not IsDBNull(row.Item("CONSECUTIVO")) Then .Id = CInt(row.Item("CONSECUTIVO"))
            End With
        End If
        Return item
    End Function

    ''' <summary>
    ''' Returns False without querying when the header table cannot be resolved; otherwise returns
    ''' True only when the count query yields more than zero.
    ''' </summary>
    Public Function TieneRegistros() As Boolean
        Dim result As Boolean
        Dim headertable As String = (New CLS_MAESTRA() With {.ConnectionString = Me.ConnectionString}).GetHeaderTableName(BookName)
        If Not String.IsNullOrEmpty(headertable) Then
            Dim count As Integer = CType(SqlHelper.ExecuteScalar(String.Format(ConnectorStringSql.COUNTCONSULT, headertable), Me.ConnectionString), Integer)
            result = count > 0
        End If
        Return result
    End Function

    ''' <summary>
    ''' Returns the CuentaManifiesto value of the first matching row as an Object. An empty result
    ''' and any exception both fall through to String.Empty, so callers cannot tell a miss from an
    ''' error.
    ''' </summary>
    Public Function GetCuentaByDescripcion(Descripcion As String) As Object
        Dim result As Object
        Try
            Dim builder As New StringBuilder
            builder.AppendLine(String.Format(ConnectorStringSql.QUERY_CUENTAS_BASE_HEADER))
            builder.AppendLine(String.Format(ConnectorStringSql.QUERY_CUENTAS_DESCRIPCION_WHERE, If(Descripcion, String.Empty).Replace("'", "''")))
            builder.AppendLine(String.Format(ConnectorStringSql.QUERY_CUENTAS_EXEC))
            Dim dtCuenta As DataTable = SQLDisconectedSchema.ExecuteDatatable(builder.ToString, Me.ConnectionString)
            If dtCuenta IsNot Nothing And dtCuenta.Rows.Count > 0 Then
                result = dtCuenta.Rows(0).Item("CuentaManifiesto")
                Return result
            End If
        Catch
        End Try
        result = String.Empty
        Return result
    End Function

    ''' <summary>
    ''' Sends Clave, Descripcion and CuentaContable with their field types and returns whatever
    ''' InsertinBook returns.
    ''' </summary>
    Public Function Insert(ByVal CuentaPagoInfo As CLS_CuentaPagoInfo) As Integer
        Dim lstFv As New Generic.List(Of CLS_FieldValues)
        With CuentaPagoInfo
            lstFv.Add(New CLS_FieldValues("Clave", .Clave, ModEnums.FieldType.Clave))
            lstFv.Add(New CLS_FieldValues("Descripcion", .Descripcion, ModEnums.FieldType.Texto))
            lstFv.Add(New CLS_FieldValues("CuentaContable", .CuentaContable, ModEnums.FieldType.Clave))
        End With
        Return Functions.InsertinBook(BookName, lstFv, Nothing, Me.ConnectionString)
    End Function

    ''' <summary>
    ''' Clave is left out of the field list, so an update never changes the key; the record is
    ''' chosen by the Id read from CONSECUTIVO.
    ''' </summary>
    Public Function Update(ByVal CuentaPagoInfo As CLS_CuentaPagoInfo) As Integer
        Dim lstFv As New Generic.List(Of CLS_FieldValues)
        With CuentaPagoInfo
            lstFv.Add(New CLS_FieldValues("Descripcion", .Descripcion, ModEnums.FieldType.Texto))
            lstFv.Add(New CLS_FieldValues("CuentaContable", .CuentaContable, ModEnums.FieldType.Clave))
        End With
        Return Functions.UpdateinBook(BookName, lstFv, Nothing, CuentaPagoInfo.Id, Me.ConnectionString)
    End Function

    ''' <summary>
    ''' Unlike the other readers, a missing header table raises an exception naming the book instead
    ''' of returning an empty result.
    ''' </summary>
    Public Function GetSimpleHelpTable() As DataTable
        Dim headertable As String = (New CLS_MAESTRA() With {.ConnectionString = Me.ConnectionString}).GetHeaderTableName(BookName)
        If Not String.IsNullOrEmpty(headertable) Then
            Return SqlHelper.ExecuteDatatable(String.Format(ConnectorStringSql.GETSIMPLEHELPTABLE, "CONSECUTIVO", "Clave", "Descripcion", "CuentaContable", headertable), Me.ConnectionString)
        Else
            Throw New Exception(String.Format(ConnectorStringSql.NONEXISTINGBOOK, BookName))
        End If
    End Function


#End Region

#Region " Properties "

    ''' <summary>
    ''' Nos permite definir el string de configuracion que le daremos al objeto para conectar con los datos.
    ''' </summary>
    Public Property ConnectionString() As String

#End Region
End Class
End Namespace
