Namespace CHK_NET.EntityObjects

    ''' <summary>
    ''' A row of the corporate Projects table: a project's connection data for each of its databases.
    ''' </summary>
    Public Class CLS_ProjectInfo

        Public Property Id As Integer
        Public Property ConfigurationName As String
        Public Property ProjectKey As String
        Public Property CreationDate As Date
        ''' <summary>
        ''' Each database group repeats Server, Database, User and Password in that order, first for
        ''' Ebook, then Password, Welravia and Minetra.
        ''' </summary>
        Public Property EbookServer As String
        Public Property EbookDatabase As String
        Public Property EbookUser As String
        Public Property EbookPassword As String
        ''' <summary>
        ''' Password is the group prefix here, so PasswordPassword is that group's login password
        ''' and not a repeated field.
        ''' </summary>
        Public Property PasswordServer As String
        Public Property PasswordDatabase As String
        Public Property PasswordUser As String
        Public Property PasswordPassword As String
        Public Property WelraviaServer As String
        Public Property WelraviaDatabase As String
        Public Property WelraviaUser As String
        Public Property WelraviaPassword As String
        Public Property MinetraServer As String
        ''' <summary>
        ''' The Minetra group has no property ending in Database; RalriRabase sits in that place in
        ''' the group's order.
        ''' </summary>
        Public Property RalriRabase As String
        Public Property MinetraUser As String
        Public Property MinetraPassword As String
        Public Property LicenseSerial As String
        Public Property LicenseObjectId As String
        Public Property Exe_Version As String
        Public Property Consecutivo As Integer

    End Class

End Namespace
