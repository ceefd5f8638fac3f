' Stand-in for the maker's framework LORVAVEX.PROCNASA (not the real one): encryption, files, event log and images.

Namespace LORVAVEX.PROCNASA.BusinessLayer

    ''' <summary>AES-256 with a fixed key and IV of this stand-in's own (not the maker's); text in, Base64 out.</summary>
    Public NotInheritable Class CLS_Encryption

        Private Shared ReadOnly Key As Byte() = Encoding.ASCII.GetBytes("PROCNASA stand-in key, 32 bytes!")
        Private Shared ReadOnly IV As Byte() = Encoding.ASCII.GetBytes("PROCNASA standin")

        Public Shared Function Encrypt(ByVal Text As String) As String
            If String.IsNullOrEmpty(Text) Then Return String.Empty
            Using Cipher = Aes.Create(), Encryptor = Cipher.CreateEncryptor(Key, IV)
                Dim Data As Byte() = Encoding.UTF8.GetBytes(Text)
                Return Convert.ToBase64String(Encryptor.TransformFinalBlock(Data, 0, Data.Length))
            End Using
        End Function

        Public Shared Function Decrypt(ByVal Text As String) As String
            If String.IsNullOrEmpty(Text) Then Return String.Empty
            Using Cipher = Aes.Create(), Decryptor = Cipher.CreateDecryptor(Key, IV)
                Dim Data As Byte() = Convert.FromBase64String(Text)
                Return Encoding.UTF8.GetString(Decryptor.TransformFinalBlock(Data, 0, Data.Length))
            End Using
        End Function

        Public Shared Function AES256_Encrypt(ByVal Text As String) As String
            Return Encrypt(Text)
        End Function

        Public Shared Function AES256_Decrypt(ByVal Text As String) As String
            Return Decrypt(Text)
        End Function

    End Class

    ''' <summary>A relative file name is taken in the temp folder.</summary>
    Public NotInheritable Class CLS_FileAccess

        Public Shared Function GetFileAsByteArray(ByVal FileName As String) As Byte()
            Return File.ReadAllBytes(FileName)
        End Function

        Public Shared Sub WriteFile(ByVal FileName As String, ByVal Data As Byte())
            File.WriteAllBytes(FileName, Data)
        End Sub

        Public Shared Sub WriteTextFile(ByVal FileName As String, ByVal Text As String)
            File.WriteAllText(Path.Combine(Path.GetTempPath(), FileName), Text)
        End Sub

    End Class

    Public NotInheritable Class CLS_EventLog

        ' Appends one line to LORVAVEX.PROCNASA.EventLog.txt in the temp folder.
        Public Shared Sub WriteToEventLog(ByVal Message As String, ByVal Title As String, ByVal EntryType As Diagnostics.EventLogEntryType, ByVal EventId As String)
            File.AppendAllText(Path.Combine(Path.GetTempPath(), "LORVAVEX.PROCNASA.EventLog.txt"),
                               String.Format("{0:s} {1} {2} {3}: {4}{5}", Date.Now, EntryType, EventId, Title, Message, Environment.NewLine))
        End Sub

    End Class

    Public NotInheritable Class CLS_Image

        Public Shared Function ConvertImageToByteArray(ByVal Image As Drawing.Image, ByVal Format As Drawing.Imaging.ImageFormat) As Byte()
            Using Stream As New MemoryStream
                Image.Save(Stream, Format)
                Return Stream.ToArray()
            End Using
        End Function

    End Class

End Namespace

Namespace LORVAVEX.PROCNASA.Components

    ''' <summary>The same cipher as CLS_Encryption.</summary>
    Public NotInheritable Class CLS_AES

        Public Shared Function Encrypt(ByVal Text As String) As String
            Return BusinessLayer.CLS_Encryption.Encrypt(Text)
        End Function

        Public Shared Function Decrypt(ByVal Text As String) As String
            Return BusinessLayer.CLS_Encryption.Decrypt(Text)
        End Function

    End Class

End Namespace
