' Loads, holds and saves the column setup stored in BOOK_VIRTUAL_COLUMN_CONF for one book. Each
' database row describes one column and fills the same index in the parallel arrays IncludeColumn,
' ColumnName, ColumnType, KeyColumn and OriginalName. The constructors fill those arrays, and fill
' the scalar fields from the first row; ColumnCode then lists positions in the arrays. saveConf
' writes the instance back by deleting and reinserting its rows, while the shared getConfigInfo
' and replaceConfigInfo read and rewrite rows by template code alone. Database errors are shown in
' a message box instead of being thrown, so callers see defaults, -1 codes or Nothing.
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.PROCNASA.BusinessLayer

Namespace eBOOK.DataLayer

Public Class CLS_FILE_VIRTUAL_CNF_DATA
    ''' <summary>
    ''' Read once when the type is first used; every query here uses its CONN_STRING_BOOK.
    ''' </summary>
    Private Shared CONFIG As CLS_Config99 = LORVAVEX.PROCNASA.[GLOBAL].CONFIG

    ''' <summary>
    ''' Each array starts with one Nothing element, not zero elements, and codes of -1 mark an
    ''' instance with no loaded book. _indNC stays Nothing.
    ''' </summary>
    Public Sub New()

        _WorkSheetName = String.Empty
        _BookName = String.Empty
        _IncludeColumn = New String(0) {}
        _ColumnName = New String(0) {}
        _ColumnType = New String(0) {}
        _KeyColumn = New String(0) {}
        _OriginalName = New String(0) {}
        _BookCode = -1
        _TemplateCode = -1
        _LastImportState = 1
    End Sub

    ''' <summary>
    ''' Loads the rows matching all three keys, the same keys saveConf deletes by, so a saved
    ''' instance can be reloaded here. Quotes in bookname are doubled for the literal. When no rows
    ''' match, the defaults set below remain.
    ''' </summary>
    Public Sub New(ByVal bookCode As Integer, ByVal templatecode As Integer, ByVal bookname As String)
        'cargar configuracion de acuerdo a parametros
        Dim data As New CLS_DATA(CONFIG.CONN_STRING_BOOK)
        Dim i As Integer
        Dim dataSet As New System.Data.DataSet("KEEP-ALL")
        Dim j As Integer
        Dim Query As String
        Dim Tot_Rows As Integer

        j = 0

        _WorkSheetName = String.Empty
        _BookName = String.Empty
        _IncludeColumn = New String(0) {}
        _ColumnName = New String(0) {}
        _ColumnType = New String(0) {}
        _KeyColumn = New String(0) {}
        _OriginalName = New String(0) {}
        _BookCode = -1
        _TemplateCode = -1
        _LastImportState = 1

        Try
            Query = "SELECT * " _
            + " FROM  BOOK_VIRTUAL_COLUMN_CONF " _
            + " WHERE  book_code=" & CStr(bookCode) _
            + " and template_code=" & CStr(templatecode) _
            + " and BOOK_NAME='" & Replace(bookname, "'", "''") & "'"
            data.SetDataAdapter_(Query)
            data.DataAdapter.Fill(dataSet, "Table")
            Tot_Rows = dataSet.Tables("Table").Rows.Count

            If Tot_Rows > 0 Then
                Me.WorkSheetName = dataSet.Tables("Table").Rows(0)("WORKSHEET_NAME").ToString().Trim()
                Me.BookName = dataSet.Tables("Table").Rows(0)("BOOK_NAME").ToString().Trim()
                Me.bookCode = bookCode
                Me.templateCode = templatecode

                ' CDate fails on a null LAST_IMPORT_DATE. The catch then shows the message, and the
                ' codes and column arrays keep the defaults of a book that was not found.
                Me.lastImportDate = CDate(dataSet.Tables("Table").Rows(0)("LAST_IMPORT_DATE"))
                Me.lastFileImported = dataSet.Tables("Table").Rows(0)("LAST_FILE_IMPORTED") 'GUARDO LA INFORMACION DEL ULTIMO ARCHIVO IMPORTADO

                ' The arrays are sized to the row count, so index k in every array describes
                ' result row k.
                ReDim IncludeColumn(Tot_Rows - 1)
                ReDim ColumnName(Tot_Rows - 1)
                ReDim ColumnType(Tot_Rows - 1)
                ReDim KeyColumn(Tot_Rows - 1)
                ReDim OriginalName(Tot_Rows - 1)

                For i = 1 To Tot_Rows
                    IncludeColumn(i - 1) = dataSet.Tables("Table").Rows(i - 1)("INCLUIDO")
                    ColumnName(i - 1) = dataSet.Tables("Table").Rows(i - 1)("COLUMN_NAME")
                    ColumnType(i - 1) = dataSet.Tables("Table").Rows(i - 1)("COLUMN_TYPE")
                    KeyColumn(i - 1) = dataSet.Tables("Table").Rows(i - 1)("COLUMN_KEY")
                    OriginalName(i - 1) = dataSet.Tables("Table").Rows(i - 1)("ORIGINAL_NAME")
                Next

                j = 0
                ' Here every row is listed whatever its INCLUIDO value; for 3 rows ColumnCode
                ' becomes {0, 1, 2}.
                For i = 1 To Tot_Rows
                    ' The array grows by one slot per pass while keeping earlier entries.
                    ReDim Preserve _indNC(j)
                    _indNC(j) = i - 1
                    j += 1
                Next

            End If

        Catch e As Exception
            ' Only the codes are reset. A failure after the ReDims leaves the arrays resized but
            ' only partly filled.
            _BookCode = -1
            _TemplateCode = -1
            System.Windows.Forms.MessageBox.Show("Error abriendo el reporte y las columnas de la plantilla solicitada. " + e.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Filters by book code alone; the template code is taken from the first returned row instead
    ''' of being passed in.
    ''' </summary>
    Public Sub New(ByVal BookId As Integer)

        'cargar configuracion de acuerdo a parametros
        Dim data As New CLS_DATA(CONFIG.CONN_STRING_BOOK)
        Dim i As Integer
        Dim dataSet As New System.Data.DataSet("KEEP-ALL")
        Dim j As Integer
        Dim Query As String
        Dim Tot_Rows As Integer

        j = 0

        _WorkSheetName = String.Empty
        _BookName = String.Empty
        _IncludeColumn = New String(0) {}
        _ColumnName = New String(0) {}
        _ColumnType = New String(0) {}
        _KeyColumn = New String(0) {}
        _OriginalName = New String(0) {}
        _BookCode = -1
        _TemplateCode = -1
        _LastImportState = 1

        Try
            Query = "SELECT * " _
            + " FROM  BOOK_VIRTUAL_COLUMN_CONF " _
            + " WHERE  book_code=" & CStr(BookId) _
            + "ORDER BY COLUMN_CODE"
            data.SetDataAdapter_(Query)
            data.DataAdapter.Fill(dataSet, "Table")
            Tot_Rows = dataSet.Tables("Table").Rows.Count

            If Tot_Rows > 0 Then
                Me.WorkSheetName = dataSet.Tables("Table").Rows(0)("WORKSHEET_NAME").ToString().Trim()
                Me.BookName = dataSet.Tables("Table").Rows(0)("BOOK_NAME").ToString().Trim()
                Me.bookCode = BookId
                Me.templateCode = dataSet.Tables("Table").Rows(0)("TEMPLATE_CODE")

                Me.lastImportDate = CDate(dataSet.Tables("Table").Rows(0)("LAST_IMPORT_DATE"))
                Me.lastFileImported = dataSet.Tables("Table").Rows(0)("LAST_FILE_IMPORTED") 'GUARDO LA INFORMACION DEL ULTIMO ARCHIVO IMPORTADO

                ReDim IncludeColumn(Tot_Rows - 1)
                ReDim ColumnName(Tot_Rows - 1)
                ReDim ColumnType(Tot_Rows - 1)
                ReDim KeyColumn(Tot_Rows - 1)
                ReDim OriginalName(Tot_Rows - 1)

                For i = 1 To Tot_Rows
                    IncludeColumn(i - 1) = dataSet.Tables("Table").Rows(i - 1)("INCLUIDO")
                    ColumnName(i - 1) = dataSet.Tables("Table").Rows(i - 1)("COLUMN_NAME")
                    ColumnType(i - 1) = dataSet.Tables("Table").Rows(i - 1)("COLUMN_TYPE")
                    KeyColumn(i - 1) = dataSet.Tables("Table").Rows(i - 1)("COLUMN_KEY")
                    OriginalName(i - 1) = dataSet.Tables("Table").Rows(i - 1)("ORIGINAL_NAME")
                Next

                j = 0
                For i = 1 To Tot_Rows
                    ' Only rows with INCLUIDO = "Y" get a position. For INCLUIDO values Y, N, Y,
                    ' ColumnCode becomes {0, 2}. If no row matches, _indNC stays Nothing.
                    If IncludeColumn(i - 1) = "Y" Then
                        ReDim Preserve _indNC(j)
                        _indNC(j) = i - 1
                        j += 1
                    End If
                Next

            End If

        Catch e As Exception
            _BookCode = -1
            _TemplateCode = -1
            System.Windows.Forms.MessageBox.Show("Error abriendo el reporte y las columnas de la plantilla solicitada. " + e.Message)
        End Try
    End Sub

    Private _LastImportState As Integer

    Private _LastImportDate As DateTime
    Public Property lastImportDate() As DateTime
        Get
            Return _LastImportDate
        End Get
        Set(ByVal Value As DateTime)
            _LastImportDate = Value
        End Set
    End Property
    Private _LastfIleImported As String
    Public Property lastFileImported() As String
        Get
            Return _LastfIleImported
        End Get
        Set(ByVal Value As String)
            _LastfIleImported = Value
        End Set
    End Property


    Private _BookCode As Integer
    Public Property bookCode() As Integer
        Get
            Return _BookCode
        End Get
        Set(ByVal Value As Integer)
            _BookCode = Value
        End Set
    End Property

    Private _TemplateCode As Integer
    Public Property templateCode() As Integer
        Get
            Return _TemplateCode
        End Get
        Set(ByVal Value As Integer)
            _TemplateCode = Value
        End Set
    End Property

    Private _WorkSheetName As String
    Public Property WorkSheetName() As String
        Get
            Return _WorkSheetName
        End Get
        Set(ByVal Value As String)
            _WorkSheetName = Value
        End Set
    End Property

    Private _BookName As String
    Public Property BookName() As String
        Get
            Return _BookName
        End Get
        Set(ByVal Value As String)
            _BookName = Value
        End Set
    End Property

    Private _IncludeColumn() As String
    Public Property IncludeColumn() As String()
        Get
            Return _IncludeColumn
        End Get
        Set(ByVal Value() As String)
            _IncludeColumn = Value
        End Set
    End Property

    Private _KeyColumn() As String
    Public Property KeyColumn() As String()
        Get
            Return _KeyColumn
        End Get
        Set(ByVal Value() As String)
            _KeyColumn = Value
        End Set
    End Property

    Private _ColumnName() As String
    Public Property ColumnName() As String()
        Get
            Return _ColumnName
        End Get
        Set(ByVal Value() As String)
            _ColumnName = Value
        End Set
    End Property

    Private _OriginalName() As String
    Public Property OriginalName() As String()
        Get
            Return _OriginalName
        End Get
        Set(ByVal Value() As String)
            _OriginalName = Value
        End Set
    End Property

    Private _ColumnType() As String
    Public Property ColumnType() As String()
        Get
            Return _ColumnType
        End Get
        Set(ByVal Value() As String)
            _ColumnType = Value
        End Set
    End Property

    ''' <summary>
    ''' Holds positions in the parallel arrays (0-based row indexes), not COLUMN_CODE values from
    ''' the database.
    ''' </summary>
    Private _indNC() As Integer
    Public Property ColumnCode() As Integer()
        Get
            Return _indNC
        End Get
        Set(ByVal Value() As Integer)
            _indNC = Value
        End Set
    End Property

    ''' <summary>
    ''' Deletes the stored rows for this book, template and name, then inserts one row per entry.
    ''' Both statements are sent in a single ExecuteNonQuery call. LAST_IMPORT_DATE is set to
    ''' GETDATE() by the database.
    ''' </summary>
    Public Sub saveConf()
        Dim sqlcmd As String

        Try
            sqlcmd = "DELETE FROM book_virtual_column_conf WHERE BOOK_CODE = " & CStr(Me._BookCode) & " AND " _
            & "TEMPLATE_CODE = " & CStr(Me._TemplateCode) & " AND book_name ='" & Replace(Me._BookName, "'", "''") & "';"
            Dim separador As String = vbCrLf + "insert into book_virtual_column_conf" _
                + " (BOOK_CODE, TEMPLATE_CODE,WORKSHEET_NAME,BOOK_NAME,LAST_IMPORT_DATE,LAST_FILE_IMPORTED,INCLUIDO,COLUMN_NAME,COLUMN_TYPE,COLUMN_KEY,ORIGINAL_NAME) VALUES ("
            ' The loop runs _IncludeColumn.Length times and indexes the other four arrays with the
            ' same i, so they must be at least as long. Every inserted row repeats the same book,
            ' template, worksheet and name values. With 2 columns the batch is one DELETE followed
            ' by 2 INSERTs, joined by CRLF.
            For i = 1 To (_IncludeColumn.Length)
                sqlcmd = sqlcmd + separador _
                + CStr(Me._BookCode) + "," _
                + CStr(Me._TemplateCode) + ",'" _
                + Replace(Me._WorkSheetName, "'", "''") + "','" _
                + Replace(Me._BookName, "'", "''") + "',GETDATE(),'" _
                + Replace(_lastFileImported, "'", "''") + "','" _
                + Replace(_IncludeColumn(i - 1), "'", "''") + "','" _
                + Replace(_ColumnName(i - 1), "'", "''") + "','" _
                + Replace(_ColumnType(i - 1), "'", "''") + "','" _
                + Replace(_KeyColumn(i - 1), "'", "''") + "','" _
                + Replace(_OriginalName(i - 1), "'", "''") + "');"
            Next

            ' Errors are caught below and only shown to the user. The Sub returns nothing, so a
            ' caller cannot tell whether the save took place.
            SqlHelper.ExecuteNonQuery(sqlcmd, CONFIG.CONN_STRING_BOOK)

        Catch e2 As Exception
            System.Windows.Forms.MessageBox.Show("Error guardando la configuración: " + e2.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Trae la información de configuración del archivo de un template.
    ''' </summary>
    Public Shared Function getConfigInfo(ByVal templateId As Integer) As DataTable
        Dim dt As DataTable
        Try
            ' Selects included columns for the template across every book code. On failure the
            ' user sees a message and gets Nothing.
            dt = SqlHelper.ExecuteDatatable("SELECT COLUMN_NAME, ORIGINAL_NAME, COLUMN_TYPE FROM BOOK_VIRTUAL_COLUMN_CONF WHERE TEMPLATE_CODE=" & CStr(templateId) & " AND INCLUIDO='Y' ORDER BY COLUMN_CODE", CONFIG.CONN_STRING_BOOK)
            Return dt
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("Error al consultar información de configuración del template. Detalle: " & ex.Message, "Atención")
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Actualiza la información de configuración del archivo de un template.
    ''' </summary>
    Public Shared Function replaceConfigInfo(ByVal templateId As Integer, ByVal dt As DataTable) As Integer
        Dim stmtSql As String
        Try
            ' Returns -1 both for a missing table and for any failure below, and 0 when the batch
            ' ran.
            If IsNothing(dt) Then Return -1
            ' Deletes every row with this template code, whatever its book code. An empty dt
            ' therefore only clears the template.
            stmtSql = "DELETE FROM BOOK_VIRTUAL_COLUMN_CONF WHERE TEMPLATE_CODE=" & CStr(templateId) & ";"
            Dim separador As String = vbCrLf
            For i = 1 To dt.Rows.Count
                ' dt must have WORKSHEET_NAME, LAST_FILE_IMPORTED, INCLUIDO, COLUMN_NAME and
                ' COLUMN_TYPE columns; a missing one throws and the result is -1. BOOK_CODE and
                ' COLUMN_KEY take the database DEFAULT. BOOK_NAME, ORIGINAL_NAME and
                ' LAST_IMPORT_DATE are left out, so they get whatever the table supplies.
                stmtSql += separador + "INSERT INTO BOOK_VIRTUAL_COLUMN_CONF " _
                + "(BOOK_CODE, TEMPLATE_CODE, WORKSHEET_NAME, LAST_FILE_IMPORTED, INCLUIDO, COLUMN_NAME, COLUMN_TYPE, COLUMN_KEY) VALUES " _
                + "(DEFAULT, " + CStr(templateId) + ",'" + Replace(dt.Rows(i - 1)("WORKSHEET_NAME").ToString().Trim(), "'", "''") _
                + "', '" + Replace(dt.Rows(i - 1)("LAST_FILE_IMPORTED").ToString().Trim(), "'", "''") _
                + "','" + Replace(dt.Rows(i - 1)("INCLUIDO").ToString().Trim(), "'", "''") _
                + "','" + Replace(dt.Rows(i - 1)("COLUMN_NAME").ToString().Trim(), "'", "''") _
                + "','" + Replace(dt.Rows(i - 1)("COLUMN_TYPE").ToString().Trim(), "'", "''") + "', DEFAULT);"
            Next

            SqlHelper.ExecuteNonQuery(stmtSql, CONFIG.CONN_STRING_BOOK)
            Return 0

        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("Error al actualizar el archivo. Detalle: " & ex.Message)
            Return -1
        End Try
    End Function

End Class


End Namespace
