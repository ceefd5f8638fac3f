Namespace Front.EntityObjects

    ''' <summary>
    ''' The general configuration of the front end (book iFrontGeneralConfig): the ids of the books its
    ''' reports read.
    ''' </summary>
    Public Class CLS_GeneralConfigInfo
        Public Property Id As Integer
        Public Property Db_CapctBookId As Integer
        Public Property Db_DatosBookId As Integer
        Public Property Tab_EstBookId As Integer
        Public Property Tabcia73BookId As Integer
        Public Property Tab_htBookId As Integer
        Public Property Tab_tcBookId As Integer
        Public Property TabConfBookId As Integer
        Public Property FR240010BookId As Integer
    End Class

End Namespace
