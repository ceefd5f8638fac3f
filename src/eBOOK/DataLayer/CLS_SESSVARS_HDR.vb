' Maps one row of the SESSVARS_HDR table to an object whose properties mirror its columns, and
' runs insert, update, delete and search SQL built by string concatenation through SqlHelper
' against the system connection string. Constructing with an id fills the properties from the
' matching row. findBy turns every property that differs from a fresh instance's default into a
' WHERE condition, fetches the matching ids and then loads each one with its own query. Errors are
' written to the console and returned as -1 or Nothing rather than thrown.
Imports System.Data

Imports LORVAVEX.PROCNASA
Imports LORVAVEX.PROCNASA.GLOBAL
Imports LORVAVEX.PROCNASA.GLOBAL.CONFIG
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.PROCNASA.FUNCIONES_UI_Exceptions
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.Attributes

Namespace eBOOK.DataLayer
    Public Class CLS_SESSVARS_HDR

#Region " Dominio "

        Public Property Session_Id As Integer
        ''' <summary>
        ''' Today() has no time part, so findBy filters on Create_Date only when the value is
        ''' anything other than today at midnight.
        ''' </summary>
        Public Property Create_Date As Date = Today()
        Public Property Session_Status As Int16
        ''' <summary>
        ''' Taken from gUsuario when the instance is created, so findBy adds no user filter when
        ''' searching for the current user's initials, in any letter case.
        ''' </summary>
        Public Property Create_User As String = gUsuario.Iniciales

#End Region

#Region "Constructos"

        Public Sub New()

        End Sub

        ''' <summary>
        ''' If no row matches, the properties keep their defaults and Session_Id stays 0 rather than
        ''' the id passed in.
        ''' </summary>
        Public Sub New(ByVal Session_Id As Integer)
            Me.Load(Session_Id)
        End Sub

        ''' <summary>
        ''' The Create_Date property is ignored here; the database's GETDATE() is stored. Session_Id
        ''' is not set on this object afterwards. -1 means the call threw.
        ''' </summary>
        Public Function Insert() As Integer
            Dim rows As Integer
            Try
                ' The status is inserted as a bare number and the user through sqlEscape.
                rows = SqlHelper.ExecuteScalar("Insert into SESSVARS_HDR (Create_Date, Session_Status,Create_User) values(GETDATE(), " & Me.Session_Status & ",'" & sqlEscape(Me.Create_User) & "')", CONFIG.SystemConnectionString)
            Catch ex As Exception
                Console.WriteLine("CLS_SESSVARS_HDR.Insert(): " & ex.TargetSite.Name & " - " & ex.Message)
                rows = -1
            End Try
            Return rows
        End Function

        Public Function Update() As Integer
            Dim rows As Integer
            Try
                ' The trailing SELECT @@ROWCOUNT makes the scalar result the count of changed
                ' rows: 1 when Session_Id exists, 0 when it does not.
                rows = SqlHelper.ExecuteScalar("Update  SESSVARS_HDR set  Create_Date = '" & sqlDate(Me.Create_Date) & "', Session_Status = " & Me.Session_Status & ",Create_User='" & sqlEscape(Me.Create_User) & "' where Session_Id = " & Me.Session_Id & "; SELECT @@ROWCOUNT", CONFIG.SystemConnectionString)
            Catch ex As Exception
                Console.WriteLine("CLS_SESSVARS_HDR.Update(): " & ex.TargetSite.Name & " - " & ex.Message)
                rows = -1
            End Try
            Return rows
        End Function

        Public Function Delete() As Integer
            Dim rows As Integer
            Try
                ' As in Update, the result is 1 when a row with this Session_Id was removed and 0
                ' when none matched.
                rows = SqlHelper.ExecuteScalar("Delete  SESSVARS_HDR  where Session_Id = " & Me.Session_Id & "; SELECT @@ROWCOUNT", CONFIG.SystemConnectionString)
            Catch ex As Exception
                Console.WriteLine("CLS_SESSVARS_HDR.Delete(): " & ex.TargetSite.Name & " - " & ex.Message)
                rows = -1
            End Try
            Return rows
        End Function

#End Region

