' Maps one row of the SESS_VARS_CAT table, keyed by Module_Name plus Var_Name, onto an object that
' can insert, update, delete and reload itself. Each command is built as SQL text from the current
' property values and run through sqlHelper against WelraviaConnectionString. The two-argument
' constructor loads a row through llenaVariables. findBy takes a probe object and builds an AND
' filter from each property that differs from its default. It then rebuilds every matched row
' through that same constructor. Insert, Update and Delete report failure as -1, while findBy logs
' its errors and rethrows them.
Imports LORVAVEX.PROCNASA.GLobal
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.PROCNASA.Funciones


Namespace Welravia.DataLayer


Public Class CLS_SESS_VARS_CAT



    ''' <summary>
    ''' Leaves every property at its default, which findBy relies on as the "no filter" reference.
    ''' </summary>
    Public Sub New()

    End Sub
    ''' <summary>
    ''' If no row matches, or the load fails, the properties keep their defaults rather than the
    ''' arguments passed in.
    ''' </summary>
    Public Sub New(ByVal Module_Name As String, ByVal Var_Name As String)

        'Constructor
        llenaVariables(Module_Name, Var_Name)
    End Sub



    ' Public variables forming the record layout

    Public Property Module_Name As String = String.Empty
    Public Property Var_Name As String = String.Empty

    Public Property Var_Desc As String = String.Empty

    Public Property Var_Type As String = String.Empty

    ''' <summary>
    ''' Defaults to today's date at midnight, so findBy cannot filter on today's date.
    ''' </summary>
    Public Property Create_Date As DateTime = Today

    Public Property Var_Mode As String = String.Empty



    Public Function Insert() As Integer

        Dim resultado As Integer
        Try
            ' Create_Date is written in the sortable "s" pattern (yyyy-MM-ddTHH:mm:ss). The result
            ' is whatever executeScalar returns converted with CInt, because this statement
            ' selects no row count.
            resultado = CInt(sqlHelper.executeScalar("insert into SESS_VARS_CAT (Module_Name, Var_Name, Var_Desc, Var_Type, Create_Date, Var_Mode) Values('" + sqlEscape(Module_Name) + "','" + sqlEscape(Var_Name) + "','" _
                                                + sqlEscape(Var_Desc) + "','" + sqlEscape(Var_Type) + "','" + Create_Date.ToString("s") + "','" + sqlEscape(Var_Mode) + "')", WelraviaConnectionString))

        Catch ex As Exception
            Console.WriteLine("Error en: " + ex.TargetSite.Name + " Msg:" + ex.Message)
            resultado = -1

        End Try

        Return resultado

    End Function

    Public Function Update() As Integer

        Dim resultado As Integer
        Try
            ' The SET list rewrites Module_Name and Var_Name with the same values used in the
            ' WHERE, so the key cannot change through Update. The trailing SELECT @@ROWCOUNT makes
            ' the scalar the number of rows updated, which is 0 when no row has this key.
            resultado = CInt(sqlHelper.executeScalar("update SESS_VARS_CAT set Module_Name='" + sqlEscape(Module_Name) + "',Var_Name='" + sqlEscape(Var_Name) _
                                                       + "',Var_Desc='" + sqlEscape(Var_Desc) + "', Var_Type='" + sqlEscape(Var_Type) + "', Create_Date='" + Create_Date.ToString("s") + "', Var_Mode='" + sqlEscape(Var_Mode) _
                                                       + "' Where Module_Name='" + sqlEscape(Module_Name) + "' and Var_Name='" + sqlEscape(Var_Name) + "'; SELECT @@ROWCOUNT", WelraviaConnectionString))

        Catch ex As Exception
            Console.WriteLine("Error en: " + ex.TargetSite.Name + " Msg:" + ex.Message)
            resultado = -1

        End Try

        Return resultado

    End Function

    Public Function Delete() As Integer

        Dim resultado As Integer
        Try
            ' Returns the deleted row count through SELECT @@ROWCOUNT, so 0 means no row had this
            ' key.
            resultado = CInt(sqlHelper.executeScalar("Delete from SESS_VARS_CAT Where Module_Name='" + sqlEscape(Module_Name) + "' and Var_Name='" + sqlEscape(Var_Name) + "'; SELECT @@ROWCOUNT", WelraviaConnectionString))

        Catch ex As Exception
            Console.WriteLine("Error en: " + ex.TargetSite.Name + " Msg:" + ex.Message)
            resultado = -1

        End Try

        Return resultado

    End Function


    Private Sub llenaVariables(ByVal moduleName As String, ByVal varName As String)

        Try

            ' Both key values pass through sqlEscape before they are placed between the quotes.
            Dim dt As DataTable = sqlHelper.executeDatatable("Select * from SESS_VARS_CAT Where Module_Name='" + sqlEscape(moduleName) + "' and Var_Name='" + sqlEscape(varName) + "' Order by Module_Name", WelraviaConnectionString)

            ' Only the first row is read; with zero rows nothing is assigned.
            If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then

                ' Text columns are trimmed, so padded values come back without trailing spaces.
                Module_Name = dt.Rows(0)("Module_Name").ToString.Trim
                Var_Name = dt.Rows(0)("Var_Name").ToString.Trim
                Var_Desc = dt.Rows(0)("Var_Desc").ToString.Trim
                Var_Type = dt.Rows(0)("Var_Type").ToString.Trim
                ' A NULL date keeps the existing Create_Date value, which is Today when called
                ' from the constructor.
                If Not IsDBNull(dt.Rows(0)("Create_Date")) Then
                    Create_Date = CDate(dt.Rows(0)("Create_Date"))
                End If
                Var_Mode = dt.Rows(0)("Var_Mode").ToString.Trim

            End If

        Catch ex As Exception
            ' Errors are only logged, so the caller gets a partly filled or default object with no
            ' signal.
            Console.WriteLine("Error en: " + ex.TargetSite.Name + " Msg:" + ex.Message)
        End Try

    End Sub

    Public Shared Function findBy(Var As CLS_SESS_VARS_CAT) As CLS_SESS_VARS_CAT()
        Dim where As String = String.Empty

        Try


            If Var IsNot Nothing Then

                Dim dt As DataTable

                Dim retornoClases() As CLS_SESS_VARS_CAT

                ' A fresh default instance serves as the baseline; a property joins the filter
                ' only when it differs from this one.
                Dim Varx As New CLS_SESS_VARS_CAT

                ' Dates are compared exactly, so a probe date with a time part still filters even
                ' on today's date.
                If Var.Create_Date <> Varx.Create_Date Then

                    If where.Trim = String.Empty Then
                        where = where + " Create_Date='" + Var.Create_Date.ToString("s") + "'"
                    Else
                        where = where + " and Create_Date='" + Var.Create_Date.ToString("s") + "'"
                    End If

                End If

                ' The comparison trims and ignores case, but the filter uses the untrimmed value
                ' with quotes doubled. A property holding Nothing throws here and is rethrown.
                ' Setting only Module_Name="AR" and Var_Type="N" gives " Where  Module_Name='AR'
                ' and Var_Type='N'".
                If Var.Module_Name.Trim.ToUpper <> Varx.Module_Name.Trim.ToUpper Then

                    If where.Trim = String.Empty Then
                        where = where + " Module_Name='" + Var.Module_Name.Replace("'", "''") + "'"
                    Else
                        where = where + " and Module_Name='" + Var.Module_Name.Replace("'", "''") + "'"
                    End If

                End If

                If Var.Var_Desc.Trim.ToUpper <> Varx.Var_Desc.Trim.ToUpper Then

                    If where.Trim = String.Empty Then
                        where = where + " Var_Desc='" + Var.Var_Desc.Replace("'", "''") + "'"
                    Else
                        where = where + " and Var_Desc='" + Var.Var_Desc.Replace("'", "''") + "'"
                    End If

                End If

                If Var.Var_Mode.Trim.ToUpper <> Varx.Var_Mode.Trim.ToUpper Then

                    If where.Trim = String.Empty Then
                        where = where + " Var_Mode='" + Var.Var_Mode.Replace("'", "''") + "'"
                    Else
                        where = where + " and Var_Mode='" + Var.Var_Mode.Replace("'", "''") + "'"
                    End If

                End If

                If Var.Var_Name.Trim.ToUpper <> Varx.Var_Name.Trim.ToUpper Then

                    If where.Trim = String.Empty Then
                        where = where + " Var_Name='" + Var.Var_Name.Replace("'", "''") + "'"
                    Else
                        where = where + " and Var_Name='" + Var.Var_Name.Replace("'", "''") + "'"
                    End If

                End If

                If Var.Var_Type.Trim.ToUpper <> Varx.Var_Type.Trim.ToUpper Then

                    If where.Trim = String.Empty Then
                        where = where + " Var_Type='" + Var.Var_Type.Replace("'", "''") + "'"
                    Else
                        where = where + " and Var_Type='" + Var.Var_Type.Replace("'", "''") + "'"
                    End If

                End If

                ' With no differing property the WHERE is omitted and every row is selected.
                If where.Trim <> String.Empty Then
                    where = " Where " + where
                End If


                dt = sqlHelper.executeDatatable("Select * from SESS_VARS_CAT" + where + " Order by Module_Name", WelraviaConnectionString)


                If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then

                    retornoClases = {}

                    For Each dr As DataRow In dt.Rows
                        ' The array grows by one slot per row, ending with the same length as
                        ' dt.Rows.Count.
                        ReDim Preserve retornoClases(retornoClases.Length)
                        ' Each result reloads its row through the constructor, so one extra query
                        ' runs per match, and only the trimmed key values carry over.
                        retornoClases(retornoClases.Length - 1) = New CLS_SESS_VARS_CAT(dr("Module_Name").ToString.Trim, dr("Var_Name").ToString.Trim)
                    Next

                    Return retornoClases

                End If

            Else
                Console.WriteLine("No se encontraron registros")
            End If

        Catch ex As Exception

            Console.WriteLine("Error en: " + ex.TargetSite.Name + " Msg:" + ex.Message)
            ' Unlike the instance methods, errors here reach the caller after being logged.
            Throw

        End Try

        ' Reached for null input or zero rows; an error is rethrown. An empty array is never returned.
        Return Nothing

    End Function


End Class
End Namespace
