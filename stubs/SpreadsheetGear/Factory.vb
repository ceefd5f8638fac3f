' Stand-in for the spreadsheet library SpreadsheetGear (not the real one): opens workbooks, reading them with ExcelDataReader.
Namespace SpreadsheetGear

    Public Interface IWorkbookSet
    End Interface

    Public Interface IWorkbook
        ReadOnly Property FullName As String
    End Interface

    Public NotInheritable Class Factory

        Private Class WorkbookSet
            Implements IWorkbookSet
        End Class

        Private Class Workbook
            Implements IWorkbook
            Public Property FullName As String Implements IWorkbook.FullName
        End Class

        Public Shared Function GetWorkbookSet() As IWorkbookSet
            Return New WorkbookSet()
        End Function

        ''' <summary>
        ''' Opens the workbook and reads every sheet through; a file that is not a workbook raises.
        ''' </summary>
        Public Shared Function GetWorkbook(ByVal FileName As String) As IWorkbook
            Using Stream As FileStream = File.Open(FileName, FileMode.Open, FileAccess.Read)
                Using Reader As ExcelDataReader.IExcelDataReader = ExcelDataReader.ExcelReaderFactory.CreateReader(Stream)
                    Do
                        While Reader.Read()
                        End While
                    Loop While Reader.NextResult()
                End Using
            End Using
            Return New Workbook With {.FullName = FileName}
        End Function

    End Class

End Namespace
