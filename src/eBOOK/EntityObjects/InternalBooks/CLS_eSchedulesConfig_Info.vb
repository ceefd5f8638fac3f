Namespace eBook.EntityObjects.InternalBooks

    ''' <summary>
    ''' A calendar-view configuration (book eSchedulesConfig): which books give the appointments,
    ''' resources, statuses and labels, which of their columns map to each, and the date window.
    ''' </summary>
    Public Class CLS_eSchedulesConfig_Info

        ''' <summary>
        ''' The implicit values are StaticDate 0, Interval 1 and HelpTable 2. The Type of both
        ''' StartDateInfo and EndDateInfo therefore starts as StaticDate.
        ''' </summary>
        Public Enum eDateType
            StaticDate
            Interval
            HelpTable
        End Enum

        ''' <summary>
        ''' The implicit values run from Day 0 to Fixed 5, so an unset IntervalType is Day. The
        ''' class only stores this choice and IntervalValue; it computes no date from them.
        ''' </summary>
        Public Enum eIntervalType
            Day
            Week
            Month
            Year
            NextDays
            Fixed
        End Enum

        ''' <summary>
        ''' Where the window starts: a fixed date, an interval from today or a date read from a book's document.
        ''' </summary>
        Public Class CLS_StartDate_Info
            ''' <summary>
            ''' This class and CLS_EndDate_Info have the same members except the date itself, which
            ''' is StartDate here and AptEndDate there. Code that handles both classes has to name
            ''' each date separately.
            ''' </summary>
            Public Property Type As eDateType
            Public Property IntervalType As eIntervalType
            Public Property IntervalValue As Integer
            Public Property StartDate As Date
            Public Property BookName As String = String.Empty
            Public Property FieldName As String = String.Empty
            ''' <summary>
            ''' DocumentNumber is 0 when unset, alongside an empty BookName and FieldName.
            ''' </summary>
            Public Property DocumentNumber As Integer
            ''' <summary>
            ''' Exclude is False until set, in both the start and the end classes.
            ''' </summary>
            Public Property Exclude As Boolean
        End Class

        ''' <summary>
        ''' Where the window ends, as CLS_StartDate_Info.
        ''' </summary>
        Public Class CLS_EndDate_Info
            Public Property Type As eDateType
            Public Property IntervalType As eIntervalType
            Public Property IntervalValue As Integer
            Public Property AptEndDate As Date
            Public Property BookName As String = String.Empty
            Public Property FieldName As String = String.Empty
            Public Property DocumentNumber As Integer
            Public Property Exclude As Boolean
        End Class

        ''' <summary>
        ''' The columns of the appointments' book that give each appointment field.
        ''' </summary>
        Public Class CLS_AppointmentMapping_Info
            ''' <summary>
            ''' Each member holds a column name as text, not a value from that column. An empty
            ''' string is the unset state for all ten.
            ''' </summary>
            Public Property AppointmentId As String = String.Empty
            Public Property Subject As String = String.Empty
            Public Property Description As String = String.Empty
            Public Property Start As String = String.Empty
            ''' <summary>
            ''' End is bracketed because it is a VB keyword.
            ''' </summary>
            Public Property [End] As String = String.Empty
            Public Property AllDay As String = String.Empty
            Public Property Label As String = String.Empty
            Public Property Status As String = String.Empty
            Public Property Location As String = String.Empty
            Public Property ResourceId As String = String.Empty
        End Class

        ''' <summary>
        ''' The columns of a statuses', labels' or resources' book that give each field.
        ''' </summary>
        Public Class CLS_Mapping_Info
            ''' <summary>
            ''' One class serves the status, label, resource and resource-status mappings, so each
            ''' instance carries all six column names whether or not that mapping uses them.
            ''' </summary>
            Public Property Id As String = String.Empty
            Public Property DisplayName As String = String.Empty
            Public Property Color As String = String.Empty
            Public Property Image As String = String.Empty
            Public Property ParentId As String = String.Empty
            Public Property StatusId As String = String.Empty
        End Class

        Public Property Id As Integer
        Public Property Code As String = String.Empty
        Public Property Name As String = String.Empty
        Public Property Description As String = String.Empty
        Public Property OutOfInterval As Boolean
        ''' <summary>
        ''' The two time-of-day values are text, not TimeSpan, and nothing in this class parses
        ''' them.
        ''' </summary>
        Public Property AptStartDateTimeOfDay As String = String.Empty
        Public Property AptEndDateTimeOfDay As String = String.Empty
        ''' <summary>
        ''' The filter ids and the add, edit and delete process ids are 0 when unset.
        ''' </summary>
        Public Property AppointmentFilterId As Integer
        Public Property ResourceFilterId As Integer
        Public Property FlyoutHtmlText As String = String.Empty
        ''' <summary>
        ''' RefreshDataTime is an Integer whose unit this class does not fix, and it is 0 when
        ''' unset.
        ''' </summary>
        Public Property RefreshDataTime As Integer
        Public Property AddProcessId As Integer
        Public Property EditProcessId As Integer
        Public Property DeleteProcessId As Integer
        ''' <summary>
        ''' A ReadOnly auto-property with New creates its own nested instance when the configuration
        ''' object is constructed. Callers can change that instance's members but cannot replace it,
        ''' and no code shown here sets it to Nothing.
        ''' </summary>
        Public ReadOnly Property StartDateInfo As New CLS_StartDate_Info
        Public ReadOnly Property EndDateInfo As New CLS_EndDate_Info
        ''' <summary>
        ''' Each data-source string sits beside a fixed mapping instance. Assigning a new data
        ''' source therefore leaves the columns already set in that mapping unchanged.
        ''' </summary>
        Public Property AppointmentDataSource As String = String.Empty
        Public ReadOnly Property AppointmentMapping As New CLS_AppointmentMapping_Info
        Public Property AppointmentStatusDataSource As String = String.Empty
        ''' <summary>
        ''' The four CLS_Mapping_Info instances are distinct objects. Setting a column on
        ''' AppointmentStatusMapping does not change the label, resource or resource-status mapping.
        ''' </summary>
        Public ReadOnly Property AppointmentStatusMapping As New CLS_Mapping_Info
        Public Property AppointmentLabelDataSource As String = String.Empty
        Public ReadOnly Property AppointmentLabelMapping As New CLS_Mapping_Info
        Public Property ResourceDataSource As String = String.Empty
        Public ReadOnly Property ResourceMapping As New CLS_Mapping_Info
        Public Property ResourceStatusDataSource As String = String.Empty
        Public ReadOnly Property ResourceStatusMapping As New CLS_Mapping_Info

    End Class

End Namespace
