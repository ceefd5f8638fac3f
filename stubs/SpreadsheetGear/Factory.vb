' Stand-in for the spreadsheet library SpreadsheetGear (not the real one): opens workbooks, reading them with ExcelDataReader.
Namespace SpreadsheetGear

    ''' <summary>
    ''' In this stub the workbook set has no members, unlike SpreadsheetGear's IWorkbookSet, which
    ''' offers its open workbooks and locking.
    ''' </summary>
    Public Interface IWorkbookSet
    End Interface

    Public Interface ISheet
        ReadOnly Property Name As String
    End Interface

    Public Interface ISheets
        ReadOnly Property Count As Integer
        Function Item(ByVal Index As Integer) As ISheet
    End Interface

    Public Interface IWorkbook
        ReadOnly Property FullName As String
        ReadOnly Property Sheets As ISheets
        Function GetDataSet(ByVal Flags As Data.GetDataFlags) As DataSet
    End Interface

    Public NotInheritable Class Factory

        Private Class WorkbookSet
            Implements IWorkbookSet
        End Class

        Private Class Sheet
            Implements ISheet
            Public Property Name As String Implements ISheet.Name
        End Class

        Private Class SheetList
            Implements ISheets
            Public ReadOnly Tables As DataTableCollection
            Public Sub New(ByVal Tables As DataTableCollection)
                Me.Tables = Tables
            End Sub
            Public ReadOnly Property Count As Integer Implements ISheets.Count
                Get
                    Return Tables.Count
                End Get
            End Property
            Public Function Item(ByVal Index As Integer) As ISheet Implements ISheets.Item
                Return New Sheet With {.Name = Tables(Index).TableName}
            End Function
        End Class

        Private Class Workbook
            Implements IWorkbook
            Public Property FullName As String Implements IWorkbook.FullName
            ''' <summary>A table a sheet, named after it; the sheet's first row names the columns.</summary>
            Public ReadOnly Contents As New DataSet()
            Public ReadOnly Property Sheets As ISheets Implements IWorkbook.Sheets
                Get
                    Return New SheetList(Contents.Tables)
                End Get
            End Property
            ''' <summary>A copy of the sheets' data; the flags are taken and not read.</summary>
            Public Function GetDataSet(ByVal Flags As Data.GetDataFlags) As DataSet Implements IWorkbook.GetDataSet
                Return Contents.Copy()
            End Function
        End Class

        Public Shared Function GetWorkbookSet() As IWorkbookSet
            Return New WorkbookSet()
        End Function

        ''' <summary>
        ''' Opens the workbook and reads every sheet; a file that is not a workbook raises.
        ''' </summary>
        Public Shared Function GetWorkbook(ByVal FileName As String) As IWorkbook
            Dim Book As New Workbook With {.FullName = FileName}
            Using Stream As FileStream = File.Open(FileName, FileMode.Open, FileAccess.Read)
                Using Reader As ExcelDataReader.IExcelDataReader = ExcelDataReader.ExcelReaderFactory.CreateReader(Stream)
                    Do
                        Dim Table As DataTable = Book.Contents.Tables.Add(Reader.Name)
                        While Reader.Read()
                            If Table.Columns.Count = 0 Then
                                For Column As Integer = 0 To Reader.FieldCount - 1
                                    Table.Columns.Add(Convert.ToString(Reader.GetValue(Column)), GetType(Object))
                                Next
                            Else
                                Dim Values(Table.Columns.Count - 1) As Object
                                For Column As Integer = 0 To Math.Min(Reader.FieldCount, Values.Length) - 1
                                    Values(Column) = If(Reader.GetValue(Column), DBNull.Value)
                                Next
                                Table.Rows.Add(Values)
                            End If
                        End While
                    Loop While Reader.NextResult()
                End Using
            End Using
            Return Book
        End Function

    End Class

End Namespace

Namespace SpreadsheetGear.Data

    <Flags>
    Public Enum GetDataFlags
        None = 0
    End Enum

End Namespace
