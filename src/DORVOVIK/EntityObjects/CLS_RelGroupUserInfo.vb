Namespace DORVOVIK.EntityObjects
    ''' <summary>A link between a group and a user.</summary>
    Public Class CLS_RelGroupUserInfo

        ''' <summary>
        ''' Inactive is 0, so a new link is Inactive until Status is set.
        ''' </summary>
        Public Enum eStatus
            Inactive
            Active
        End Enum

        ''' <summary>
        ''' Id is Long, while GroupId and UserId are Integer.
        ''' </summary>
        Public Property Id As Long
        Public Property CreateDate As Date
        Public Property CreateUser As Integer
        Public Property GroupId As Integer
        Public Property Status As eStatus
        Public Property UserId As Integer

    End Class
End Namespace
