Namespace eBook.EntityObjects.InternalBooks

    ''' <summary>
    ''' A signature cycle of the internal book iCicloDeFirmas: how the documents of a book are signed.
    ''' </summary>
    Public Class CLS_CicloDeFirmasInfo

        Public Property Id As Integer
        Public Property Clave As String = String.Empty
        Public Property BookId As Integer
        Public Property Descripcion As String = String.Empty
        Public Property Nombre As String = String.Empty
        Public Property TipodeCiclo As Integer
        Public Property PermitirCancelar As Boolean
        Public Property PermitirDescartar As Boolean
        Public Property ProcesoTerminalCiclo As Integer
        Public Property UseSchedule As Boolean
        Public Property ScheduleId As Integer
        Public Property ActivarFirmaLote As Boolean
        Public Property AutoFinalizaProceso As Boolean
        Public Property ReporteLotes As Integer
        Public Property ActivaDevolucion As Boolean
        Public Property ReporteDevolucion As Integer
        Public Property CamposValidacionSustitucion As String = String.Empty

    End Class

    ''' <summary>
    ''' The book of the signature cycles.
    ''' </summary>
    Public NotInheritable Class iCicloDeFirmasInfo
        Public Const BookName As String = eBOOK.DataLayer.InternalBooks.CLS_CicloDeFirmasDAL.BookName
    End Class

    ''' <summary>
    ''' The book of the signing processes (Id, Clave, Descripcion) that a cycle ends with.
    ''' </summary>
    Public NotInheritable Class iProcesoDeFirmaInfo
        Public Const BookName As String = "iProcesoDeFirma"
    End Class

End Namespace