#Region "Funciones "

        Private Sub Load(ByVal Session_Id As Integer)
            Try
                Dim dt As DataTable = SqlHelper.ExecuteDatatable("Select * from  SESSVARS_HDR  where Session_Id = " & Session_Id, CONFIG.SystemConnectionString)
                ' Columns that are DBNull are skipped, so those properties keep their defaults.
                If Not dt Is Nothing AndAlso dt.Rows.Count > 0 Then
                    If Not IsDBNull(dt.Rows(0)("Session_Id")) Then Me.Session_Id = dt.Rows(0)("Session_Id")
                    If Not IsDBNull(dt.Rows(0)("Create_Date")) Then Me.Create_Date = dt.Rows(0)("Create_Date")
                    If Not IsDBNull(dt.Rows(0)("Session_Status")) Then Me.Session_Status = dt.Rows(0)("Session_Status")
                    ' Not DBNull-guarded: a null Create_User becomes an empty string after
                    ' ToString.
                    Me.Create_User = dt.Rows(0)("Create_User").ToString.Trim()
                End If

            Catch ex As Exception
                ' On failure the object keeps whatever values it held before the load.
                Console.WriteLine("CLS_SESSVARS_HDR.Insert(): " & ex.TargetSite.Name & " - " & ex.Message)
            End Try
        End Sub
        Public Shared Function findBy(Session As CLS_SESSVARS_HDR) As CLS_SESSVARS_HDR()

            Dim sqlwhere As String = String.Empty
            Try
                If Not Session Is Nothing Then
                    ' The defaults (id 0, status 0, today's date, current initials) mark "no
                    ' filter", so a search for Session_Status 0 or Session_Id 0 cannot be
                    ' expressed; e.g. Session_Status 2 with the rest left at defaults gives "
                    ' Where  Session_Status = 2".
                    Dim sqlbase = New CLS_SESSVARS_HDR()
                    If Not Session.Create_Date = sqlbase.Create_Date Then
                        ' An empty clause means this is the first condition, so no " and " is
                        ' placed before it.
                        If sqlwhere.Trim = String.Empty Then
                            sqlwhere &= "  Create_Date = '" & sqlDate(Session.Create_Date) & "' "
                        Else
                            sqlwhere &= " and Create_Date = '" & sqlDate(Session.Create_Date) & "' "
                        End If
                    End If
                    If Not Session.Create_User.Trim.ToUpper = sqlbase.Create_User.Trim.ToUpper Then
                        If sqlwhere.Trim = String.Empty Then
                            sqlwhere &= " Create_User = '" & sqlEscape(Session.Create_User) & "' "
                        Else
                            sqlwhere &= " and Create_User = '" & sqlEscape(Session.Create_User) & "' "
                        End If
                    End If
                    If Not Session.Session_Id = sqlbase.Session_Id Then
                        If sqlwhere.Trim = String.Empty Then
                            sqlwhere &= " Session_Id = " & Session.Session_Id
                        Else
                            sqlwhere &= "  and Session_Id = " & Session.Session_Id
                        End If
                    End If
                    If Not Session.Session_Status = sqlbase.Session_Status Then
                        If sqlwhere.Trim = String.Empty Then
                            sqlwhere &= " Session_Status = " & Session.Session_Status
                        Else
                            sqlwhere &= "  and Session_Status = " & Session.Session_Status
                        End If
                    End If
                    ' When every property equals its default, no WHERE is added and every row of
                    ' the table is returned.
                    If Not sqlwhere.Trim = String.Empty Then sqlwhere = " Where " & sqlwhere

                    Dim dt As DataTable = SqlHelper.ExecuteDatatable("Select Session_Id from SESSVARS_HDR " & sqlwhere, CONFIG.SystemConnectionString)

                    If Not dt Is Nothing AndAlso dt.Rows.Count > 0 Then
                        Dim list As New List(Of CLS_SESSVARS_HDR)
                        For Each dr As DataRow In dt.Rows
                            ' Each id found runs a separate Load query through the Integer
                            ' constructor.
                            list.Add(New CLS_SESSVARS_HDR(dr("Session_Id")))
                        Next
                        Return list.ToArray()
                    End If
                Else
                    Console.WriteLine("Session_HDR.findBy(): ")
                End If
            Catch ex As Exception
                Console.WriteLine("Session_HDR.findBy(): " & ex.TargetSite.Name & " - " & ex.Message)
            End Try
            ' Reached on null input, on no matching rows and on errors alike, so callers get
            ' Nothing rather than an empty array.
            Return Nothing
        End Function

#End Region

    End Class

End Namespace
