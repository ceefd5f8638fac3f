Namespace eBook.EntityObjects.InternalBooks

    ''' <summary>
    ''' The result of one execution of a process (book ResultadoProcesos; MINETRA_ResultadoProcesos in the
    ''' Minetra database), with its detail rows.
    ''' </summary>
    Public Class CLS_ResultadoProceso_Info

        ''' <summary>A detail row of a process result.</summary>
        Public Class CLS_FieldRelation_Info
            ''' <summary>
            ''' Each detail row carries its own DetExecutionKey string beside the header's
            ''' ExecutionKey. This class does not check that the two keys agree.
            ''' </summary>
            Public Property Id As Integer
            Public Property DetExecutionKey As String = String.Empty
            ''' <summary>
            ''' DetData0 through DetData19 are twenty text slots, each starting as String.Empty.
            ''' There is no indexer, so code that fills them by position must map index 7 to
            ''' DetData7 by name or by reflection.
            ''' </summary>
            Public Property DetData0 As String = String.Empty
            Public Property DetData1 As String = String.Empty
            Public Property DetData2 As String = String.Empty
            Public Property DetData3 As String = String.Empty
            Public Property DetData4 As String = String.Empty
            Public Property DetData5 As String = String.Empty
            Public Property DetData6 As String = String.Empty
            Public Property DetData7 As String = String.Empty
            Public Property DetData8 As String = String.Empty
            Public Property DetData9 As String = String.Empty
            Public Property DetData10 As String = String.Empty
            Public Property DetData11 As String = String.Empty
            Public Property DetData12 As String = String.Empty
            Public Property DetData13 As String = String.Empty
            Public Property DetData14 As String = String.Empty
            Public Property DetData15 As String = String.Empty
            Public Property DetData16 As String = String.Empty
            Public Property DetData17 As String = String.Empty
            Public Property DetData18 As String = String.Empty
            Public Property DetData19 As String = String.Empty
        End Class

        ''' <summary>
        ''' Id and ProjectId start at 0, and StartDate and EndDate start at Date's default
        ''' (midnight, 1 January of year 1). SuccessExecution starts at False. These values hold
        ''' until the code assigns them.
        ''' </summary>
        Public Property Id As Integer
        Public Property ExecutionKey As String = String.Empty
        Public Property ProcessCode As String = String.Empty
        Public Property Caption As String = String.Empty
        Public Property Description As String = String.Empty
        Public Property AttachedFiles As String = String.Empty
        ''' <summary>
        ''' The header has ten slots, Data0 through Data9, against twenty in each detail row, and
        ''' all of them start empty.
        ''' </summary>
        Public Property Data0 As String = String.Empty
        Public Property Data1 As String = String.Empty
        Public Property Data2 As String = String.Empty
        Public Property Data3 As String = String.Empty
        Public Property Data4 As String = String.Empty
        Public Property Data5 As String = String.Empty
        Public Property Data6 As String = String.Empty
        Public Property Data7 As String = String.Empty
        Public Property Data8 As String = String.Empty
        Public Property Data9 As String = String.Empty
        Public Property StartDate As Date
        Public Property EndDate As Date
        Public Property SuccessExecution As Boolean
        Public Property ProjectId As Integer
        ''' <summary>
        ''' FieldsRelations is created with New, so a new instance has an empty list rather than
        ''' Nothing and can take detail rows at once. The Relations, FieldCfg, Pages and Subsets
        ''' members of the other classes, by contrast, have no initializer.
        ''' </summary>
        Public Property FieldsRelations As New List(Of CLS_FieldRelation_Info)

    End Class

End Namespace
