Namespace eBook.EntityObjects

    ''' <summary>
    ''' A row of FileAttach.
    ''' </summary>
    Public Class CLS_FileAttachInfo

        Public Property Id As Integer
        Public Property FileName As String = String.Empty
        ''' <summary>
        ''' A Single keeps about seven significant digits, so a size of 16,777,217 is stored as
        ''' 16,777,216.
        ''' </summary>
        Public Property FileSize As Single
        ''' <summary>
        ''' Has no initializer, so it is Nothing, not an empty array, until bytes are assigned.
        ''' </summary>
        Public Property FileData As Byte()
        Public Property AttachDate As Date
        Public Property ContentType As String = String.Empty
        Public Property ProgramSec As String = String.Empty
        Public Property IdSec As Integer

    End Class

End Namespace
