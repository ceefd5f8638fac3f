' Reads and writes alert configuration records kept in a book table whose physical name is looked
' up at run time through CLS_MAESTRA.GetHeaderTableName using AlertasConfig.BookName. The lookups
' by id and by title, and the full read in VerifyNewAlerts, run a select on that table and pass
' each row to the DataRow overload of GetEntityObject, which is the only place that maps columns
' to CLS_AlertasConfigInfo properties. Insert and Update build a list of CLS_FieldValues and hand
' it to Functions.InsertinBook or UpdateinBook, while Delete and the two listing methods build
' their SQL directly. Every method reads the instance ConnectionString, so it must hold a usable
' connection before any call.
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.PROCNASA
Imports LORVAVEX.MINETRA.CoreFoundation.Common
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.InternalBooks

Namespace eBOOK.DataLayer.InternalBooks

    Public Class CLS_AlertasConfigDAL

        Public Const BookName As String = "eAviso"

        ''' <summary>
        ''' Read by every method in this class; when the global configuration is missing, the
        ''' constructor leaves it Nothing and the caller has to set it.
        ''' </summary>
        Public Property ConnectionString As String


        ''' <summary>
        ''' Copies the system connection string only when the global configuration exists and the
        ''' string is non-empty; otherwise the property keeps its default value.
        ''' </summary>
        Public Sub New()
            If [GLOBAL].CONFIG IsNot Nothing AndAlso _
                Not String.IsNullOrEmpty([GLOBAL].CONFIG.SystemConnectionString) Then
                ConnectionString = [GLOBAL].CONFIG.SystemConnectionString
            End If
        End Sub

        ''' <summary>
        ''' Returns Nothing when no row has this id. It throws when the book's table name cannot be
        ''' resolved, and any failure is rethrown with a Spanish prefix added to the message.
        ''' </summary>
        Public Function GetEntityObject(Id As Integer) As CLS_AlertasConfigInfo
            Dim e As CLS_AlertasConfigInfo = Nothing
            Try
                Dim dal As New CLS_MAESTRA
                dal.ConnectionString = Me.ConnectionString

                Dim TableName As String = dal.GetHeaderTableName(AlertasConfig.BookName)
                If Not (String.IsNullOrEmpty(TableName)) Then
                    ' The id is an Integer, so it is formatted straight into the WHERE clause.
                    ' Only the first returned row is mapped.
                    Dim DT As DataTable = SqlHelper.ExecuteDatatable(String.Format("select * from {0} where " & AlertasConfig.pId & " = {1}", TableName, Id), Me.ConnectionString)
                    If DT IsNot Nothing AndAlso DT.Rows.Count > 0 Then
                        e = GetEntityObject(DT.Rows(0))
                    End If
                Else
                    ' This exception is caught by the Catch below, so the caller sees it wrapped
                    ' in the generic retrieval message.
                    Throw New Exception(String.Format("El Libro {0} no existe en el Sistema", AlertasConfig.BookName))
                End If


            Catch ex As Exception
                Dim message As String = String.Format("Se genero el siguiente Error al obtener el objeto [CLS_AlertasConfigInfo] System.:: {0}", ex.Message)
                System.Console.WriteLine(message)
                Throw New Exception(message)
            End Try
            Return e
        End Function

        ''' <summary>
        ''' Same flow as the id overload, but matches on the title column. If several rows share a
        ''' title, only the first row returned is mapped.
        ''' </summary>
        Public Function GetEntityObject(Titulo As String) As CLS_AlertasConfigInfo
            Dim e As CLS_AlertasConfigInfo = Nothing
            Try
                Dim dal As New CLS_MAESTRA
                dal.ConnectionString = Me.ConnectionString

                Dim TableName As String = dal.GetHeaderTableName(AlertasConfig.BookName)
                If Not (String.IsNullOrEmpty(TableName)) Then
                    ' Single quotes in the title are doubled, so O'Hara becomes O''Hara and stays
                    ' inside the SQL string literal.
                    Dim DT As DataTable = SqlHelper.ExecuteDatatable(String.Format("select * from {0} where {1}='{2}'", TableName, AlertasConfig.ptitulo, Replace(Titulo, "'", "''")), Me.ConnectionString)
                    If DT IsNot Nothing AndAlso DT.Rows.Count > 0 Then
                        e = GetEntityObject(DT.Rows(0))
                    End If
                Else
                    Throw New Exception(String.Format("El Libro {0} no existe en el Sistema", AlertasConfig.BookName))
                End If


            Catch ex As Exception
                Dim message As String = String.Format("Se genero el siguiente Error al obtener el objeto [CLS_AlertasConfigInfo] System.:: {0}", ex.Message)
                System.Console.WriteLine(message)
                Throw New Exception(message)
            End Try
            Return e
        End Function

        ''' <summary>
        ''' Maps one row to a new CLS_AlertasConfigInfo. A column holding DBNull is skipped, so that
        ''' property keeps its default value. A Nothing row throws. When a lookup overload calls
        ''' this method, an error here is wrapped twice and carries the prefix twice.
        ''' </summary>
        Public Function GetEntityObject(Row As DataRow) As CLS_AlertasConfigInfo
            Dim e As CLS_AlertasConfigInfo
            Try
                If Row IsNot Nothing Then
                    Dim AvisoConfigin As New CLS_AlertasConfigInfo
                    With AvisoConfigin
                        If Not (IsDBNull(Row(AlertasConfig.pId))) Then
                            ' Assignments rely on implicit conversion from the row's Object
                            ' values, so a column whose type does not fit its property throws an
                            ' exception, which is then wrapped.
                            .Id = Row(AlertasConfig.pId)
                        End If

                        If Not (IsDBNull(Row(AlertasConfig.pActivo))) Then
                            .Activo = Row(AlertasConfig.pActivo)
                        End If

                        If Not (IsDBNull(Row(AlertasConfig.pIdProceso))) Then
                            .IdProceso = Row(AlertasConfig.pIdProceso)
                        End If

                        If Not (IsDBNull(Row(AlertasConfig.pInstrucciones))) Then
                            .Instrucciones = Row(AlertasConfig.pInstrucciones)
                        End If

                        If Not (IsDBNull(Row(AlertasConfig.ptitulo))) Then
                            .Titulo = Row(AlertasConfig.ptitulo)
                        End If

                        If Not (IsDBNull(Row(AlertasConfig.pValor))) Then
                            .Valor = Row(AlertasConfig.pValor)
                        End If


                    End With
                    e = AvisoConfigin
                Else
                    Throw New Exception("El objeto DataRow esta vacio")
                End If
            Catch ex As Exception
                Dim message As String = String.Format("Se genero el siguiente Error al obtener el objeto [CLS_AlertasConfigInfo] System.:: {0}", ex.Message)
                System.Console.WriteLine(message)
                Throw New Exception(message)
            End Try
            Return e
        End Function

        ''' <summary>
        ''' Unlike the other lookups, this has no Try block, so errors reach the caller unwrapped.
        ''' </summary>
        Public Function GetId(titulo As String) As Integer
            Dim Id As Integer
            Dim dal As New CLS_MAESTRA
            dal.ConnectionString = Me.ConnectionString

            Dim TableName As String = dal.GetHeaderTableName(AlertasConfig.BookName)
            If Not (String.IsNullOrEmpty(TableName)) Then
                ' MIN picks the lowest id among rows sharing the title, e.g. ids 7 and 3 give 3.
                ' When nothing matches, MIN returns NULL, the check below skips the assignment,
                ' and the method returns 0.
                Dim sql = String.Format("SELECT MIN(" & AlertasConfig.pId & ") FROM {0} WHERE {1}='{2}'", TableName, AlertasConfig.ptitulo, Replace(titulo, "'", "''"))
                Dim Result = SqlHelper.ExecuteScalar(sql, Me.ConnectionString)
                If Result IsNot Nothing AndAlso Not IsDBNull(Result) Then
                    Id = Result
                End If
            Else
                Throw New Exception(String.Format("El Libro {0} no existe en el Sistema", AlertasConfig.BookName))
            End If
            Return Id
        End Function

        ''' <summary>
        ''' Passes no id, so the key comes from InsertinBook. The result is whatever that call
        ''' returns.
        ''' </summary>
        Public Function Insert(AvisoConfig As CLS_AlertasConfigInfo) As Integer
            Dim Affected As Integer

            Try

                If AvisoConfig IsNot Nothing Then
                    With AvisoConfig
                        Dim Fields As New List(Of CLS_FieldValues)
                        ' Activo is stored as 1 or 0 even though it is tagged Texto.
                        ' GetActiveAlerts depends on the value 1 when it filters.
                        Fields.Add(New CLS_FieldValues(AlertasConfig.pActivo, IIf(.Activo, 1, 0), FieldType.Texto))
                        Fields.Add(New CLS_FieldValues(AlertasConfig.pIdProceso, .IdProceso, FieldType.Numero))
                        Fields.Add(New CLS_FieldValues(AlertasConfig.pInstrucciones, .Instrucciones, FieldType.Texto))
                        Fields.Add(New CLS_FieldValues(AlertasConfig.ptitulo, .Titulo, FieldType.Texto))
                        Fields.Add(New CLS_FieldValues(AlertasConfig.pValor, .Valor, FieldType.Texto))

                        Affected = Functions.InsertinBook(AlertasConfig.BookName, Fields, Nothing, Me.ConnectionString)
                    End With
                Else
                    Throw New Exception("La variable 'AvisoConfig' (CLS_AvisoConfigInfo) no ha sido establecida como un objeto")
                End If

            Catch ex As Exception
                Dim message As String = String.Format("Se genero el siguiente Error al Insertar la configuración de alertas {0}", ex.Message)
                System.Console.WriteLine(message)
                Throw New Exception(message)
            End Try
            Return Affected
        End Function

        Public Function Update(AvisoConfig As CLS_AlertasConfigInfo) As Integer
            Dim Affected As Integer

            Try

                If AvisoConfig IsNot Nothing Then
                    With AvisoConfig
                        Dim Fields As New List(Of CLS_FieldValues)
                        Fields.Add(New CLS_FieldValues(AlertasConfig.pActivo, IIf(.Activo, 1, 0), FieldType.Texto))
                        ' Id is both sent as a field and passed as the record key below, so the
                        ' object must carry the id of an existing row.
                        Fields.Add(New CLS_FieldValues(AlertasConfig.pId, .Id, FieldType.Numero))
                        Fields.Add(New CLS_FieldValues(AlertasConfig.pIdProceso, .IdProceso, FieldType.Numero))
                        Fields.Add(New CLS_FieldValues(AlertasConfig.pInstrucciones, .Instrucciones, FieldType.Texto))
                        Fields.Add(New CLS_FieldValues(AlertasConfig.ptitulo, .Titulo, FieldType.Texto))
                        Fields.Add(New CLS_FieldValues(AlertasConfig.pValor, .Valor, FieldType.Texto))


                        Affected = Functions.UpdateinBook(AlertasConfig.BookName, Fields, Nothing, .Id, Me.ConnectionString)
                    End With
                Else
                    Throw New Exception("La variable 'AvisoConfig' (CLS_AvisoConfigInfo) no ha sido establecida como un objeto")
                End If

            Catch ex As Exception
                Dim message As String = String.Format("Se genero el siguiente Error al Actualizar la configuración de la Alerta {0}", ex.Message)
                System.Console.WriteLine(message)
                Throw New Exception(message)
            End Try
            Return Affected
        End Function

        ''' <summary>
        ''' With no Try block and no table-name check, an unresolved table makes this return 0
        ''' without an error, where other methods throw.
        ''' </summary>
        Public Function Delete(AvisoId As Integer) As Integer
            Dim Affected As Integer


            Dim dal As New CLS_MAESTRA
            dal.ConnectionString = Me.ConnectionString

            Dim TableName As String = dal.GetHeaderTableName(AlertasConfig.BookName)
            If Not (String.IsNullOrEmpty(TableName)) Then
                ' The batch deletes the row, then selects @@ROWCOUNT, so ExecuteScalar returns the
                ' number of rows deleted: 0 when the id is absent, 1 for a single match.
                Dim sql = String.Format("DELETE FROM {0} WHERE {1}={2}; SELECT @@ROWCOUNT", TableName, AlertasConfig.pId, AvisoId)
                Affected = SqlHelper.ExecuteScalar(sql, Me.ConnectionString)
            End If


            Return Affected
        End Function

        Public Function GetSimpleHelpTable() As DataTable

            Dim dal As New CLS_MAESTRA
            dal.ConnectionString = Me.ConnectionString

            Dim TableName As String = dal.GetHeaderTableName(AlertasConfig.BookName)

            ' Aliases the columns as Id, Titulo and Valor, so callers bind to these names and not
            ' to the physical column names. The ORDER BY uses the alias, which puts the newest ids
            ' first.
            Dim sql As String = String.Format("SELECT {0} as Id,{1} as Titulo,{2} as Valor from {3} ORDER BY Id DESC", AlertasConfig.pId _
                                       , AlertasConfig.ptitulo _
                                       , AlertasConfig.pValor _
                                       , TableName)

            Return SqlHelper.ExecuteDatatable(sql, Me.ConnectionString)

        End Function

        Public Function GetActiveAlerts() As DataTable

            Dim dal As New CLS_MAESTRA
            dal.ConnectionString = Me.ConnectionString

            Dim TableName As String = dal.GetHeaderTableName(AlertasConfig.BookName)

            ' Returns only rows whose active column equals 1 (as written by Insert and Update),
            ' sorted by title.
            Dim sql As String = String.Format("SELECT {0} as Id,{1} as Titulo,{2} as Valor from {3} WHERE " & AlertasConfig.pActivo & "=1 ORDER BY Titulo ASC", AlertasConfig.pId _
                                       , AlertasConfig.ptitulo _
                                       , AlertasConfig.pValor _
                                       , TableName)

            Return SqlHelper.ExecuteDatatable(sql, Me.ConnectionString)

        End Function

        ''' <summary>
        ''' Returns every configuration row, active or not, as entity objects. When the table is
        ''' empty it returns Nothing, not an empty list, so callers must check for Nothing.
        ''' </summary>
        Public Function VerifyNewAlerts() As List(Of CLS_AlertasConfigInfo)
            Dim Aviso As List(Of CLS_AlertasConfigInfo) = Nothing

            Try
                Dim Avisos As New List(Of CLS_AlertasConfigInfo)
                Dim AvisoInfo As New CLS_AlertasConfigInfo

                Dim dal As New CLS_MAESTRA
                dal.ConnectionString = Me.ConnectionString

                Dim TableName As String = dal.GetHeaderTableName(AlertasConfig.BookName)
                If Not (String.IsNullOrEmpty(TableName)) Then
                    Dim sql = String.Format("SELECT * From {0}", TableName)
                    Dim DT As DataTable = SqlHelper.ExecuteDatatable(sql, Me.ConnectionString)
                    If DT IsNot Nothing AndAlso DT.Rows.Count > 0 Then
                        For Each Row As DataRow In DT.Rows
                            ' GetEntityObject creates a new object on each call, so each list
                            ' entry is distinct even though the same variable is reused.
                            AvisoInfo = GetEntityObject(Row)
                            Avisos.Add(AvisoInfo)
                        Next
                        Aviso = Avisos
                    End If
                Else
                    Throw New Exception(String.Format("El Libro {0} no existe en el Sistema", AlertasConfig.BookName))
                End If

            Catch ex As Exception
                ' Rethrows with only the message, which drops the original exception type and
                ' stack trace.
                Throw New Exception(ex.Message)
            End Try
            Return Aviso
        End Function


    End Class

End Namespace
