' Reads, inserts, updates and deletes rows of the ActiveUsers book, mapping each row to a
' CLS_ActiveUsersEntity. Every public method first asks CLS_MAESTRA, using this instance's
' connection string, for the physical header table name of "ActiveUsers" and stores it in
' m_HeaderTableName. Reads and deletes put that name into SQL run through SqlHelper. Insert and
' Update pass the logical book name to DataLayer.Functions and use the resolved name only as a
' gate. When the lookup returns an empty name, every method skips its work and returns Nothing,
' which is 0 for the Integer results.
Imports System.Data.SqlClient

Imports LORVAVEX.PROCNASA.eBook
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.InternalBooks
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer
Imports LORVAVEX.PROCNASA

Namespace eBook.DataLayer.InternalBooks

    Public Class CLS_ActiveUsersDAL


#Region "Fields"
        ''' <summary>
        ''' Nombre del libro (Tabla)
        ''' </summary>
        ''' <remarks></remarks>
        Public Const m_BookName As String = "ActiveUsers"

        ''' <summary>
        ''' Overwritten at the start of every public method, so it only holds the result of the
        ''' latest lookup. No method relies on a value left by an earlier call.
        ''' </summary>
        Private m_HeaderTableName As String = String.Empty
        ''' <summary>
        ''' Obtiene o establece la cadena de conexion
        ''' </summary>
        ''' <remarks></remarks>
        Public Property ConnectionString As String
#End Region

