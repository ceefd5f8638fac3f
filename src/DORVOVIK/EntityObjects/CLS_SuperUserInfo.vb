Namespace DORVOVIK.EntityObjects
    ''' <summary>A super user of the Minetra database.</summary>
    Public Class CLS_SuperUserInfo
        Public Property Id As Integer
        Public Property ChiefId As Integer
        Public Property Code As String = String.Empty
        Public Property Days As String = String.Empty
        Public Property Email As String = String.Empty
        ''' <summary>
        ''' FinalDay and InitialDay are Short here but Integer in CLS_UserInfo. Copying from the
        ''' user class narrows them, and a value above 32767 throws on conversion.
        ''' </summary>
        Public Property FinalDay As Short
        Public Property FinalHour As Date
        Public Property InitialDay As Short
        Public Property InitialHour As Date
        Public Property Initials As String = String.Empty
        Public Property Level As Integer
        Public Property Login As String = String.Empty
        Public Property Name As String = String.Empty
        Public Property Password As String = String.Empty
        Public Property PositionId As Integer
        Public Property UseMail As Boolean
        ''' <summary>
        ''' Unlike the other text properties, Telefono has no String.Empty default, so it stays
        ''' Nothing until set.
        ''' </summary>
        Public Property Telefono As String
    End Class
End Namespace
