Imports LORVAVEX.MINETRA.CoreFoundation.DORVOVIK.EntityObjects
Imports LORVAVEX.MINETRA.CoreFoundation.CHK_NET
Imports LORVAVEX.PROCNASA
Imports LORVAVEX.PROCNASA.BusinessLayer

Namespace DORVOVIK.DataLayer

    ''' <summary>
    ''' Maps rows of the USUARIOS table to CLS_UserInfo objects and back. SQL text is built by
    ''' string formatting and run through DataAccess.SqlHelper against the connection string held by
    ''' the instance. Every public method catches any exception, writes a Spanish message with the
    ''' method name and the original message to the console, and throws a new plain Exception
    ''' carrying that text.
    ''' </summary>
    Public Class CLS_User

#Region "Constructores"

        ''' <summary>
        ''' Takes the connection string from [GLOBAL].CONFIG.PassConnectionString. When CONFIG is
        ''' Nothing the field stays Nothing and every later query is handed Nothing, so the global
        ''' configuration must be loaded before this constructor runs, or the ConnectionString
        ''' property must be set afterwards.
        ''' </summary>
        Public Sub New()
            If [GLOBAL].CONFIG IsNot Nothing Then _ConnectionString = [GLOBAL].CONFIG.PassConnectionString
        End Sub

        ''' <summary>
        ''' Stores the given string unchanged, without checking it for Nothing or emptiness.
        ''' </summary>
        Public Sub New(ConnectionString As String)
            _ConnectionString = ConnectionString
        End Sub

