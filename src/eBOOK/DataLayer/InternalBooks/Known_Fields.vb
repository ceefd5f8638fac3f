Namespace eBOOK.DataLayer.InternalBooks

    ''' <summary>
    ''' Column names of the agenda preferences' book; each value is the member's own name.
    ''' </summary>
    Public NotInheritable Class Known_Fields
        ''' <summary>
        ''' Initial_Hour, Final_Hour and Interval are only column names here. Nothing in this class
        ''' fixes their units or range.
        ''' </summary>
        Public Const Initial_Hour As String = "Initial_Hour"
        Public Const Final_Hour As String = "Final_Hour"
        Public Const Interval As String = "Interval"
        Public Const Anticipation_Days As String = "Anticipation_Days"
        Public Const View_Expired_Activities As String = "View_Expired_Activities"
        ''' <summary>
        ''' Colors come in threes (Background, Duration, Text) for each activity state: the
        ''' unsuffixed default, In_Process, Finished, Cancelled and Postponed. That makes fifteen
        ''' color columns in all.
        ''' </summary>
        Public Const Background_Color As String = "Background_Color"
        Public Const Duration_Color As String = "Duration_Color"
        Public Const Text_Color As String = "Text_Color"
        Public Const Background_In_Process_Color As String = "Background_In_Process_Color"
        Public Const Duration_In_Process_Color As String = "Duration_In_Process_Color"
        Public Const Text_In_Process_Color As String = "Text_In_Process_Color"
        Public Const Background_Finished_Color As String = "Background_Finished_Color"
        Public Const Duration_Finished_Color As String = "Duration_Finished_Color"
        Public Const Text_Finished_Color As String = "Text_Finished_Color"
        Public Const Background_Cancelled_Color As String = "Background_Cancelled_Color"
        Public Const Duration_Cancelled_Color As String = "Duration_Cancelled_Color"
        Public Const Text_Cancelled_Color As String = "Text_Cancelled_Color"
        Public Const Background_Postponed_Color As String = "Background_Postponed_Color"
        ''' <summary>
        ''' These two members and their values are in lower case, unlike Background_Postponed_Color.
        ''' The string exactly as written is what names the column.
        ''' </summary>
        Public Const duration_postponed_color As String = "duration_postponed_color"
        Public Const text_postponed_color As String = "text_postponed_color"
        Public Const Group_Type As String = "Group_Type"
        ''' <summary>
        ''' ActiveViewType has no underscores, unlike every other column in this class.
        ''' </summary>
        Public Const ActiveViewType As String = "ActiveViewType"
    End Class

End Namespace
