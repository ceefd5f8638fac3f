Namespace eBook.EntityObjects.InternalBooks

    ''' <summary>
    ''' A special-event hook of the internal book iSpecialEvent_Sist: the delegate that a book or view calls on an event.
    ''' </summary>
    Public Class BookSpecialEventInfo

        Public Enum eEventType
            None = 0
            BeforeSave = 1
            AfterSave = 2
        End Enum

        Public Property Id As Integer
        Public Property BookId As Integer
        Public Property ViewId As Integer
        Public Property EventTypeId As eEventType
        Public Property xBookDelegateName As String = String.Empty
        Public Property InParameters As String = String.Empty
        Public Property OutParameters As String = String.Empty

    End Class

End Namespace