#End Region
        ''' <summary>
        ''' Auto-implemented property whose backing field is _ConnectionString; each query reads
        ''' that field when it runs, so assigning the property redirects every later call on this
        ''' instance.
        ''' </summary>
        Public Property ConnectionString As String
#Region "Metodos"

        ''' <summary>
        ''' Looks up one user by primary key. The Integer is formatted straight into the WHERE
        ''' clause, only the first returned row is mapped through the DataRow overload, and Nothing
        ''' comes back when no row matches. An error raised inside the row overload is wrapped
        ''' twice, so its text carries the 'Ha ocurrido un error' prefix two times.
        ''' </summary>
        Public Function GetEntityObject(Id As Integer) As CLS_UserInfo
            Dim User As CLS_UserInfo = Nothing
            Try

                Dim Dt As DataTable = DataAccess.SqlHelper.ExecuteDatatable(String.Format("SELECT * FROM USUARIOS WHERE ID_USUARIOS={0}", Id), _ConnectionString)

                If Dt IsNot Nothing AndAlso Dt.Rows.Count > 0 Then
                    User = GetEntityObject(Dt.Rows.Item(0))
                End If

            Catch ex As Exception
                Dim Message As String = String.Format("Ha ocurrido un error ejecutando el método ""GetEntityObject"" de la clase 'CLS_User'. {0}", ex.Message)
                Console.WriteLine(Message)
                ' Callers see only System.Exception and the message text, whatever the underlying
                ' error type was.
                Throw New Exception(Message)
            End Try
            Return User
        End Function

        ''' <summary>
        ''' Looks up by LOGIN_USUARIOS instead of the ID. UserName goes through Funciones.sqlEscape
        ''' before being placed inside single quotes, and like the Id overload this maps only the
        ''' first matching row and returns Nothing when none match.
        ''' </summary>
        Public Function GetEntityObject(UserName As String) As CLS_UserInfo
            Dim User As CLS_UserInfo = Nothing
            Try

                Dim Dt As DataTable = DataAccess.SqlHelper.ExecuteDatatable(String.Format("SELECT * FROM USUARIOS WHERE {0}='{1}'", "LOGIN_USUARIOS", Funciones.sqlEscape(UserName)), _ConnectionString)

                If Dt IsNot Nothing AndAlso Dt.Rows.Count > 0 Then
                    User = GetEntityObject(Dt.Rows.Item(0))
                End If

            Catch ex As Exception
                Dim Message As String = String.Format("Ha ocurrido un error ejecutando el método ""GetEntityObject"" de la clase 'CLS_User'. {0}", ex.Message)
                Console.WriteLine(Message)
                Throw New Exception(Message)
            End Try
            Return User
        End Function

        ''' <summary>
        ''' Copies one USUARIOS row into a new CLS_UserInfo. Text columns go through ToString.Trim,
        ''' so a DBNull becomes an empty string; other columns are assigned only when not DBNull,
        ''' leaving CLS_UserInfo's own default otherwise, and are converted to the property type at
        ''' run time. Row(name) throws for a missing column, so a row from GetSimpleHelpTable's
        ''' narrower query cannot be passed here.
        ''' </summary>
        Public Function GetEntityObject(Row As DataRow) As CLS_UserInfo
            Try

                If Row IsNot Nothing Then

                    Dim User = New CLS_UserInfo

                    With User
                        If Not IsDBNull(Row("ID_JEFE")) Then .ChiefId = Row("ID_JEFE")
                        .Code = Row("CODIGO_USUARIOS").ToString.Trim
                        .Days = Row("DIAS_USUARIOS").ToString.Trim
                        .Email = Row("EMAIL_USUARIOS").ToString.Trim
                        If Not IsDBNull(Row("DIA_FINAL")) Then .FinalDay = Row("DIA_FINAL")
                        ' The hour columns must also pass IsDate; a non-null value that does not
                        ' parse as a date is skipped rather than raising a conversion error.
                        If Not IsDBNull(Row("HORA_FINAL")) AndAlso IsDate(Row("HORA_FINAL")) Then .FinalHour = Row("HORA_FINAL")
                        If Not IsDBNull(Row("ID_USUARIOS")) Then .Id = Row("ID_USUARIOS")
                        If Not IsDBNull(Row("DIA_INICIAL")) Then .InitialDay = Row("DIA_INICIAL")
                        If Not IsDBNull(Row("HORA_INICIAL")) AndAlso IsDate(Row("HORA_INICIAL")) Then .InitialHour = Row("HORA_INICIAL")
                        .Initials = Row("INICIALES_USUARIOS").ToString.Trim
                        If Not IsDBNull(Row("NIVEL_USUARIOS")) Then .Level = Row("NIVEL_USUARIOS")
                        .Login = Row("LOGIN_USUARIOS").ToString.Trim
                        .Name = Row("NOMBRE_USUARIOS").ToString.Trim
                        ' The stored password is decoded with Funciones.Decodifica_ on read;
                        ' GetInsertScript and GetUpdateScript apply Funciones.Codifica_ when
                        ' writing it back.
                        .Password = Funciones.Decodifica_(Row("CLAVE_USUARIOS").ToString.Trim)
                        If Not IsDBNull(Row("ID_PUESTOS")) Then .PositionId = Row("ID_PUESTOS")
                        ' UseMail is set only when USAR_MAIL equals 1; a 0, any other number or
                        ' DBNull leaves the default from CLS_UserInfo.
                        If Not IsDBNull(Row("USAR_MAIL")) AndAlso Row("USAR_MAIL") = 1 Then .UseMail = True
                    End With
                    Return User
                Else
                    ' A Nothing row is reported by throwing, which the Catch below wraps again
                    ' with the method prefix.
                    Throw New Exception("No se ha especificado un objeto de la clase usuario.")
                End If
            Catch ex As Exception
                Dim Message As String = String.Format("Ha ocurrido un error ejecutando el método ""GetEntityObject"" de la clase 'CLS_User'. {0}", ex.Message)
                Console.WriteLine(Message)
                Throw New Exception(Message)
            End Try
            Return Nothing
        End Function

        ''' <summary>
        ''' Builds an INSERT for 15 columns, listing names and values in the same order. ID_USUARIOS
        ''' is not supplied; Insert reads the new value back with SCOPE_IDENTITY. Numeric properties
        ''' are written unquoted, text properties are escaped and single-quoted, and the two hour
        ''' properties are formatted as HH:mm:ss.
        ''' </summary>
        Public Function GetInsertScript(User As CLS_UserInfo) As String

            Try

                If User IsNot Nothing Then

                    With New System.Text.StringBuilder

                        ' Column names are appended three per line, and each value line below
                        ' fills the same three positions, so a column added here needs its value
                        ' at the matching place.
                        .Append(String.Format("INSERT INTO USUARIOS ({0},{1},{2}", "ID_JEFE", "CODIGO_USUARIOS", "DIAS_USUARIOS"))
                        .Append(String.Format(",{0},{1},{2}", "EMAIL_USUARIOS", "DIA_FINAL", "HORA_FINAL"))
                        .Append(String.Format(",{0},{1},{2}", "DIA_INICIAL", "HORA_INICIAL", "INICIALES_USUARIOS"))
                        .Append(String.Format(",{0},{1},{2}", "NIVEL_USUARIOS", "LOGIN_USUARIOS", "NOMBRE_USUARIOS"))
                        .Append(String.Format(",{0},{1},{2})", "CLAVE_USUARIOS", "ID_PUESTOS", "USAR_MAIL"))
                        .Append(String.Format(" VALUES({0}, '{1}', '{2}'", User.ChiefId, Funciones.sqlEscape(User.Code), Funciones.sqlEscape(User.Days)))
                        ' For example, a FinalDay of 5 and a FinalHour of 14:05 produce the
                        ' fragment 5, '14:05:00' after the quoted email.
                        .Append(String.Format(",'{0}', {1}, '{2}'", Funciones.sqlEscape(User.Email), User.FinalDay, Format(User.FinalHour, "HH:mm:ss")))
                        .Append(String.Format(",{0}, '{1}', '{2}'", User.InitialDay, Format(User.InitialHour, "HH:mm:ss"), Funciones.sqlEscape(User.Initials)))
                        .Append(String.Format(",{0}, '{1}', '{2}'", User.Level, Funciones.sqlEscape(User.Login), Funciones.sqlEscape(User.Name)))
                        ' UseMail becomes the literal 1 or 0 through IIf, and this segment closes
                        ' the VALUES parenthesis opened above.
                        .Append(String.Format(",'{0}', {1}, {2})", Funciones.Codifica_(Funciones.sqlEscape(User.Password)), User.PositionId, IIf(User.UseMail, 1, 0)))

                        Return .ToString

                    End With

                Else
                    Throw New Exception("No se ha especificado un objeto de la clase usuario.")
                End If
            Catch ex As Exception
                Dim Message As String = String.Format("Ha ocurrido un error ejecutando el método ""GetInsertScript"" de la clase 'CLS_User'. {0}", ex.Message)
                Console.WriteLine(Message)
                Throw New Exception(Message)
            End Try

        End Function

        ''' <summary>
        ''' Writes every column except ID_USUARIOS, with the same quoting and formatting as
        ''' GetInsertScript, and targets the row whose ID_USUARIOS equals User.Id. All fields are
        ''' overwritten, so the object should be fully loaded first, for instance through
        ''' GetEntityObject. There is no Nothing check: a Nothing User fails on the first property
        ''' read and reaches the Catch.
        ''' </summary>
        Public Function GetUpdateScript(User As CLS_UserInfo) As String

            Try

                With New System.Text.StringBuilder

                    .Append(String.Format("UPDATE USUARIOS SET {0}={1}", "ID_JEFE", User.ChiefId))
                    .Append(String.Format(", {0}='{1}'", "CODIGO_USUARIOS", Funciones.sqlEscape(User.Code)))
                    .Append(String.Format(", {0}='{1}'", "DIAS_USUARIOS", Funciones.sqlEscape(User.Days)))
                    .Append(String.Format(", {0}='{1}'", "EMAIL_USUARIOS", Funciones.sqlEscape(User.Email)))
                    .Append(String.Format(", {0}={1}", "DIA_FINAL", User.FinalDay))
                    .Append(String.Format(", {0}='{1}'", "HORA_FINAL", Format(User.FinalHour, "HH:mm:ss")))
                    .Append(String.Format(", {0}={1}", "DIA_INICIAL", User.InitialDay))
                    .Append(String.Format(", {0}='{1}'", "HORA_INICIAL", Format(User.InitialHour, "HH:mm:ss")))
                    .Append(String.Format(", {0}='{1}'", "INICIALES_USUARIOS", Funciones.sqlEscape(User.Initials)))
                    .Append(String.Format(", {0}={1}", "NIVEL_USUARIOS", User.Level))
                    .Append(String.Format(", {0}='{1}'", "LOGIN_USUARIOS", Funciones.sqlEscape(User.Login)))
                    .Append(String.Format(", {0}='{1}'", "NOMBRE_USUARIOS", Funciones.sqlEscape(User.Name)))
                    .Append(String.Format(", {0}='{1}'", "CLAVE_USUARIOS", Funciones.Codifica_(Funciones.sqlEscape(User.Password))))
                    .Append(String.Format(", {0}={1}", "ID_PUESTOS", User.PositionId))
                    .Append(String.Format(", {0}={1}", "USAR_MAIL", IIf(User.UseMail, 1, 0)))
                    ' An Id that matches no row makes the UPDATE change nothing.
                    .Append(String.Format(" WHERE {0}={1}", "ID_USUARIOS", User.Id))
                    Return .ToString

                End With

            Catch ex As Exception
                Dim Message As String = String.Format("Ha ocurrido un error ejecutando el método ""GetUpdateScript"" de la clase 'CLS_User'. {0}", ex.Message)
                Console.WriteLine(Message)
                Throw New Exception(Message)
            End Try

        End Function

        ''' <summary>
        ''' Sends the INSERT and SELECT SCOPE_IDENTITY() as one batch through ExecuteScalar,
        ''' returning the identity value created by this INSERT, converted to Integer.
        ''' </summary>
        Public Function Insert(User As CLS_UserInfo) As Integer
            Try

                If User IsNot Nothing Then
                    Return DataAccess.SqlHelper.ExecuteScalar(String.Format("{0}; SELECT SCOPE_IDENTITY();", GetInsertScript(User)), _ConnectionString)
                Else
                    Throw New Exception("No se ha especificado un objeto de la clase usuario.")
                End If

            Catch ex As Exception
                Dim Message As String = String.Format("Ha ocurrido un error ejecutando el método ""Insert"" de la clase 'CLS_User'. {0}", ex.Message)
                Console.WriteLine(Message)
                Throw New Exception(Message)
            End Try

        End Function

        Public Function Update(User As CLS_UserInfo) As Integer
            Try

                If User IsNot Nothing Then
                    Return DataAccess.SqlHelper.ExecuteScalar(String.Format("{0}; SELECT @@ROWCOUNT", GetUpdateScript(User)), _ConnectionString)
                Else
                    Throw New Exception("No se ha especificado un objeto de la clase usuario.")
                End If

            Catch ex As Exception
                Dim Message As String = String.Format("Ha ocurrido un error ejecutando el método ""Update"" de la clase 'CLS_User'. {0}", ex.Message)
                Console.WriteLine(Message)
                Throw New Exception(Message)
            End Try

        End Function

        ''' <summary>
        ''' Query by example: each property of User is compared with a freshly built CLS_UserInfo,
        ''' and only those that differ become equality conditions joined by AND. String comparisons
        ''' trim and ignore case, so a value that differs from the default only by spaces or case is
        ''' not used as a filter. FinalHour, InitialHour and UseMail are never used as filters. The
        ''' string properties of both objects must not be Nothing, because .Trim is called on them.
        ''' </summary>
        Public Function FindBy(User As CLS_UserInfo) As List(Of CLS_UserInfo)

            Try

                If User IsNot Nothing Then

                    Dim Empty As New CLS_UserInfo
                    Dim Where As New System.Text.StringBuilder

                    With User

                        If .ChiefId <> Empty.ChiefId Then
                            ' The separator goes in only when Where already holds a condition; for
                            ' example, ChiefId 3 and Login jdoe give ID_JEFE=3 AND
                            ' LOGIN_USUARIOS='jdoe'.
                            If Where.ToString.Trim <> String.Empty Then Where.Append(" AND ")
                            Where.Append(String.Format("{0}={1}", "ID_JEFE", User.ChiefId))
                        End If
                        If .Code.Trim.ToUpper <> Empty.Code.Trim.ToUpper Then
                            If Where.ToString.Trim <> String.Empty Then Where.Append(" AND ")
                            Where.Append(String.Format("{0}='{1}'", "CODIGO_USUARIOS", Funciones.sqlEscape(User.Code)))
                        End If
                        If .Days.Trim.ToUpper <> Empty.Days.Trim.ToUpper Then
                            If Where.ToString.Trim <> String.Empty Then Where.Append(" AND ")
                            Where.Append(String.Format("{0}='{1}'", "DIAS_USUARIOS", Funciones.sqlEscape(User.Days)))
                        End If
                        If .Email.Trim.ToUpper <> Empty.Email.Trim.ToUpper Then
                            If Where.ToString.Trim <> String.Empty Then Where.Append(" AND ")
                            Where.Append(String.Format("{0}='{1}'", "EMAIL_USUARIOS", Funciones.sqlEscape(User.Email)))
                        End If
                        If .FinalDay <> Empty.FinalDay Then
                            If Where.ToString.Trim <> String.Empty Then Where.Append(" AND ")
                            Where.Append(String.Format("{0}={1}", "DIA_FINAL", User.FinalDay))
                        End If
                        If .Id <> Empty.Id Then
                            If Where.ToString.Trim <> String.Empty Then Where.Append(" AND ")
                            Where.Append(String.Format("{0}={1}", "ID_USUARIOS", User.Id))
                        End If
                        If .InitialDay <> Empty.InitialDay Then
                            If Where.ToString.Trim <> String.Empty Then Where.Append(" AND ")
                            Where.Append(String.Format("{0}={1}", "DIA_INICIAL", User.InitialDay))
                        End If
                        If .Initials.Trim.ToUpper <> Empty.Initials.Trim.ToUpper Then
                            If Where.ToString.Trim <> String.Empty Then Where.Append(" AND ")
                            Where.Append(String.Format("{0}='{1}'", "INICIALES_USUARIOS", Funciones.sqlEscape(User.Initials)))
                        End If
                        If .Level <> Empty.Level Then
                            If Where.ToString.Trim <> String.Empty Then Where.Append(" AND ")
                            Where.Append(String.Format("{0}={1}", "NIVEL_USUARIOS", User.Level))
                        End If
                        If .Login.Trim.ToUpper <> Empty.Login.Trim.ToUpper Then
                            If Where.ToString.Trim <> String.Empty Then Where.Append(" AND ")
                            Where.Append(String.Format("{0}='{1}'", "LOGIN_USUARIOS", Funciones.sqlEscape(User.Login)))
                        End If
                        If .Name.Trim.ToUpper <> Empty.Name.Trim.ToUpper Then
                            If Where.ToString.Trim <> String.Empty Then Where.Append(" AND ")
                            Where.Append(String.Format("{0}='{1}'", "NOMBRE_USUARIOS", Funciones.sqlEscape(User.Name)))
                        End If
                        If .Password.Trim.ToUpper <> Empty.Password.Trim.ToUpper Then
                            If Where.ToString.Trim <> String.Empty Then Where.Append(" AND ")
                            ' The password filter value is escaped and then passed through
                            ' BusinessLayer.CLS_Encryption.Encrypt before quoting, so it matches
                            ' only rows whose CLAVE_USUARIOS holds that exact output.
                            Where.Append(String.Format("{0}='{1}'", "CLAVE_USUARIOS", BusinessLayer.CLS_Encryption.Encrypt(Funciones.sqlEscape(User.Password))))
                        End If
                        If .PositionId <> Empty.PositionId Then
                            If Where.ToString.Trim <> String.Empty Then Where.Append(" AND ")
                            Where.Append(String.Format("{0}={1}", "ID_PUESTOS", User.PositionId))
                        End If

                    End With

                    ' When no property differs from the default, the WHERE becomes 1=1 and every
                    ' user is returned.
                    Dim Dt As DataTable = DataAccess.SqlHelper.ExecuteDatatable(String.Format("SELECT * FROM USUARIOS WHERE {0}", If(Where.ToString.Trim <> String.Empty, Where.ToString, "1=1")), _ConnectionString)

                    ' When nothing matches, control falls through to Return Nothing rather than an
                    ' empty list, so callers must test for Nothing before iterating.
                    If Dt IsNot Nothing AndAlso Dt.Rows.Count > 0 Then
                        Dim Users As New List(Of CLS_UserInfo)
                        For Each Row As DataRow In Dt.Rows
                            ' Each row goes through the DataRow overload, so one bad row aborts
                            ' the whole search with that overload's wrapped exception.
                            Users.Add(GetEntityObject(Row))
                        Next
                        Return Users
                    End If

                Else
                    Throw New Exception("No se ha especificado un objeto de la clase usuario.")
                End If

            Catch ex As Exception
                Dim Message As String = String.Format("Ha ocurrido un error ejecutando el método ""FindBy"" de la clase 'CLS_User'. {0}", ex.Message)
                Console.WriteLine(Message)
                Throw New Exception(Message)
            End Try

            Return Nothing
        End Function

        ''' <summary>
        ''' Returns a lookup table of ID_USUARIOS plus initials, login and code under the aliases
        ''' INICIALES, USUARIO and CODIGO, sorted by initials. Its error text names the method
        ''' GetHelpTable, which is what appears on the console.
        ''' </summary>
        Public Function GetSimpleHelpTable() As DataTable
            Try

                Return DataAccess.SqlHelper.ExecuteDatatable("SELECT ID_USUARIOS, INICIALES_USUARIOS AS INICIALES, LOGIN_USUARIOS AS USUARIO, CODIGO_USUARIOS AS CODIGO FROM USUARIOS ORDER BY INICIALES_USUARIOS", _ConnectionString)

            Catch ex As Exception
                Dim Message As String = String.Format("Ha ocurrido un error ejecutando el método ""GetHelpTable"" de la clase 'CLS_User'. {0}", ex.Message)
                Console.WriteLine(Message)
                Throw New Exception(Message)
            End Try
        End Function

#End Region

    End Class

End Namespace
