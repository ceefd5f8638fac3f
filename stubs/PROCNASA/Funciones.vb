' Stand-in for the maker's framework LORVAVEX.PROCNASA (not the real one): text helpers.
Namespace LORVAVEX.PROCNASA

    Public Module Funciones

        ' Doubles single quotes; the caller writes the surrounding quotes.
        Public Function sqlEscape(ByVal Text As String) As String
            Return If(Text, String.Empty).Replace("'", "''")
        End Function

        ' A stored password: the same cipher as CLS_Encryption and CLS_AES, which the library's callers search and read it with.
        Public Function Codifica_(ByVal Text As String) As String
            Return BusinessLayer.CLS_Encryption.Encrypt(Text)
        End Function

        Public Function Decodifica_(ByVal Text As String) As String
            Return BusinessLayer.CLS_Encryption.Decrypt(Text)
        End Function

        ' The activity log: one line for what the user ran, in the event log file of CLS_EventLog.
        Public Sub Push_Bitacora_(ByVal User As Classes.CLS_USUARIO, ByVal Text As String, ByVal Kind As Integer, ByVal Program As String, ByVal Id As Integer)
            BusinessLayer.CLS_EventLog.WriteToEventLog(Text, If(User Is Nothing, String.Empty, User.Login), Diagnostics.EventLogEntryType.Information, CStr(Kind))
        End Sub

    End Module

End Namespace
