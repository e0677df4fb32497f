#Region " Class "
Public Class Functions

    'Base64 text of the AES initialization vector and key that EncryptData and DecryptData use
    Public parmIV As String
    Public parmKey As String

#Region " EncryptData method "

    Public Function EncryptData(ByVal aText As String) As String
        Dim wBytes() As Byte = System.Text.Encoding.UTF8.GetBytes(aText)
        Using wAes As Aes = Aes.Create(), _
              wTransform As ICryptoTransform = wAes.CreateEncryptor(Convert.FromBase64String(parmKey), Convert.FromBase64String(parmIV))
            Return Convert.ToBase64String(wTransform.TransformFinalBlock(wBytes, 0, wBytes.Length))
        End Using
    End Function

#End Region    'EncryptData method

#Region " DecryptData method "

    Public Function DecryptData(ByVal aData As String) As String
        Dim wBytes() As Byte = Convert.FromBase64String(aData)
        Using wAes As Aes = Aes.Create(), _
              wTransform As ICryptoTransform = wAes.CreateDecryptor(Convert.FromBase64String(parmKey), Convert.FromBase64String(parmIV))
            Return System.Text.Encoding.UTF8.GetString(wTransform.TransformFinalBlock(wBytes, 0, wBytes.Length))
        End Using
    End Function

#End Region    'DecryptData method

#Region " Logging methods "

    Public Sub ProcessExceptionAndLog(ByVal aEx As Exception, ByRef aMessage As String, ByVal aPath As String)
        aMessage = aEx.Message
        ProcessErrorAndLog(aPath, aMessage)
    End Sub

    'Appends the message, with the date and time, as a line to the log file at aPath
    Public Sub ProcessErrorAndLog(ByVal aPath As String, ByVal aMessage As String)
        System.IO.File.AppendAllText(aPath, Now.ToString("yyyy-MM-dd HH:mm:ss") & " " & aMessage & vbNewLine)
    End Sub

#End Region    'Logging methods

End Class
#End Region   'Class
