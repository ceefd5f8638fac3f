Namespace Welravia

    ''' <summary>
    ''' SQL statements of the Welravia data layer that callers complete with their own WHERE.
    ''' </summary>
    Public Class SQLSentences

        Public Const Sql_delete_cnf_tasklist_det As String = "DELETE FROM CNF_TaskList_Det"

    End Class

End Namespace
