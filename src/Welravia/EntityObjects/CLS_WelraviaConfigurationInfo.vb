Namespace Welravia.EntityObjects

    ''' <summary>
    ''' The configuration record of CLS_CONFIG99: client data, mail, proxy, backup, display and logo.
    ''' Texts start empty, because a parameter holding Nothing is not sent by Insert and Update.
    ''' </summary>
    Public Class CLS_WelraviaConfigurationInfo

        Public Property Id As Integer
        Public Property ClientName As String = String.Empty
        Public Property ClientAddress As String = String.Empty
        Public Property RazonSocial As String = String.Empty
        Public Property ImageName As String = String.Empty
        ''' <summary>
        ''' Unlike the texts, this starts as Nothing, so under the class rule a record saved without
        ''' setting it sends no image parameter.
        ''' </summary>
        Public Property Image As Byte()
        Public Property SmtpServer As String = String.Empty
        ''' <summary>
        ''' Numeric and Boolean settings start at 0 and False rather than Nothing, so each of them
        ''' is always sent.
        ''' </summary>
        Public Property SmtpPort As Integer
        Public Property SmtpLogin As String = String.Empty
        Public Property SmtpPass As String = String.Empty
        Public Property SmtpSSL As Boolean
        Public Property AdministratorEmail As String = String.Empty
        Public Property BackupNotification As Boolean
        Public Property BackupNotificationDays As Integer
        Public Property BackupDirectory As String = String.Empty
        Public Property BackupFrecuency As Integer
        Public Property LogoFileName As String = String.Empty
        ''' <summary>
        ''' Like Image, the logo bytes start as Nothing and are not sent until they are set;
        ''' LogoFileName is an ordinary text that starts empty.
        ''' </summary>
        Public Property LogoFileData As Byte()
        ''' <summary>
        ''' A new object starts with IsProxy False and the proxy texts below empty.
        ''' </summary>
        Public Property IsProxy As Boolean
        Public Property ProxyServer As String = String.Empty
        Public Property ProxyPort As Integer
        Public Property ProxyDomain As String = String.Empty
        Public Property ProxyLogin As String = String.Empty
        Public Property ProxyPass As String = String.Empty
        Public Property IsTraining As Boolean
        Public Property LastProductionProjectId As Integer
        Public Property OptionTypeId As Integer
        Public Property UserName As String = String.Empty
        Public Property CultureFormat As String = String.Empty
        Public Property Theme As String = String.Empty
        Public Property BitacoraDays As Integer
        Public Property BitacoraStorage As Integer
        Public Property SendStatistics As Boolean
        Public Property SendingMethod As String = String.Empty
        Public Property ApiKey As String = String.Empty
        Public Property Sender As String = String.Empty

    End Class

End Namespace
