Namespace Welravia.EntityObjects

    ''' <summary>
    ''' An item of a task list (CNF_TaskList_Det). Texts start empty: FindBy filters on what differs from a new object.
    ''' </summary>
    Public Class CLS_TaskItemInfo

        Public Property TaskListId As Integer
        Public Property ItemId As Integer
        Public Property ItemDescription As String = String.Empty
        Public Property ItemTypeId As Integer
        Public Property ItemParam As String = String.Empty
        Public Property ItemOrder As Integer
        Public Property NextItemSucc As Integer
        Public Property NextItemFail As Integer
        Public Property EnabledStatus As Integer
        Public Property ExecutionStatus As Integer
        Public Property LastExecution As Date
        Public Property InputVariables As String = String.Empty
        Public Property OutputVariables As String = String.Empty

    End Class

End Namespace
