Imports System.Drawing

Namespace eBook.EntityObjects.InternalBooks

    ''' <summary>
    ''' The agenda's display preferences (the single record of iScheduleUserConfig).
    ''' </summary>
    Public Class CLS_ScheduleUserConfigurationInfo

        Public Property InitialHour As String = String.Empty
        Public Property FinalHour As String = String.Empty
        Public Property Interval As Object
        Public Property AnticipationDays As Object
        Public Property ViewExpiredActivities As Object
        Public Property GroupType As Object
        Public Property ActiveViewType As Object
        Public Property BackgroundColor As Color
        Public Property DurationColor As Color
        Public Property TextColor As Color
        Public Property BackgroundInProcessColor As Color
        Public Property DurationInProcessColor As Color
        Public Property TextInProcessColor As Color
        Public Property BackgroundFinishedColor As Color
        Public Property DurationFinishedColor As Color
        Public Property TextFinishedColor As Color
        Public Property BackgroundCancelledColor As Color
        Public Property DurationCancelledColor As Color
        Public Property TextCancelledColor As Color
        Public Property BackgroundFinalizadoColor As Color
        Public Property DurationFinalizadoColor As Color
        Public Property TextFinalizadoColor As Color

    End Class

End Namespace
