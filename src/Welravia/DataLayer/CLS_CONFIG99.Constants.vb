Namespace Welravia.DataLayer

    ''' <summary>
    ''' The table, columns and SQL templates of CLS_CONFIG99. Parameters are named after their columns.
    ''' </summary>
    Partial Public Class CLS_CONFIG99

        ''' <summary>
        ''' Only SqlGetConfig and SqlGetConfigUser take the table name through {0}. SqlGetImageData,
        ''' SqlInsert and SqlUpdate spell CONFIG99 in their text, so renaming the table means
        ''' changing both.
        ''' </summary>
        Private Const TableName As String = "CONFIG99"
        ''' <summary>
        ''' SqlGetConfig orders by this column and SqlUpdate filters on it. The update writes the Id
        ''' into its text through {4} instead of a parameter, while every other value there is
        ''' bound.
        ''' </summary>
        Private Const PrimaryKeyColumnName As String = "Id"
        ''' <summary>
        ''' These 31 columns, from ClientName through Sender, make up the fixed lists of SqlInsert
        ''' and SqlUpdate, in the same order as here.
        ''' </summary>
        Private Const ClientNameColumn As String = "ClientName"
        Private Const ClientAddressColumn As String = "ClientAddress"
        Private Const RazonSocialColumn As String = "RazonSocial"
        Private Const ImageNameColumn As String = "ImageName"
        Private Const SmtpServerColumn As String = "SmtpServer"
        Private Const SmtpPortColumn As String = "SmtpPort"
        Private Const SmtpLoginColumn As String = "SmtpLogin"
        Private Const SmtpPassColumn As String = "SmtpPass"
        Private Const AdministratorEmailColumn As String = "AdministratorEmail"
        Private Const BackupNotificationColumn As String = "BackupNotification"
        Private Const BackupNotificationDaysColumn As String = "BackupNotificationDays"
        Private Const BackupDirectoryColumn As String = "BackupDirectory"
        Private Const BackupFrecuencyColumn As String = "BackupFrecuency"
        Private Const SmtpSSLColumn As String = "SmtpSSL"
        Private Const LogoFileNameColumn As String = "LogoFileName"
        Private Const IsProxyColumn As String = "IsProxy"
        Private Const ProxyServerColumn As String = "ProxyServer"
        Private Const ProxyPortColumn As String = "ProxyPort"
        Private Const ProxyDomainColumn As String = "ProxyDomain"
        Private Const ProxyLoginColumn As String = "ProxyLogin"
        Private Const ProxyPassColumn As String = "ProxyPass"
        Private Const IsTrainingColumn As String = "IsTraining"
        Private Const LastProductionProjectIdColumn As String = "LastProductionProjectId"
        Private Const OptionTypeIdColumn As String = "OptionTypeId"
        ''' <summary>
        ''' For example, String.Format(SqlGetConfigUser, TableName, UserNameColumn, "admin") gives
        ''' "SELECT * FROM CONFIG99 WHERE UserName = 'admin'".
        ''' </summary>
        Private Const UserNameColumn As String = "UserName"
        Private Const CultureFormatColumn As String = "CultureFormat"
        Private Const ThemeColumn As String = "Theme"
        Private Const SendStatisticsColumn As String = "SendStatistics"
        Private Const SendingMethodColumn As String = "SendingMethod"
        Private Const ApiKeyColumn As String = "ApiKey"
        Private Const SenderColumn As String = "Sender"
        Private Const ImageColumn As String = "Image"
        Private Const LogoFileDataColumn As String = "LogoFileData"
        Private Const BitacoraDaysColumn As String = "BitacoraDays"
        Private Const BitacoraStorageColumn As String = "BitacoraStorage"

        ''' <summary>
        ''' ORDER BY Id puts the lowest Id first when the table holds several rows.
        ''' </summary>
        Private Const SqlGetConfig As String = "SELECT * FROM {0} ORDER BY Id"
        Private Const SqlGetConfigUser As String = "SELECT * FROM {0} WHERE {1} = '{2}'"
        ''' <summary>
        ''' Reads only the Image column, ordered the same way as SqlGetConfig so that row positions
        ''' match.
        ''' </summary>
        Private Const SqlGetImageData As String = "SELECT Image FROM CONFIG99 ORDER BY Id"
        ''' <summary>
        ''' {0}-{3}: optional columns, {4}-{7}: their parameters, each with its comma.
        ''' </summary>
        Private Const SqlInsert As String = "INSERT INTO CONFIG99 ({0}{1}{2}{3}ClientName, ClientAddress, RazonSocial, ImageName, SmtpServer, SmtpPort, SmtpLogin, SmtpPass, AdministratorEmail, BackupNotification, BackupNotificationDays, BackupDirectory, BackupFrecuency, SmtpSSL, LogoFileName, IsProxy, ProxyServer, ProxyPort, ProxyDomain, ProxyLogin, ProxyPass, IsTraining, LastProductionProjectId, OptionTypeId, UserName, CultureFormat, Theme, SendStatistics, SendingMethod, ApiKey, Sender) VALUES ({4}{5}{6}{7}@ClientName, @ClientAddress, @RazonSocial, @ImageName, @SmtpServer, @SmtpPort, @SmtpLogin, @SmtpPass, @AdministratorEmail, @BackupNotification, @BackupNotificationDays, @BackupDirectory, @BackupFrecuency, @SmtpSSL, @LogoFileName, @IsProxy, @ProxyServer, @ProxyPort, @ProxyDomain, @ProxyLogin, @ProxyPass, @IsTraining, @LastProductionProjectId, @OptionTypeId, @UserName, @CultureFormat, @Theme, @SendStatistics, @SendingMethod, @ApiKey, @Sender)"
        ''' <summary>
        ''' {0}-{3}: optional assignments, each with its comma; {4}: the Id.
        ''' </summary>
        Private Const SqlUpdate As String = "UPDATE CONFIG99 SET {0}{1}{2}{3}ClientName = @ClientName, ClientAddress = @ClientAddress, RazonSocial = @RazonSocial, ImageName = @ImageName, SmtpServer = @SmtpServer, SmtpPort = @SmtpPort, SmtpLogin = @SmtpLogin, SmtpPass = @SmtpPass, AdministratorEmail = @AdministratorEmail, BackupNotification = @BackupNotification, BackupNotificationDays = @BackupNotificationDays, BackupDirectory = @BackupDirectory, BackupFrecuency = @BackupFrecuency, SmtpSSL = @SmtpSSL, LogoFileName = @LogoFileName, IsProxy = @IsProxy, ProxyServer = @ProxyServer, ProxyPort = @ProxyPort, ProxyDomain = @ProxyDomain, ProxyLogin = @ProxyLogin, ProxyPass = @ProxyPass, IsTraining = @IsTraining, LastProductionProjectId = @LastProductionProjectId, OptionTypeId = @OptionTypeId, UserName = @UserName, CultureFormat = @CultureFormat, Theme = @Theme, SendStatistics = @SendStatistics, SendingMethod = @SendingMethod, ApiKey = @ApiKey, Sender = @Sender WHERE Id = {4}"

    End Class

End Namespace
