Namespace eBook.EntityObjects.InternalBooks

    ''' <summary>
    ''' A record of the internal book ProceduresDb.
    ''' </summary>
    Public Class CLS_ProceduresDbInfo

        Public Property Id As Integer
        Public Property Code As String = String.Empty
        Public Property Name As String = String.Empty
        Public Property Description As String = String.Empty
        Public Property StoredProcedure As String = String.Empty
        ''' <summary>
        ''' InteractiveMode and ConfirmationMenssage are separate properties. This class does not
        ''' tie the message to the mode, and the message starts empty.
        ''' </summary>
        Public Property InteractiveMode As Boolean
        Public Property ConfirmationMenssage As String = String.Empty

    End Class

End Namespace
