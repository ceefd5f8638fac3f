Option Explicit On

Imports System.Data
Imports System.Data.OleDb
Imports System.Text
Imports LORVAVEX.MINETRA.CoreFoundation.DORVOVIK.EntityObjects
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.PROCNASA.GLOBAL
Imports LORVAVEX.PROCNASA
Imports LORVAVEX.PROCNASA.Components
Imports LORVAVEX.PROCNASA.BusinessLayer

Namespace DORVOVIK.DataLayer
    ''' <summary>
    ''' Turns CLS_SuperUserInfo objects into literal SQL text for the TuserSuper table. It runs that
    ''' text through SqlHelper against ConnectionString and maps the returned rows back with
    ''' GetEntityObject. Every public method catches any exception, writes a Spanish message to the
    ''' console and throws a new plain Exception that carries only that message. Callers therefore
    ''' see neither the original exception type nor an inner exception.
    ''' </summary>
    Public Class CLS_SuperUser

        ''' <summary>
        ''' Connection string passed to every SqlHelper call. Either constructor sets it, and it
        ''' stays Nothing when the parameterless constructor finds no CONFIG_CORP.
        ''' </summary>
        Public Property ConnectionString As String

        ''' <summary>
        ''' Takes the connection string from the global CONFIG_CORP settings when they exist.
        ''' Otherwise ConnectionString stays Nothing and must be assigned before any database call.
        ''' </summary>
        Public Sub New()
            If CONFIG_CORP IsNot Nothing Then
                ConnectionString = CONFIG_CORP.DbMinetraConnectionString
            End If
        End Sub

        ''' <summary>
        ''' Uses the given connection string as it is, without looking at CONFIG_CORP.
        ''' </summary>
        Public Sub New(ConnectionString As String)
            Me.ConnectionString = ConnectionString
        End Sub

        ''' <summary>
        ''' Builds the INSERT text without a licencia column. Column names and values are written in
        ''' the same order, three per line, so a new column must be added to the VALUES part at the
        ''' same position. Text values go through sqlEscape and are wrapped in single quotes, while
        ''' numeric values are written bare.
        ''' </summary>
        Public Function GetInsertScript(ByVal User As CLS_SuperUserInfo) As String
            Try
                If User IsNot Nothing Then
                    Dim sql As New StringBuilder
                    sql.AppendFormat("INSERT INTO TuserSuper ({0}, {1}, {2}, ", "id_chief", "codigo", "dias")
                    sql.AppendFormat("{0}, {1}, {2}, ", "email", "final_day", "final_hour")
                    sql.AppendFormat("{0}, {1}, {2}, ", "initial_day", "initial_hour", "iniciales")
                    sql.AppendFormat("{0}, {1}, {2}, ", "level", "login", "nombre")
                    sql.AppendFormat("{0}, {1}, {2}, ", "password", "id_position", "use_mail")
                    sql.AppendFormat("{0}) ", "telefono")
                    ' ChiefId is written without quotes, while Code and Days are quoted strings.
                    sql.AppendFormat("VALUES ( {0}, '{1}', '{2}', ", User.ChiefId, sqlEscape(User.Code), sqlEscape(User.Days))
                    ' Hours are written as 24-hour text, so a FinalHour of 2:05 PM becomes '14:05'
                    ' and its date part is dropped.
                    sql.AppendFormat("'{0}', {1}, '{2}', ", sqlEscape(User.Email), User.FinalDay, Format(User.FinalHour, "HH:mm"))
                    sql.AppendFormat("{0}, '{1}', '{2}', ", User.InitialDay, Format(User.InitialHour, "HH:mm"), sqlEscape(User.Initials))
                    sql.AppendFormat("{0}, '{1}', '{2}', ", User.Level, sqlEscape(User.Login), sqlEscape(User.Name))
                    ' In this overload the password passes through sqlEscape and then
                    ' CLS_AES.Encrypt, and id_position comes from the entity's PositionId. UseMail
                    ' becomes 1 when True and 0 when False.
                    sql.AppendFormat("'{0}', {1}, {2}, ", CLS_AES.Encrypt(sqlEscape(User.Password)), User.PositionId, IIf(User.UseMail, 1, 0))
                    ' A Telefono of Nothing is written as an empty quoted string rather than as
                    ' NULL.
                    sql.AppendFormat("'{0}' )", sqlEscape(If(User.Telefono, String.Empty)))
                    Return sql.ToString
                Else
                    ' A Nothing entity is rejected here, and the catch below wraps this message
                    ' inside the INSERT error text.
                    Throw New Exception("Error al procesar el objeto ENTIDAD.")
                End If
            Catch ex As Exception
                Dim message As String = String.Format("Ocurrió el siguiente error al tratar de construir comando de INSERT: ({0}).", ex.Message)
                Console.WriteLine(message)
                Throw New Exception(message)
            End Try
        End Function

        ''' <summary>
        ''' Uses the same column list as the one-argument overload plus licencia, filled from
        ''' License. A License of Nothing becomes an empty string.
        ''' </summary>
        Public Function GetInsertScript(ByVal User As CLS_SuperUserInfo, ByVal License As String) As String
            Try
                If User IsNot Nothing Then
                    Dim sql As New StringBuilder
                    sql.AppendFormat("INSERT INTO TuserSuper ({0}, {1}, {2}, ", "id_chief", "codigo", "dias")
                    sql.AppendFormat("{0}, {1}, {2}, ", "email", "final_day", "final_hour")
                    sql.AppendFormat("{0}, {1}, {2}, ", "initial_day", "initial_hour", "iniciales")
                    sql.AppendFormat("{0}, {1}, {2}, ", "level", "login", "nombre")
                    sql.AppendFormat("{0}, {1}, {2}, ", "password", "id_position", "use_mail")
                    sql.AppendFormat("{0}, licencia) ", "telefono")
                    sql.AppendFormat("VALUES ( {0}, '{1}', '{2}', ", User.ChiefId, sqlEscape(User.Code), sqlEscape(User.Days))
                    sql.AppendFormat("'{0}', {1}, '{2}', ", sqlEscape(User.Email), User.FinalDay, Format(User.FinalHour, "HH:mm"))
                    sql.AppendFormat("{0}, '{1}', '{2}', ", User.InitialDay, Format(User.InitialHour, "HH:mm"), sqlEscape(User.Initials))
                    sql.AppendFormat("{0}, '{1}', '{2}', ", User.Level, sqlEscape(User.Login), sqlEscape(User.Name))
                    ' Two things differ from the one-argument overload. The password goes through
                    ' Funciones.Codifica_ instead of CLS_AES.Encrypt. id_position receives the
                    ' unquoted expression dbo.FnAgregarCP_SubPass(), so the server computes that
                    ' value and User.PositionId is not used.
                    sql.AppendFormat("'{0}', {1}, {2}, ", Funciones.Codifica_(sqlEscape(User.Password)), "dbo.FnAgregarCP_SubPass()", IIf(User.UseMail, 1, 0))
                    sql.AppendFormat("'{0}', '{1}' )", sqlEscape(If(User.Telefono, String.Empty)), sqlEscape(If(License, String.Empty)))
                    Return sql.ToString
                Else
                    Throw New Exception("Error al procesar el objeto ENTIDAD.")
                End If
            Catch ex As Exception
                Dim message As String = String.Format("Ocurrió el siguiente error al tratar de construir comando de INSERT: ({0}).", ex.Message)
                Console.WriteLine(message)
                Throw New Exception(message)
            End Try
        End Function

        ''' <summary>
        ''' Builds an UPDATE that rewrites every listed column of TuserSuper from the entity, and
        ''' sets licencia from CONFIG_CORP.LicenseSerial. User is not checked for Nothing here,
        ''' because Update does that before calling.
        ''' </summary>
        Public Function GetUpdateScript(ByVal User As CLS_SuperUserInfo) As String
            Try
                Dim sql As New StringBuilder("UPDATE ")
                sql.AppendFormat("{0} {1} ", "TuserSuper", "SET")
                sql.AppendFormat("{0} = '{1}', ", "codigo", sqlEscape(User.Code))
                sql.AppendFormat("{0} = '{1}', ", "dias", sqlEscape(User.Days))
                sql.AppendFormat("{0} = '{1}', ", "email", sqlEscape(User.Email))
                sql.AppendFormat("{0} = {1}, ", "final_day", User.FinalDay)
                sql.AppendFormat("{0} = '{1}', ", "final_hour", Format(User.FinalHour, "HH:mm"))
                sql.AppendFormat("{0} = {1}, ", "initial_day", User.InitialDay)
                sql.AppendFormat("{0} = '{1}', ", "initial_hour", Format(User.InitialHour, "HH:mm"))
                sql.AppendFormat("{0} = '{1}', ", "iniciales", sqlEscape(User.Initials))
                sql.AppendFormat("{0} = {1}, ", "level", User.Level)
                sql.AppendFormat("{0} = '{1}', ", "login", sqlEscape(User.Login))
                sql.AppendFormat("{0} = '{1}', ", "nombre", sqlEscape(User.Name))
                sql.AppendFormat("{0} = '{1}', ", "password", Funciones.Codifica_(sqlEscape(User.Password)))
                ' As in the licensed insert, id_position is set by the database function
                ' dbo.FnAgregarCP_SubPass() rather than from the entity.
                sql.AppendFormat("{0} = {1}, ", "id_position", "dbo.FnAgregarCP_SubPass()")
                sql.AppendFormat("{0} = {1}, ", "use_mail", IIf(User.UseMail, 1, 0))
                sql.AppendFormat("{0} = '{1}', ", "telefono", sqlEscape(If(User.Telefono, String.Empty)))
                sql.AppendFormat("licencia = '{0}' ", sqlEscape(If(CONFIG_CORP.LicenseSerial, String.Empty)))
                sql.Append(" ")
                ' The row is matched by id_user and also by either the entity's Initials (the same
                ' value being written) or the configured license serial. For Id 7, initials 'ABC'
                ' and serial 'S1' the condition is id_user = 7 AND (iniciales = 'ABC' OR licencia
                ' = 'S1'). A row with that id but neither value stays unchanged.
                sql.AppendFormat("WHERE {0} = {1} ", "id_user", User.Id)
                sql.Append(" AND ")
                sql.Append(String.Format("(iniciales = '{0}' OR licencia = '{1}') ", sqlEscape(User.Initials), sqlEscape(If(CONFIG_CORP.LicenseSerial, String.Empty))))
                Return sql.ToString
            Catch ex As Exception
                Dim message As String = String.Format("Ocurrió el siguiente error al tratar de construir comando de UPDATE: ({0}).", ex.Message)
                Console.WriteLine(message)
                Throw New Exception(message)
            End Try
        End Function

        Public Function Insert(ByVal User As CLS_SuperUserInfo) As Integer
            Try
                If User IsNot Nothing Then
                    ' Both statements go in one command so they run on the same connection and
                    ' session, which @@IDENTITY needs in order to report this insert's value.
                    Return CInt(SqlHelper.ExecuteScalar(String.Format("{0}; SELECT @@IDENTITY AS 'Identity'", GetInsertScript(User)), ConnectionString))
                Else
                    Throw New Exception("Error al procesar el objeto ENTIDAD.")
                End If
            Catch ex As Exception
                Dim message As String = String.Format("Ocurrió el siguiente error al tratar de INSERTAR: {0}", ex.Message)
                Console.WriteLine(message)
                Throw New Exception(message)
            End Try
        End Function

        ''' <summary>
        ''' Licensed variant with the same identity return; it builds its INSERT with
        ''' GetInsertScript(User, License).
        ''' </summary>
        Public Function Insert(ByVal User As CLS_SuperUserInfo, ByVal License As String) As Integer
            Try
                If User IsNot Nothing Then
                    Return CInt(SqlHelper.ExecuteScalar(String.Format("{0}; SELECT @@IDENTITY AS 'Identity'", GetInsertScript(User, License)), ConnectionString))
                Else
                    Throw New Exception("Error al procesar el objeto ENTIDAD.")
                End If
            Catch ex As Exception
                Dim message As String = String.Format("Ocurrió el siguiente error al tratar de INSERTAR: {0}", ex.Message)
                Console.WriteLine(message)
                Throw New Exception(message)
            End Try
        End Function

        Public Function Update(ByVal User As CLS_SuperUserInfo) As Integer
            Try
                If User IsNot Nothing Then
                    Return CInt(SqlHelper.ExecuteScalar(String.Format("{0}; SELECT @@rowcount AS 'Upd'", GetUpdateScript(User)), ConnectionString))
                Else
                    Throw New Exception("Error al procesar el objeto ENTIDAD.")
                End If
            Catch ex As Exception
                Dim message As String = String.Format("Ocurrió el siguiente error al tratar de Actualizar: {0}", ex.Message)
                Console.WriteLine(message)
                Throw New Exception(message)
            End Try
        End Function

        ''' <summary>
        ''' Query by example: each field of User that differs from a newly constructed
        ''' CLS_SuperUserInfo becomes an equality condition, and the conditions are joined with AND.
        ''' Returns the matching users, or Nothing when no row matches, because the function then
        ''' ends without a Return.
        ''' </summary>
        Public Function FindBy(ByVal User As CLS_SuperUserInfo) As List(Of CLS_SuperUserInfo)
            Try
                If User IsNot Nothing Then
                    ' A default instance, used only as the baseline for deciding which fields the
                    ' caller has set.
                    Dim Original As New CLS_SuperUserInfo
                    Dim sql As New StringBuilder

                    ' Only ChiefId, Code, Days, Email, FinalDay, Id, InitialDay, Initials, Level,
                    ' Login, Name, Password and PositionId can become filters. The hours, UseMail
                    ' and Telefono are never searched on.
                    With User
                        ' Each block adds " AND " only when a condition already exists. With
                        ' ChiefId 3 and Login 'ABC' set, the clause becomes id_chief = 3 AND login
                        ' = 'ABC'.
                        If .ChiefId <> Original.ChiefId Then
                            If sql.ToString.Trim <> String.Empty Then
                                sql.Append(" AND ")
                            End If
                            sql.Append(String.Format("{0} = {1}", "id_chief", .ChiefId))
                        End If
                        ' String fields are compared to the default after Trim and ToUpper, so a
                        ' value that differs from the default only by case or surrounding spaces
                        ' adds no condition. When a condition is added, it uses the untrimmed
                        ' value as given.
                        If .Code.ToString.Trim.ToUpper <> Original.Code.Trim.ToUpper Then
                            If sql.ToString.Trim <> String.Empty Then
                                sql.Append(" AND ")
                            End If
                            sql.Append(String.Format("{0} = '{1}'", "codigo", sqlEscape(.Code)))
                        End If
                        If .Days.ToString.Trim.ToUpper <> Original.Days.Trim.ToUpper Then
                            If sql.ToString.Trim <> String.Empty Then
                                sql.Append(" AND ")
                            End If
                            sql.Append(String.Format("{0} = '{1}'", "dias", sqlEscape(.Days)))
                        End If
                        If .Email.ToString.Trim.ToUpper <> Original.Email.Trim.ToUpper Then
                            If sql.ToString.Trim <> String.Empty Then
                                sql.Append(" AND ")
                            End If
                            sql.Append(String.Format("{0} = '{1}'", "email", sqlEscape(.Email)))
                        End If
                        If .FinalDay <> Original.FinalDay Then
                            If sql.ToString.Trim <> String.Empty Then
                                sql.Append(" AND ")
                            End If
                            sql.Append(String.Format("{0} = {1}", "final_day", .FinalDay))
                        End If
                        ' Id also takes part, so a search by id alone produces id_user = n.
                        If .Id <> Original.Id Then
                            If sql.ToString.Trim <> String.Empty Then
                                sql.Append(" AND ")
                            End If
                            sql.Append(String.Format("{0} = {1}", "id_user", .Id))
                        End If
                        If .InitialDay <> Original.InitialDay Then
                            If sql.ToString.Trim <> String.Empty Then
                                sql.Append(" AND ")
                            End If
                            sql.Append(String.Format("{0} = {1}", "initial_day", .InitialDay))
                        End If
                        If .Initials.Trim.ToUpper <> Original.Initials.Trim.ToUpper Then
                            If sql.ToString.Trim <> String.Empty Then
                                sql.Append(" AND ")
                            End If
                            sql.Append(String.Format("{0} = '{1}'", "iniciales", sqlEscape(.Initials)))
                        End If
                        If .Level <> Original.Level Then
                            If sql.ToString.Trim <> String.Empty Then
                                sql.Append(" AND ")
                            End If
                            sql.Append(String.Format("{0} = {1}", "level", .Level))
                        End If
                        If .Login.Trim.ToUpper <> Original.Login.Trim.ToUpper Then
                            If sql.ToString.Trim <> String.Empty Then
                                sql.Append(" AND ")
                            End If
                            sql.Append(String.Format("{0} = '{1}'", "login", sqlEscape(.Login)))
                        End If
                        If .Name.Trim.ToUpper <> Original.Name.Trim.ToUpper Then
                            If sql.ToString.Trim <> String.Empty Then
                                sql.Append(" AND ")
                            End If
                            sql.Append(String.Format("{0} = '{1}'", "nombre", sqlEscape(.Name)))
                        End If
                        If .Password.Trim.ToUpper <> Original.Password.Trim.ToUpper Then
                            If sql.ToString.Trim <> String.Empty Then
                                sql.Append(" AND ")
                            End If
                            ' The password condition compares the column with the output of
                            ' CLS_Encryption.Encrypt applied to the escaped password.
                            sql.Append(String.Format("{0} = '{1}'", "password", CLS_Encryption.Encrypt(sqlEscape(.Password))))
                        End If
                        If .PositionId <> Original.PositionId Then
                            If sql.ToString.Trim <> String.Empty Then
                                sql.Append(" AND ")
                            End If
                            sql.Append(String.Format("{0} = {1}", "id_position", .PositionId))
                        End If
                    End With
                    ' With no conditions the clause falls back to 1=1, so an entity left at its
                    ' defaults returns every row of TuserSuper.
                    Dim dt As DataTable = SqlHelper.ExecuteDatatable(String.Format("SELECT * FROM TuserSuper WHERE {0}", If(sql.ToString.Trim <> String.Empty, sql.ToString, "1=1")), ConnectionString)
                    ' Each row is converted by GetEntityObject, so the passwords in the returned
                    ' list have already been passed through Funciones.Decodifica_.
                    If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
                        Dim Users As New List(Of CLS_SuperUserInfo)
                        For Each Row As DataRow In dt.Rows
                            Users.Add(GetEntityObject(Row))
                        Next
                        Return Users
                    End If
                Else
                    Throw New Exception("Error al procesar el objeto ENTIDAD.")
                End If
            Catch ex As Exception
                Dim message As String = String.Format("Ocurrió el siguiente error al tratar de buscar un SuperUsuario: {0}", ex.Message)
                Console.WriteLine(message)
                Throw New Exception(message)
            End Try
        End Function

        ''' <summary>
        ''' Maps one TuserSuper row to a new CLS_SuperUserInfo. Nullable numeric and date columns
        ''' are read only when they are not DBNull, and otherwise the entity keeps its constructed
        ''' values. Text columns are read through ToString, which turns DBNull into an empty string
        ''' before Trim.
        ''' </summary>
        Public Function GetEntityObject(ByVal Row As DataRow) As CLS_SuperUserInfo
            Try
                If Row IsNot Nothing Then
                    Dim User As New CLS_SuperUserInfo
                    With User
                        ' The row must contain every column read below. A missing column makes the
                        ' indexer throw, and that surfaces as the wrapped error.
                        If Not IsDBNull(Row("id_chief")) Then
                            .ChiefId = CInt(Row("id_chief"))
                        End If
                        .Code = Row("codigo").ToString.Trim
                        .Days = Row("dias").ToString.Trim
                        .Email = Row("email").ToString.Trim
                        If Not IsDBNull(Row("final_day")) Then
                            .FinalDay = CShort(Row("final_day"))
                        End If
                        ' An hour is copied only when it is both non-null and convertible to a
                        ' date.
                        If Not IsDBNull(Row("final_hour")) AndAlso IsDate(Row("final_hour")) Then
                            .FinalHour = CDate(Row("final_hour"))
                        End If
                        If Not IsDBNull(Row("id_user")) Then
                            .Id = CInt(Row("id_user"))
                        End If
                        If Not IsDBNull(Row("initial_day")) Then
                            .InitialDay = CShort(Row("initial_day"))
                        End If
                        If Not IsDBNull(Row("initial_hour")) AndAlso IsDate(Row("initial_hour")) Then
                            .InitialHour = CDate(Row("initial_hour"))
                        End If
                        .Initials = Row("iniciales").ToString.Trim
                        If Not IsDBNull(Row("level")) Then
                            .Level = CInt(Row("level"))
                        End If
                        .Login = Row("login").ToString.Trim
                        .Name = Row("nombre").ToString.Trim
                        ' The stored password is passed through Funciones.Decodifica_ before it is
                        ' placed in the entity.
                        .Password = Funciones.Decodifica_(Row("password").ToString.Trim)
                        If Not IsDBNull(Row("telefono")) Then
                            .Telefono = Row("telefono").ToString.Trim
                        End If
                        If Not IsDBNull(Row("id_position")) Then
                            .PositionId = CInt(Row("id_position"))
                        End If
                        ' Only a stored value equal to 1 sets UseMail. Zero, any other number or
                        ' NULL leaves the property as constructed.
                        If Not IsDBNull(Row("use_mail")) AndAlso Row("use_mail") = 1 Then
                            .UseMail = True
                        End If
                    End With
                    Return User
                Else
                    Throw New Exception("Error al procesar el objeto ENTIDAD.")
                End If
            Catch ex As Exception
                ' Any failure here, such as a missing column or a failed CInt, CShort or CDate
                ' conversion, is rethrown with this message.
                Dim message As String = String.Format("Ocurrió el siguiente error al obtener objeto del Usuario: {0}", ex.Message)
                Console.WriteLine(message)
                Throw New Exception(message)
            End Try
        End Function

    End Class
End Namespace
