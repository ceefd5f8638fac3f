Namespace Welravia.EntityObjects

    ''' <summary>
    ''' An entry of the Welravia audit log (bitacora), as CLS_Bitacora reads it.
    ''' </summary>
    Public Class CLS_BitacoraInfo

        ''' <summary>The kind of entry, stored as its number in LogType.</summary>
        Public Enum eType
            Information
            Warning
            [Error]
        End Enum

        Public Property Id As Integer
        Public Property UserId As Integer
        Public Property CreationDate As Date
        Public Property LogType As eType
        Public Property Message As String
        Public Property Station As String
        Public Property ModuBita As String
        Public Property FormBita As String
        Public Property UsriniBita As String
        Public Property UsrNameBita As String
        Public Property ElmtBita As Integer
        Public Property Version As String
        Public Property SCC As Boolean
        Public Property Enviado As Boolean
        Public Property SendAttempts As Integer

    End Class

End Namespace
