Namespace DORVOVIK.EntityObjects
    ''' <summary>A user of the Pass database.</summary>
    Public Class CLS_UserInfo
        ''' <summary>A user's level, as NIVEL_USUARIOS stores it.</summary>
        Public Enum enumLevel
            ''' <summary>
            ''' User = 1 is the only member. Level is a plain Integer, so compare it with
            ''' CInt(enumLevel.User); a new object's Level of 0 matches no member.
            ''' </summary>
            User = 1
        End Enum

        Public Property Id As Integer
        Public Property ChiefId As Integer
        Public Property Code As String = String.Empty
        Public Property Days As String = String.Empty
        Public Property Email As String = String.Empty
        ''' <summary>
        ''' FinalDay and InitialDay are Integer here and Short in CLS_SuperUserInfo.
        ''' </summary>
        Public Property FinalDay As Integer
        Public Property FinalHour As Date
        Public Property InitialDay As Integer
        Public Property InitialHour As Date
        Public Property Initials As String = String.Empty
        Public Property Level As Integer
        Public Property Login As String = String.Empty
        Public Property Name As String = String.Empty
        Public Property Password As String = String.Empty
        Public Property PositionId As Integer
        Public Property UseMail As Boolean
    End Class
End Namespace