#Region "Methods"
        ''' <summary>
        ''' The default connection string comes from the global configuration. Callers may replace
        ''' it through ConnectionString before calling any method, since each method builds its
        ''' CLS_MAESTRA from the current value.
        ''' </summary>
        Public Sub New()
            ' A blank or whitespace global string leaves ConnectionString as Nothing, so the
            ' caller must set it before use.
            If Not String.IsNullOrWhiteSpace(LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString) Then
                ConnectionString = LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString
            End If
        End Sub
#End Region

#Region "Read Data Row (GET)"
        ''' <summary>
        ''' Read Data Row (Obtiene un objeto Entidad)
        ''' Obtiene un objeto Entidad a partir de un DataRow
        ''' </summary>
        ''' <param name="Row">DataRow que contiene los datos </param>
        ''' <returns>Un objeto Entidad</returns>
        ''' <remarks></remarks>
        Public Function GetEntityObjects(ByVal Row As DataRow) As CLS_ActiveUsersEntity
            ' Performs its own header-name lookup for every row it maps, so loading a table of N
            ' rows costs N + 1 lookups.
            Try
                Dim MAESTRA = New DataLayer.CLS_MAESTRA() With {.ConnectionString = Me.ConnectionString}
                m_HeaderTableName = MAESTRA.GetHeaderTableName("ActiveUsers")
                ' A row is mapped only when the ActiveUsers book resolves to a table name.
                ' Otherwise Nothing is returned even though the row holds data.
                If Not String.IsNullOrEmpty(m_HeaderTableName) Then
                    Dim ActiveUsersEntity = New CLS_ActiveUsersEntity()
                    With ActiveUsersEntity
                        ' Each column is copied only when it is not DBNull, so a null column
                        ' leaves the entity's default value in place. The row must still contain
                        ' all five columns, or the indexer throws and the error is rewrapped
                        ' below.
                        If Not IsDBNull(Row(BaseEntity.FIELD_ID)) Then
                            .Id = CInt(Row(BaseEntity.FIELD_ID))
                        End If
                        If Not IsDBNull(Row("UsuarioActivo")) Then
                            .UsuarioActivo = CStr(Row("UsuarioActivo"))
                        End If
                        If Not IsDBNull(Row("FechaDeInicio")) Then
                            .FechaDeInicio = CDate(Row("FechaDeInicio"))
                        End If
                        If Not IsDBNull(Row("Seccion")) Then
                            .Seccion = CStr(Row("Seccion"))
                        End If
                        If Not IsDBNull(Row("Id_Captura")) Then
                            ' Id_Captura is read as a Double, so fractional values survive the
                            ' mapping.
                            .IdCaptura = CDbl(Row("Id_Captura"))
                        End If
                    End With
                    Return ActiveUsersEntity
                End If
            Catch ex As Exception
                ' Rethrows as a plain Exception that carries only the original message.
                Throw New Exception(ex.Message)
            End Try
            Return Nothing
        End Function
        ''' <summary>
        ''' Obtiene un listado de Objetos Entidades a partir del contenido de la Tabla
        ''' </summary>
        ''' <returns>Un listado de Objetos Entidades</returns>
        ''' <remarks></remarks>
        Public Function GetEntityObjects() As List(Of CLS_ActiveUsersEntity)
            Try
                Dim MAESTRA = New DataLayer.CLS_MAESTRA() With {.ConnectionString = Me.ConnectionString}

                m_HeaderTableName = MAESTRA.GetHeaderTableName("ActiveUsers")

                If Not String.IsNullOrEmpty(m_HeaderTableName) Then
                    ' Loads the whole table with no filter or ordering.
                    Dim DT_ActiveUsers = PROCNASA.DataAccess.SqlHelper.ExecuteDatatable(String.Format("SELECT * FROM {0}", m_HeaderTableName), Me.ConnectionString)
                    If DT_ActiveUsers IsNot Nothing Then
                        ' An empty table yields Nothing, not an empty list, so callers must test
                        ' for Nothing.
                        If DT_ActiveUsers.Rows.Count > 0 Then
                            Dim ListOfActiveUsers As New List(Of CLS_ActiveUsersEntity)
                            For Each row As DataRow In DT_ActiveUsers.Rows
                                ' Delegates each row to the DataRow overload, which repeats the
                                ' header lookup per row.
                                ListOfActiveUsers.Add(GetEntityObjects(row))
                            Next
                            Return ListOfActiveUsers
                        End If
                    End If
                End If
            Catch ex As Exception
                Throw New Exception(ex.Message)
            End Try
            Return Nothing
        End Function
        ''' <summary>
        ''' Obtiene los detalles del Objeto Entidad a partir del # del Item en la tabla
        ''' </summary>
        ''' <param name="Id"># Item en la tabla </param>
        ''' <returns>Un objeto Entidad</returns>
        ''' <remarks></remarks>
        Public Function GetEntityObjects(ByVal Id As Integer) As CLS_ActiveUsersEntity
            Try
                Dim MAESTRA = New DataLayer.CLS_MAESTRA() With {.ConnectionString = Me.ConnectionString}

                m_HeaderTableName = MAESTRA.GetHeaderTableName("ActiveUsers")

                If Not String.IsNullOrEmpty(m_HeaderTableName) Then
                    ' Id is an Integer, so it is formatted into the WHERE clause as a plain
                    ' number.
                    Dim Dt_ActiveUsers = PROCNASA.DataAccess.SqlHelper.ExecuteDatatable(String.Format("SELECT * FROM {0} WHERE FIELD_ID = {1}", m_HeaderTableName, Id), Me.ConnectionString)
                    If Dt_ActiveUsers IsNot Nothing Then
                        If Dt_ActiveUsers.Rows.Count > 0 Then
                            ' Only the first matching row is mapped.
                            Return GetEntityObjects(Dt_ActiveUsers.Rows(0))
                        End If
                    End If
                End If
            Catch ex As Exception
                ' Unlike the other methods, this rethrows the caught exception object itself
                ' instead of wrapping its message.
                Throw ex
            End Try
            Return Nothing
        End Function
#End Region

#Region "Create (Insert a Data Register)"
        ''' <summary>
        ''' Crea un nuevo registro en la Tabla con los datos del Objeto Entidad y regresa el Id del item creado
        ''' </summary>
        ''' <param name="ActiveUsersEntity">El Objeto Entidad que contiene los datos</param>
        ''' <returns>El Id del registro creado</returns>
        ''' <remarks></remarks>
        Public Function Insert(ByVal ActiveUsersEntity As CLS_ActiveUsersEntity) As Integer
            Try
                Dim MAESTRA = New DataLayer.CLS_MAESTRA() With {.ConnectionString = Me.ConnectionString}

                m_HeaderTableName = MAESTRA.GetHeaderTableName("ActiveUsers")
                ' A Nothing entity skips the insert and reaches Return Nothing, which is 0.
                If ActiveUsersEntity IsNot Nothing Then
                    With ActiveUsersEntity
                        Dim ListOfFieldValue As New List(Of CLS_FieldValues)
                        ListOfFieldValue.Add(New CLS_FieldValues("UsuarioActivo", .UsuarioActivo, DataLayer.ModEnums.FieldType.Texto))
                        ' CStr formats the date with the current culture, so the text sent depends
                        ' on the thread's culture settings.
                        ListOfFieldValue.Add(New CLS_FieldValues("FechaDeInicio", CStr(.FechaDeInicio), DataLayer.ModEnums.FieldType.Fecha))
                        ListOfFieldValue.Add(New CLS_FieldValues("Seccion", .Seccion, DataLayer.ModEnums.FieldType.Texto))
                        ' CStr on the Double also follows the current culture. For example, 12.5
                        ' becomes "12,5" where the decimal separator is a comma.
                        ListOfFieldValue.Add(New CLS_FieldValues("Id_Captura", CStr(.IdCaptura), DataLayer.ModEnums.FieldType.Numero))

                        ' The field list is built before this gate. The insert itself is addressed
                        ' by book name, not by the resolved table name.
                        If Not String.IsNullOrWhiteSpace(m_HeaderTableName) Then
                            ' Id is not among the fields. The returned value is whatever
                            ' InsertinBook reports for the new row.
                            Return DataLayer.Functions.InsertinBook("ActiveUsers", ListOfFieldValue, Nothing, Me.ConnectionString)
                        End If
                    End With
                End If
            Catch ex As Exception
                Throw New Exception(ex.Message)
            End Try
            ' Reached when the entity is Nothing or the table name is blank. Nothing converts to 0
            ' for this Integer function.
            Return Nothing
        End Function
#End Region

#Region "Update"
        ''' <summary>
        ''' Actualiza el registro en la Tabla con los datos del Objeto Entidad y regresa el Id del item
        ''' </summary>
        ''' <param name="ActiveUsersEntity">El Objeto Entidad que contiene los datos</param>
        ''' <returns>El Id del registro actualizado</returns>
        ''' <remarks></remarks>
        Public Function Update(ByVal ActiveUsersEntity As CLS_ActiveUsersEntity) As Integer
            Try
                Dim MAESTRA = New DataLayer.CLS_MAESTRA() With {.ConnectionString = Me.ConnectionString}

                m_HeaderTableName = MAESTRA.GetHeaderTableName("ActiveUsers")
                If ActiveUsersEntity IsNot Nothing Then
                    With ActiveUsersEntity
                        Dim ListOfFieldValue As New List(Of CLS_FieldValues)
                        ListOfFieldValue.Add(New CLS_FieldValues("UsuarioActivo", .UsuarioActivo, DataLayer.ModEnums.FieldType.Texto))
                        ListOfFieldValue.Add(New CLS_FieldValues("FechaDeInicio", CStr(.FechaDeInicio), DataLayer.ModEnums.FieldType.Fecha))
                        ListOfFieldValue.Add(New CLS_FieldValues("Seccion", .Seccion, DataLayer.ModEnums.FieldType.Texto))
                        ListOfFieldValue.Add(New CLS_FieldValues("Id_Captura", CStr(.IdCaptura), DataLayer.ModEnums.FieldType.Numero))

                        If Not String.IsNullOrWhiteSpace(m_HeaderTableName) Then
                            ' The row to change is identified by the entity's Id widened to Long.
                            ' The field list matches Insert exactly, so all four columns are
                            ' overwritten.
                            Return DataLayer.Functions.UpdateinBook("ActiveUsers", ListOfFieldValue, Nothing, CLng(.Id), ConnectionString)
                        End If
                    End With
                End If
            Catch ex As Exception
                Throw New Exception(ex.Message)
            End Try
            ' Returns 0 when the entity is Nothing or the table name is blank.
            Return Nothing
        End Function
#End Region

#Region "Delete (Delete a Data Register)"
        ''' <summary>
        ''' Borra un registro del Objeto Entidad en la Tabla
        ''' </summary>
        ''' <param name="UserName">Nombre de Usuario</param>
        ''' <returns>El Id del item borrado</returns>
        ''' <remarks></remarks>
        Public Function Delete(ByVal UserName As String) As Integer
            Try
                Dim MAESTRA = New DataLayer.CLS_MAESTRA() With {.ConnectionString = Me.ConnectionString}

                m_HeaderTableName = MAESTRA.GetHeaderTableName("ActiveUsers")
                If Not String.IsNullOrEmpty(m_HeaderTableName) Then
                    ' Deletes every row whose UsuarioActivo equals UserName. A Nothing user name
                    ' becomes an empty string, and single quotes are doubled, so O'Neil is sent as
                    ' 'O''Neil'. The OUTPUT clause emits the FIELD_ID of each deleted row, and the
                    ' scalar call keeps a single value from that output.
                    Dim Id As Integer = CInt(PROCNASA.DataAccess.SqlHelper.ExecuteScalar(String.Format("DELETE FROM {0} OUTPUT DELETED.{2} WHERE UsuarioActivo='{1}'", m_HeaderTableName, If(UserName, String.Empty).Replace("'", "''"), BaseEntity.FIELD_ID), Me.ConnectionString, 0))
                    Return Id
                End If
            Catch ex As Exception
                Throw New Exception(ex.Message)
            End Try
            Return Nothing
        End Function

#End Region


#Region "Funciones para HELP MODE"
        ''' <summary>
        ''' Returns the raw ActiveUsers table for help-mode screens. An empty table yields Nothing
        ''' rather than a DataTable with no rows.
        ''' </summary>
        Public Function GetSimpleHelpTable() As DataTable
            Try
                Dim MAESTRA = New DataLayer.CLS_MAESTRA() With {.ConnectionString = Me.ConnectionString}

                m_HeaderTableName = MAESTRA.GetHeaderTableName("ActiveUsers")
                If Not String.IsNullOrEmpty(m_HeaderTableName) Then
                    Dim DT_ActiveUsers = PROCNASA.DataAccess.SqlHelper.ExecuteDatatable(String.Format("SELECT * FROM {0}", m_HeaderTableName), Me.ConnectionString)
                    If DT_ActiveUsers IsNot Nothing Then
                        If DT_ActiveUsers.Rows.Count > 0 Then
                            Return DT_ActiveUsers
                        End If
                    End If
                End If
            Catch ex As Exception
                Throw New Exception(ex.Message)
            End Try
            Return Nothing
        End Function


#End Region

    End Class

End Namespace
