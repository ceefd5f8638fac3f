' Names the task list book and holds a settable connection string.
Namespace eBook.DataLayer.InternalBooks
    Public Class CLS_TaskList
        Public Const BookName As String = "iTaskList"

        Public Property ConnectionString As String

    End Class
End Namespace
