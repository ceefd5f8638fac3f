' Maps rows of the CONF_NIVEL table onto instances of this class. The Id constructor loads a
' single row through GetData, keyed on IdTablero. FindBy works by example: any property that
' differs from a freshly constructed instance becomes an equality filter. It runs one ordered
' query, then builds each result through the Id constructor, which issues one more query per row.
' Errors are written to the console and rethrown.
Option Strict On
Option Explicit On

Imports System.Data.Common
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.EntityLayer
Imports LORVAVEX.PROCNASA.Funciones


Namespace eBOOK.DataLayer

    Public Class CLS_CONF_NIVEL

        ' NIVEL  Data layer class code...

#Region "Public Properties..."

        ''' <summary>
        ''' Key that GetData filters on, and one of the filters FindBy can add.
        ''' </summary>
        Public Property IdTablero As Integer

        ''' <summary>
        ''' The String.Empty defaults matter because FindBy treats a value equal to a new instance's
        ''' value as "no filter".
        ''' </summary>
        Public Property Columna As String = String.Empty

        Public Property Col_Descri As String = String.Empty

        ''' <summary>
        ''' GetData stores this upper-cased but not trimmed.
        ''' </summary>
        Public Property Tipo As String = String.Empty
        Public Property Orden As Integer

        Public Property Tablero As Integer

        Public Property Estatus As String = String.Empty

        ''' <summary>
        ''' FindBy never filters on Ocultar or ShowPercentage.
        ''' </summary>
        Public Property Ocultar As Boolean

        Public Property ShowPercentage As Boolean

#End Region

#Region "Constructors..."

        Public Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' Loads data as soon as the object is built. If no row matches, every property keeps its
        ''' default.
        ''' </summary>
        Public Sub New(ByVal Id As Integer)
            MyBase.New()
            GetData(Id)

        End Sub


#End Region


#Region "Private Methods..."



        ''' <summary>
        ''' Reads only the first row returned for the given IdTablero. Strings from DBNull columns
        ''' become empty because DBNull.ToString returns an empty string.
        ''' </summary>
        Private Sub GetData(ByVal s As Integer)

            Dim dt As DataTable
            Dim drw As DataRow

            Try
                dt = CoreFoundation.Common.DataLayer.DataAccess.SQL.SQLDisconectedSchema.ExecuteDatatable(
                   "SELECT * FROM CONF_NIVEL WHERE IdTablero=" + CStr(s) + "", PROCNASA.[GLOBAL].CONFIG.SystemConnectionString)

                If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then

                    drw = dt.Rows(0)

                    If Not IsDBNull(drw("IdTablero")) Then
                        Me.IdTablero = CInt(drw("IdTablero"))
                    End If

                    Me.Columna = drw("Columna").ToString.Trim
                    Me.Col_Descri = drw("Col_Descri").ToString.Trim
                    Me.Estatus = drw("Estatus").ToString.Trim
                    Me.Tipo = drw("Tipo").ToString.ToUpper

                    ' Nullable numeric and boolean columns are checked for DBNull before
                    ' converting. A null value leaves the default 0 or False in place.
                    If Not IsDBNull(drw("Orden")) Then
                        Me.Orden = CInt(drw("Orden"))
                    End If

                    If Not IsDBNull(drw("Tablero")) Then
                        Me.Tablero = CInt(drw("Tablero"))
                    End If

                    If Not IsDBNull(drw("Ocultar")) Then
                        Me.Ocultar = CBool(drw("Ocultar"))
                    End If

                    If Not IsDBNull(drw("ShowPercentage")) Then
                        Me.ShowPercentage = CBool(drw("ShowPercentage"))
                    End If

                End If

            Catch ex As Exception
                ' The new exception carries only the combined message. The original exception is
                ' not attached as its inner exception.
                Dim msg As String = "Error al obtener columnas del nivel " + ex.Message
                System.Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try

        End Sub

#End Region

#Region "Public Methods..."



        ''' <summary>
        ''' The filters are built in a fixed order: Col_Descri, Columna, Estatus, IdTablero, Orden,
        ''' Tablero, Tipo. The first filter that applies gets WHERE and every later one gets AND.
        ''' </summary>
        Public Shared Function FindBy(ColumnCfg As CLS_CONF_NIVEL) As List(Of CLS_CONF_NIVEL)

            Dim sql As String = String.Empty
            Dim dt As DataTable
            Dim Cfg As CLS_CONF_NIVEL

            Try


                If Not IsNothing(ColumnCfg) Then
                    ' Fresh instance used only as the source of default values to compare against.
                    Cfg = New CLS_CONF_NIVEL()
                    With ColumnCfg
                        ' String filters are compared trimmed and case-insensitively, so a value
                        ' of only spaces counts as unset. For example, Col_Descri "abc" with
                        ' IdTablero 5 builds " WHERE Col_Descri = 'abc' AND    IdTablero = 5".
                        If .Col_Descri.Trim.ToUpper <> Cfg.Col_Descri.Trim.ToUpper Then
                            If sql.Trim = String.Empty Then
                                sql = sql & " WHERE Col_Descri = '" & sqlEscape(.Col_Descri.Trim) & "'"
                            Else
                                sql = sql & " AND    Col_Descri = '" & sqlEscape(.Col_Descri.Trim) & "'"
                            End If
                        End If

                        If .Columna.Trim.ToUpper <> Cfg.Columna.Trim.ToUpper Then
                            If sql.Trim = String.Empty Then
                                sql = sql & " WHERE Columna = '" & sqlEscape(.Columna.Trim) & "'"
                            Else
                                sql = sql & " AND    Columna = '" & sqlEscape(.Columna.Trim) & "'"
                            End If
                        End If

                        If .Estatus.Trim.ToUpper <> Cfg.Estatus.Trim.ToUpper Then
                            If sql.Trim = String.Empty Then
                                sql = sql & " WHERE Estatus = '" & sqlEscape(.Estatus.Trim) & "'"
                            Else
                                sql = sql & " AND    Estatus = '" & sqlEscape(.Estatus.Trim) & "'"
                            End If
                        End If

                        ' Numeric filters apply only when the value is non-zero, so a search for 0
                        ' cannot be expressed.
                        If .IdTablero <> Cfg.IdTablero Then
                            If sql.Trim = String.Empty Then
                                sql = sql & " WHERE IdTablero = " & CStr(.IdTablero)
                            Else
                                sql = sql & " AND    IdTablero = " & CStr(.IdTablero)
                            End If
                        End If

                        If .Orden <> Cfg.Orden Then
                            If sql.Trim = String.Empty Then
                                sql = sql & " WHERE Orden = " & CStr(.Orden)
                            Else
                                sql = sql & " AND    Orden = " & CStr(.Orden)
                            End If
                        End If

                        If .Tablero <> Cfg.Tablero Then
                            If sql.Trim = String.Empty Then
                                sql = sql & " WHERE Tablero = " & CStr(.Tablero)
                            Else
                                sql = sql & " AND    Tablero = " & CStr(.Tablero)
                            End If
                        End If

                        If .Tipo.Trim.ToUpper <> Cfg.Tipo.Trim.ToUpper Then
                            If sql.Trim = String.Empty Then
                                sql = sql & " WHERE Tipo = '" & sqlEscape(.Tipo.Trim) & "'"
                            Else
                                sql = sql & " AND    Tipo = '" & sqlEscape(.Tipo.Trim) & "'"
                            End If
                        End If



                        ' With no filters set, sql stays empty and the whole table is read,
                        ' ordered by Tablero then Orden.
                        dt = CoreFoundation.Common.DataLayer.DataAccess.SQL.SQLDisconectedSchema.ExecuteDatatable(
                            "SELECT * FROM CONF_NIVEL" + sql + " ORDER BY Tablero,Orden", PROCNASA.[GLOBAL].CONFIG.SystemConnectionString)

                        ' When no rows come back, execution leaves the With block without a
                        ' Return, so the function returns Nothing.
                        If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then

                            Dim Nivel = New List(Of CLS_CONF_NIVEL)
                            For Each drw As DataRow In dt.Rows
                                If Not IsDBNull(drw("IdTablero")) Then
                                    ' Each row is reloaded through the Id constructor by its
                                    ' IdTablero. Rows whose IdTablero is null are skipped.
                                    Nivel.Add(New CLS_CONF_NIVEL(CInt(drw("IdTablero"))))
                                End If
                            Next
                            Return Nivel
                        End If
                    End With
                Else
                    ' A Nothing argument raises this exception, which the Catch below logs and
                    ' rethrows.
                    Throw New Exception("Columns configuration object is located...")
                End If

            Catch ex As Exception
                System.Console.WriteLine("Error al obtener columnas de los niveles : " & ex.Message)
                Throw ex
            End Try

        End Function

#End Region

    End Class

End Namespace
