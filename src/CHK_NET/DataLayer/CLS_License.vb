Imports LORVAVEX.MINETRA.CoreFoundation.CHK_NET.EntityObjects
Imports LORVAVEX.PROCNASA
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.PROCNASA.BusinessLayer

Namespace CHK_NET.DataLayer

    ''' <summary>
    ''' The False argument makes any reference to this class a compiler warning rather than an
    ''' error, so existing callers still build; the class itself declares no members.
    ''' </summary>
    <Obsolete("You MUST not use this routine any more. Esta clase desaparecerá a futuro debido a que se detectó que la centralización de los servicios de licenciamiento es mejor, codigo que usa strings de conexión fijos provocaran problemas debido a que las contraseñas de acceso directo a SQL pueden cambiar en cualquier momento.", False)>
    Public Class CLS_License

    End Class

End Namespace
