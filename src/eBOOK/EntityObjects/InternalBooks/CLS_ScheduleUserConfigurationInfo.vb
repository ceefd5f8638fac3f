Namespace eBook.EntityObjects.InternalBooks

    ''' <summary>
    ''' The agenda's display preferences (the single record of iScheduleUserConfig).
    ''' </summary>
    Public Class CLS_ScheduleUserConfigurationInfo

        ''' <summary>
        ''' InitialHour and FinalHour are text and are neither parsed nor checked in this class.
        ''' </summary>
        Public Property InitialHour As String = String.Empty
        Public Property FinalHour As String = String.Empty
        ''' <summary>
        ''' Interval, AnticipationDays, ViewExpiredActivities, GroupType and ActiveViewType are
        ''' typed Object. They start as Nothing and accept a value of any type, so a reader has to
        ''' test for Nothing and convert each one itself.
        ''' </summary>
        Public Property Interval As Object
        Public Property AnticipationDays As Object
        Public Property ViewExpiredActivities As Object
        Public Property GroupType As Object
        Public Property ActiveViewType As Object
        ''' <summary>
        ''' Each colour is a System.Drawing.Color structure. An unset colour equals Color.Empty
        ''' (IsEmpty is True), not a visible colour.
        ''' </summary>
        Public Property BackgroundColor As Drawing.Color
        Public Property DurationColor As Drawing.Color
        Public Property TextColor As Drawing.Color
        Public Property BackgroundInProcessColor As Drawing.Color
        Public Property DurationInProcessColor As Drawing.Color
        Public Property TextInProcessColor As Drawing.Color
        Public Property BackgroundFinishedColor As Drawing.Color
        Public Property DurationFinishedColor As Drawing.Color
        Public Property TextFinishedColor As Drawing.Color
        Public Property BackgroundCancelledColor As Drawing.Color
        Public Property DurationCancelledColor As Drawing.Color
        Public Property TextCancelledColor As Drawing.Color
        ''' <summary>
        ''' The Finalizado colours are a set separate from the Finished colours, and this class ties
        ''' neither set to an eStatus value.
        ''' </summary>
        Public Property BackgroundFinalizadoColor As Drawing.Color
        Public Property DurationFinalizadoColor As Drawing.Color
        Public Property TextFinalizadoColor As Drawing.Color

    End Class

End Namespace
