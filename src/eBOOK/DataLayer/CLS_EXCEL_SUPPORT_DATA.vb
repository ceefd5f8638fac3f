' Helpers for importing outside data: doubling quotes for SQL literals, checking that a path names
' an openable .xls workbook or a .dbf file, checking that a file exists and getting its size, and
' loading a whole dBASE table into a DataTable through the Jet OLE DB provider. QueryDBF builds
' the SELECT and hands the connection to OLEDB_getQueryTable, which fills the table. Failures in
' either are printed to the console and give a Nothing result instead of an exception.
Imports System.Data.OleDb
Imports System.IO
Imports SpreadsheetGear

Namespace eBOOK.DataLayer

Public Class CLS_EXCEL_SUPPORT_DATA
    ''' <summary>
    ''' Doubles every single quote so the text can sit inside a '...' SQL literal, e.g. O'Neil
    ''' becomes O''Neil; a Nothing input gives an empty string.
    ''' </summary>
    Public Shared Function sqlEscape(ByVal s As String) As String
        Dim curIndex As Integer = 0
        If (s Is Nothing OrElse IsDBNull(s)) Then
            Return String.Empty
        End If
        Dim cs As String = s
        While True
            curIndex = cs.IndexOf("'", curIndex)
            If (curIndex < 0) Then
                Exit While
            End If
            cs = cs.Insert(curIndex, "'")
            ' Moves past both the inserted quote and the original one, so the next search starts
            ' after the pair and the loop ends.
            curIndex += 2
        End While
        Return cs
    End Function

    Public Shared Function isValidExcelOrDbfFile(ByVal fileName As String) As Boolean
        ' UCase makes the check case-insensitive. A .DBF file is accepted on its name alone, and
        ' only .XLS (not .xlsx) is opened to test it.
        Dim extension As String = UCase(Path.GetExtension(fileName))
        If extension = ".XLS" Then
            Return IsValidExcelFile(fileName)
        ElseIf extension = ".DBF" Then
            Return True
        Else
            Return False
        End If
    End Function

    Private Shared Function IsValidExcelFile(ByVal s As String) As Boolean
        ' The file counts as valid if SpreadsheetGear can open the workbook; any exception while
        ' opening gives False.
        Try
            Dim workbookSet As IWorkbookSet = Factory.GetWorkbookSet
            Dim work As IWorkbook = Factory.GetWorkbook(s)
            Return True
        Catch
            Return False
        End Try
    End Function

    Public Shared Function ValidaArchivoExista(ByVal fileName As String, ByRef length As Long) As Boolean
        Try
            length = 0

            ' A blank name counts as success with length 0. False comes only from a named file
            ' that is missing or from an exception.
            If fileName.Trim <> String.Empty Then
                Dim fileInfo As New FileInfo(fileName.Trim)
                If (Not fileInfo.Exists) Then
                    Return False
                Else
                    length = fileInfo.Length
                End If
            End If
            Return True
        Catch
            Return False
        End Try
    End Function

    Public Shared Function QueryDBF(ByVal TablaDBF As String, ByVal path As String) As DataTable
        Dim table As DataTable = New DataTable
        Dim sSQL As String

        ' Jet's xBase provider takes a folder as its data source and reads tables as files in it,
        ' so an empty folder falls back to C:\.
        If path.Length = 0 Then
            path = "C:\"
        End If

        Try
            Using conexi As OleDbConnection = New OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0; Data Source=" + Trim(path) + ";Extended Properties = ""xBase 4""")
            ' A ']' would end the bracketed name early, so such names are refused; the exception
            ' goes to the catch below and the result is Nothing.
            If Trim(TablaDBF).IndexOf("]"c) >= 0 Then
                Throw New ArgumentException("Nombre de tabla dbf no válido: " + Trim(TablaDBF))
            End If
            sSQL = "SELECT * FROM [" + Trim(TablaDBF) + "];"

            table = OLEDB_getQueryTable(conexi, sSQL)
            If Not table Is Nothing Then
                table.TableName = Trim(TablaDBF)
            End If
            End Using

        Catch ex As Exception
            Console.WriteLine("Ocurrio un error al querer cargar la tabla dbf. Detalle: " + ex.Message, "Atención")
            Return Nothing
        End Try

        Return table
    End Function

    Private Shared Function OLEDB_getQueryTable(ByVal conexi As OleDbConnection, ByVal sSQL As String) As DataTable
        Dim ret As DataTable = Nothing
        Dim dt As DataTable = New DataTable

        OLEDB_getQueryTable = Nothing

        Try
            ' The adapter opens the connection for Fill and closes it afterwards. On failure ret
            ' stays Nothing, and QueryDBF passes that on.
            Using command As OleDbDataAdapter = New OleDbDataAdapter(sSQL, conexi)
                command.Fill(dt)
            End Using

            ret = dt

        Catch ex As Exception
            Console.WriteLine("Error al leer tabla: " + ex.Message)
        End Try

        OLEDB_getQueryTable = ret
    End Function

End Class

End Namespace
