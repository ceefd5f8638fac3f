Namespace eBOOK.DataLayer

    Partial Public Class CLS_FileAttach

        ''' <summary>
        ''' The FileAttach columns every read returns; FileData is added only on request.
        ''' </summary>
        Private Const FileAttach_DefaultFields As String = "Id, FileName, FileSize, AttachDate, ContentType, ProgramSec, IdSec"

    End Class

End Namespace
