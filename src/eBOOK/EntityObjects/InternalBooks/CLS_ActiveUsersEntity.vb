Namespace eBook.EntityObjects.InternalBooks

    ''' <summary>
    ''' An active user session of the internal book ActiveUsers.
    ''' </summary>
    Public Class CLS_ActiveUsersEntity

        Public Property Id As Integer
        Public Property UsuarioActivo As String = String.Empty
        Public Property FechaDeInicio As Date
        Public Property Seccion As String = String.Empty
        Public Property IdCaptura As Double

    End Class

End Namespace
