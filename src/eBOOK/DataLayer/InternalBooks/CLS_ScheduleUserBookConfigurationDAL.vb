' Reads, creates and updates the single schedule user configuration record kept in the book named
' by BookName. GetEntityObject resolves that book to its header table through CLS_MAESTRA, runs a
' query on it and maps the first row onto a CLS_ScheduleUserConfigurationInfo, turning stored ARGB
' integers back into colors. Insert and Update go the other way: they flatten the same properties
' into a list of CLS_FieldValues, with colors reduced through ToArgb, and hand it to
' Functions.InsertinBook or Functions.UpdateinBook. All three methods use the same Known_Fields
' columns, so a new setting must be added to every one of them to round-trip. Failures are handled
' differently in each method: GetEntityObject shows a dialog and returns Nothing, Insert logs and
' rethrows, and Update lets exceptions propagate.
Imports System.Drawing
Imports System.Windows.Forms
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.Common.Extensions
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.InternalBooks
Imports LORVAVEX.PROCNASA.[GLOBAL]


Namespace eBook.DataLayer.InternalBooks
    ''' <summary>
    ''' This class implements the methods to create, modify, search and delete the user configuration register
    ''' </summary>
    ''' <remarks></remarks>
    Public Class CLS_ScheduleUserBookConfigurationDAL
        ''' <summary>
        ''' The queries in this class resolve the book through this constant.
        ''' </summary>
        Public Const BookName As String = "iScheduleUserConfig"

        ''' <summary>
        ''' This method Creates an instance of the class that this method belongs and sets the values of the EntityObject's properties based if the field has value.
        ''' </summary>
        ''' <returns> An instace of the class that this methods belongs </returns>
        ''' <remarks>Property values are sets. </remarks>
        Public Function GetEntityObject() As CLS_ScheduleUserConfigurationInfo
            Dim row As DataRow
            Dim entObj As CLS_ScheduleUserConfigurationInfo
            ' Stays Nothing unless a row is fully mapped, so a missing table, an empty table and a
            ' failed read all give the caller Nothing.
            Dim result As CLS_ScheduleUserConfigurationInfo = Nothing

            Try
                'Book name
                Dim clsMaestra As New DataLayer.CLS_MAESTRA
                ' The book name is not a table name; the physical header table is looked up at run
                ' time and placed straight into the query text below.
                Dim Btable = clsMaestra.GetHeaderTableName(BookName)

                ' SELECT * brings back every column of the book, and only the Known_Fields columns
                ' below are read from it.
                Dim dt As DataTable = LORVAVEX.PROCNASA.DataAccess.SqlHelper.ExecuteDatatable(
                    "SELECT * FROM " & Btable, CONFIG.CONN_STRING_BOOK)

                ' With no DataTable or no rows, no entity is built, for example before the first
                ' Insert has stored a configuration.
                If dt IsNot Nothing Then
                    'There must be only 1 register
                    If dt.Rows.Count > 0 Then
                        'Information record
                        row = dt.Rows(0)

                        entObj = New CLS_ScheduleUserConfigurationInfo

                        With entObj

                            ' The hours are read without a DBNull check: a null value becomes an
                            ' empty string through ToString, and surrounding spaces are trimmed.
                            .InitialHour = row(Known_Fields.Initial_Hour).ToString.Trim()
                            .FinalHour = row(Known_Fields.Final_Hour).ToString.Trim()
                            ' The raw column object is assigned to the typed property and
                            ' converted implicitly, so a value that cannot convert throws and
                            ' lands in the Catch below.
                            If Not IsDBNull(row(Known_Fields.Interval)) Then .Interval = row(Known_Fields.Interval)
                            If Not IsDBNull(row(Known_Fields.Anticipation_Days)) Then .AnticipationDays = row(Known_Fields.Anticipation_Days)

                            ' Each guarded assignment leaves the property at the entity's own
                            ' default when the column is null.
                            If Not IsDBNull(row(Known_Fields.View_Expired_Activities)) Then .ViewExpiredActivities = row(Known_Fields.View_Expired_Activities)


                            'Colors
                            If Not IsDBNull(row(Known_Fields.Background_Cancelled_Color)) Then .BackgroundCancelledColor = Color.FromArgb(row(Known_Fields.Background_Cancelled_Color).ToString.Trim())
                            ' Colors are stored as the text of a signed ARGB integer, and the
                            ' trimmed string is converted to Integer for Color.FromArgb. For
                            ' example, "-16777216" is 0xFF000000, which gives opaque black.
                            ' Non-numeric text throws.
                            If Not IsDBNull(row(Known_Fields.Background_Color)) Then .BackgroundColor = Color.FromArgb(row(Known_Fields.Background_Color).ToString.Trim())
                            If Not IsDBNull(row(Known_Fields.Background_Finished_Color)) Then .BackgroundFinishedColor = Color.FromArgb(row(Known_Fields.Background_Finished_Color).ToString.Trim())
                            If Not IsDBNull(row(Known_Fields.Background_In_Process_Color)) Then .BackgroundInProcessColor = Color.FromArgb(row(Known_Fields.Background_In_Process_Color).ToString.Trim())
                            If Not IsDBNull(row(Known_Fields.Duration_Cancelled_Color)) Then .DurationCancelledColor = Color.FromArgb(row(Known_Fields.Duration_Cancelled_Color).ToString.Trim())
                            If Not IsDBNull(row(Known_Fields.Duration_Color)) Then .DurationColor = Color.FromArgb(row(Known_Fields.Duration_Color).ToString.Trim())
                            If Not IsDBNull(row(Known_Fields.Duration_Finished_Color)) Then .DurationFinishedColor = Color.FromArgb(row(Known_Fields.Duration_Finished_Color).ToString.Trim())
                            If Not IsDBNull(row(Known_Fields.Duration_In_Process_Color)) Then .DurationInProcessColor = Color.FromArgb(row(Known_Fields.Duration_In_Process_Color).ToString.Trim())
                            If Not IsDBNull(row(Known_Fields.Text_Cancelled_Color)) Then .TextCancelledColor = Color.FromArgb(row(Known_Fields.Text_Cancelled_Color).ToString.Trim())

                            If Not IsDBNull(row(Known_Fields.Text_Color)) Then .TextColor = Color.FromArgb(row(Known_Fields.Text_Color).ToString.Trim())
                            If Not IsDBNull(row(Known_Fields.Text_Finished_Color)) Then .TextFinishedColor = Color.FromArgb(row(Known_Fields.Text_Finished_Color).ToString.Trim())
                            If Not IsDBNull(row(Known_Fields.Text_In_Process_Color)) Then .TextInProcessColor = Color.FromArgb(row(Known_Fields.Text_In_Process_Color).ToString.Trim())

                            'postponed colors
                            If Not IsDBNull(row(Known_Fields.Background_Postponed_Color)) Then .BackgroundFinalizadoColor = Color.FromArgb(row(Known_Fields.Background_Postponed_Color).ToString.Trim())
                            ' The postponed columns are read into the properties named Finalizado.
                            ' Insert and Update write those same properties back to the postponed
                            ' columns, so the pairing stays consistent on a round trip.
                            If Not IsDBNull(row(Known_Fields.duration_postponed_color)) Then .DurationFinalizadoColor = Color.FromArgb(row(Known_Fields.duration_postponed_color).ToString.Trim())
                            If Not IsDBNull(row(Known_Fields.text_postponed_color)) Then .TextFinalizadoColor = Color.FromArgb(row(Known_Fields.text_postponed_color).ToString.Trim())

                            ' GroupType and ActiveViewType are saved as Numero fields by Insert
                            ' and Update and are assigned here without conversion.
                            If Not IsDBNull(row(Known_Fields.Group_Type)) Then .GroupType = row(Known_Fields.Group_Type)
                            If Not IsDBNull(row(Known_Fields.ActiveViewType)) Then .ActiveViewType = row(Known_Fields.ActiveViewType)

                        End With
                        ' The entity is published only after every field has been mapped, so an
                        ' exception partway through never returns a half-filled object.
                        result = entObj
                    End If
                End If
                'Exception

            Catch ex As Exception
                ' The error is shown to the user in a dialog and not rethrown, so callers see only
                ' the Nothing result and cannot tell a failure from an empty book.
                MessageBox.Show("SCHEDULE USER CONFIGURATION > " & ex.Message, String.Empty, MessageBoxButtons.OK, MessageBoxIcon.Asterisk)

            End Try

            Return result

        End Function

        ''' <summary>
        ''' This function insert one register in database
        ''' </summary>
        ''' <param name="ScheduleConfigInfo">Instance of a Schedule User configuration class</param>
        ''' <returns> The id of the inserted register</returns>
        Public Function Insert(ByVal ScheduleConfigInfo As CLS_ScheduleUserConfigurationInfo) As Integer
            Try
                Dim FieldsValues As New List(Of CLS_FieldValues)
                ' A Nothing argument fails on the first property access below, and that exception
                ' goes through the Catch and is rethrown.
                Dim scheduleConfig = ScheduleConfigInfo

                ' Hours and the other scalar settings are sent as Texto, matching how
                ' GetEntityObject reads them back from the row.
                FieldsValues.Add(New CLS_FieldValues(Known_Fields.Initial_Hour, scheduleConfig.InitialHour, ModEnums.FieldType.Texto))
                FieldsValues.Add(New CLS_FieldValues(Known_Fields.Final_Hour, scheduleConfig.FinalHour, ModEnums.FieldType.Texto))
                FieldsValues.Add(New CLS_FieldValues(Known_Fields.Interval, scheduleConfig.Interval, ModEnums.FieldType.Texto))
                FieldsValues.Add(New CLS_FieldValues(Known_Fields.Anticipation_Days, scheduleConfig.AnticipationDays, ModEnums.FieldType.Texto))
                FieldsValues.Add(New CLS_FieldValues(Known_Fields.View_Expired_Activities, scheduleConfig.ViewExpiredActivities, ModEnums.FieldType.Texto))

                'Colores
                FieldsValues.Add(New CLS_FieldValues(Known_Fields.Duration_Color, scheduleConfig.DurationColor.ToArgb(), ModEnums.FieldType.Texto))
                ' Each color is stored as its ToArgb integer, for example Color.Black becomes
                ' -16777216, which is the form GetEntityObject passes back to Color.FromArgb.
                FieldsValues.Add(New CLS_FieldValues(Known_Fields.Text_Color, scheduleConfig.TextColor.ToArgb(), ModEnums.FieldType.Texto))
                FieldsValues.Add(New CLS_FieldValues(Known_Fields.Background_Color, scheduleConfig.BackgroundColor.ToArgb(), ModEnums.FieldType.Texto))

                FieldsValues.Add(New CLS_FieldValues(Known_Fields.Duration_In_Process_Color, scheduleConfig.DurationInProcessColor.ToArgb(), ModEnums.FieldType.Texto))
                FieldsValues.Add(New CLS_FieldValues(Known_Fields.Text_In_Process_Color, scheduleConfig.TextInProcessColor.ToArgb(), ModEnums.FieldType.Texto))
                FieldsValues.Add(New CLS_FieldValues(Known_Fields.Background_In_Process_Color, scheduleConfig.BackgroundInProcessColor.ToArgb(), ModEnums.FieldType.Texto))

                FieldsValues.Add(New CLS_FieldValues(Known_Fields.Duration_Finished_Color, scheduleConfig.DurationFinishedColor.ToArgb(), ModEnums.FieldType.Texto))
                FieldsValues.Add(New CLS_FieldValues(Known_Fields.Text_Finished_Color, scheduleConfig.TextFinishedColor.ToArgb(), ModEnums.FieldType.Texto))
                FieldsValues.Add(New CLS_FieldValues(Known_Fields.Background_Finished_Color, scheduleConfig.BackgroundFinishedColor.ToArgb(), ModEnums.FieldType.Texto))

                FieldsValues.Add(New CLS_FieldValues(Known_Fields.Duration_Cancelled_Color, scheduleConfig.DurationCancelledColor.ToArgb(), ModEnums.FieldType.Texto))
                FieldsValues.Add(New CLS_FieldValues(Known_Fields.Text_Cancelled_Color, scheduleConfig.TextCancelledColor.ToArgb(), ModEnums.FieldType.Texto))
                FieldsValues.Add(New CLS_FieldValues(Known_Fields.Background_Cancelled_Color, scheduleConfig.BackgroundCancelledColor.ToArgb(), ModEnums.FieldType.Texto))

                'Colores postergado
                FieldsValues.Add(New CLS_FieldValues(Known_Fields.duration_postponed_color, scheduleConfig.DurationFinalizadoColor.ToArgb(), ModEnums.FieldType.Texto))
                ' The Finalizado properties are written to the postponed columns, mirroring the
                ' mapping in GetEntityObject.
                FieldsValues.Add(New CLS_FieldValues(Known_Fields.text_postponed_color, scheduleConfig.TextFinalizadoColor.ToArgb(), ModEnums.FieldType.Texto))
                FieldsValues.Add(New CLS_FieldValues(Known_Fields.Background_Postponed_Color, scheduleConfig.BackgroundFinalizadoColor.ToArgb(), ModEnums.FieldType.Texto))


                ' Only these two settings are typed as Numero; every other field in the list is
                ' sent as Texto.
                FieldsValues.Add(New CLS_FieldValues(Known_Fields.Group_Type, scheduleConfig.GroupType, ModEnums.FieldType.Numero))
                FieldsValues.Add(New CLS_FieldValues(Known_Fields.ActiveViewType, scheduleConfig.ActiveViewType, ModEnums.FieldType.Numero))

                ' The value returned by InsertinBook is passed straight through as this method's
                ' result.
                Return Functions.InsertinBook(BookName, FieldsValues, Nothing, CONFIG.CONN_STRING_BOOK)

            Catch ex As Exception
                Console.WriteLine(ex.Message)
                ' Unlike GetEntityObject, failures are written to the console and then rethrown,
                ' so the caller must handle them.
                Throw ex
            End Try

        End Function

        ''' <summary>
        ''' This function updates one register in database
        ''' </summary>
        ''' <param name="ScheduleConfigInfo">Instance of a Schedule User configuration class</param>
        ''' <returns> The number of updated registers</returns>
        Public Function Update(ByVal ScheduleConfigInfo As CLS_ScheduleUserConfigurationInfo) As Integer
            ' There is no Try block here, so errors from building the list or from UpdateinBook
            ' reach the caller unchanged.
            Dim FieldsValues As New List(Of CLS_FieldValues)
            Dim scheduleConfig = ScheduleConfigInfo

            ' The list repeats Insert field for field; keep the two in step so that an update
            ' writes the same columns an insert creates.
            FieldsValues.Add(New CLS_FieldValues(Known_Fields.Initial_Hour, scheduleConfig.InitialHour, ModEnums.FieldType.Texto))
            FieldsValues.Add(New CLS_FieldValues(Known_Fields.Final_Hour, scheduleConfig.FinalHour, ModEnums.FieldType.Texto))
            FieldsValues.Add(New CLS_FieldValues(Known_Fields.Interval, scheduleConfig.Interval, ModEnums.FieldType.Texto))
            FieldsValues.Add(New CLS_FieldValues(Known_Fields.Anticipation_Days, scheduleConfig.AnticipationDays, ModEnums.FieldType.Texto))
            FieldsValues.Add(New CLS_FieldValues(Known_Fields.View_Expired_Activities, scheduleConfig.ViewExpiredActivities, ModEnums.FieldType.Texto))

            'Colores
            FieldsValues.Add(New CLS_FieldValues(Known_Fields.Duration_Color, scheduleConfig.DurationColor.ToArgb(), ModEnums.FieldType.Texto))
            FieldsValues.Add(New CLS_FieldValues(Known_Fields.Text_Color, scheduleConfig.TextColor.ToArgb(), ModEnums.FieldType.Texto))
            FieldsValues.Add(New CLS_FieldValues(Known_Fields.Background_Color, scheduleConfig.BackgroundColor.ToArgb(), ModEnums.FieldType.Texto))

            FieldsValues.Add(New CLS_FieldValues(Known_Fields.Duration_In_Process_Color, scheduleConfig.DurationInProcessColor.ToArgb(), ModEnums.FieldType.Texto))
            FieldsValues.Add(New CLS_FieldValues(Known_Fields.Text_In_Process_Color, scheduleConfig.TextInProcessColor.ToArgb(), ModEnums.FieldType.Texto))
            FieldsValues.Add(New CLS_FieldValues(Known_Fields.Background_In_Process_Color, scheduleConfig.BackgroundInProcessColor.ToArgb(), ModEnums.FieldType.Texto))

            FieldsValues.Add(New CLS_FieldValues(Known_Fields.Duration_Finished_Color, scheduleConfig.DurationFinishedColor.ToArgb(), ModEnums.FieldType.Texto))
            FieldsValues.Add(New CLS_FieldValues(Known_Fields.Text_Finished_Color, scheduleConfig.TextFinishedColor.ToArgb(), ModEnums.FieldType.Texto))
            FieldsValues.Add(New CLS_FieldValues(Known_Fields.Background_Finished_Color, scheduleConfig.BackgroundFinishedColor.ToArgb(), ModEnums.FieldType.Texto))

            FieldsValues.Add(New CLS_FieldValues(Known_Fields.Duration_Cancelled_Color, scheduleConfig.DurationCancelledColor.ToArgb(), ModEnums.FieldType.Texto))
            FieldsValues.Add(New CLS_FieldValues(Known_Fields.Text_Cancelled_Color, scheduleConfig.TextCancelledColor.ToArgb(), ModEnums.FieldType.Texto))
            FieldsValues.Add(New CLS_FieldValues(Known_Fields.Background_Cancelled_Color, scheduleConfig.BackgroundCancelledColor.ToArgb(), ModEnums.FieldType.Texto))

            'Colores postergado
            FieldsValues.Add(New CLS_FieldValues(Known_Fields.duration_postponed_color, scheduleConfig.DurationFinalizadoColor.ToArgb(), ModEnums.FieldType.Texto))
            FieldsValues.Add(New CLS_FieldValues(Known_Fields.text_postponed_color, scheduleConfig.TextFinalizadoColor.ToArgb(), ModEnums.FieldType.Texto))
            FieldsValues.Add(New CLS_FieldValues(Known_Fields.Background_Postponed_Color, scheduleConfig.BackgroundFinalizadoColor.ToArgb(), ModEnums.FieldType.Texto))

            FieldsValues.Add(New CLS_FieldValues(Known_Fields.Group_Type, scheduleConfig.GroupType, ModEnums.FieldType.Numero))
            FieldsValues.Add(New CLS_FieldValues(Known_Fields.ActiveViewType, scheduleConfig.ActiveViewType, ModEnums.FieldType.Numero))
            ' The count of updated records reported by UpdateinBook is returned as-is.
            Return Functions.UpdateinBook(BookName, FieldsValues, Nothing, 1, CONFIG.CONN_STRING_BOOK)

        End Function

    End Class



End Namespace
