Namespace eBOOK.EntityObjects.InternalBooks

    ''' <summary>
    ''' Columns of the internal book iCursosxCiclosEscolares: the course given in a school cycle.
    ''' </summary>
    Public Class CLS_CursosxCiclosEscolaresInfo

        Public Const CicloIdFieldName As String = "CicloId"
        Public Const CursoIdFieldName As String = "CursoId"

    End Class

End Namespace
