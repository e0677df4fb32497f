Public Class FunctionsTests

    ''' <summary>
    ''' Tests for DORSARA.Functions and DORSARA.Registration: an AES round trip, log file lines,
    ''' refusal of the local deactivation check, and a failed states read that must be logged. Each
    ''' test makes its own temporary log file or fresh key, so no test depends on another or on the
    ''' order they run in.
    ''' </summary>
    Private Shared Function WithNewKey() As DORSARA.Functions
        ' Aes serves only as a source of a random key and IV. It is disposed once both are copied
        ' into Base64 strings, so each caller encrypts under a key no other test shares.
        Using aes As Security.Cryptography.Aes = Security.Cryptography.Aes.Create()
            Return New DORSARA.Functions With {.parmKey = Convert.ToBase64String(aes.Key), .parmIV = Convert.ToBase64String(aes.IV)}
        End Using
    End Function

    <Fact>
    Public Sub EncryptedComputerCodeDecryptsAndOtherTextDoesNot()
        Dim functions As DORSARA.Functions = WithNewKey()
        Dim cipher As String = functions.EncryptData("PC-4711")
        Assert.NotEqual("PC-4711", cipher)
        Assert.Equal("PC-4711", functions.DecryptData(cipher))
        ' Five bytes cannot fill even one 16-byte AES block, so this must throw rather than return
        ' text; any exception type passes.
        Assert.ThrowsAny(Of Exception)(Function() functions.DecryptData(Convert.ToBase64String({1, 2, 3, 4, 5})))
    End Sub

    <Fact>
    Public Sub LoggingAppendsATimedLinePerCall()
        Dim log As String = IO.Path.GetTempFileName()
        Dim message As String = Nothing
        Dim functions As New DORSARA.Functions
        functions.ProcessErrorAndLog(log, "Update failed")
        functions.ProcessExceptionAndLog(New InvalidOperationException("boom"), message, log)
        Assert.Equal("boom", message)
        Dim lines As String() = IO.File.ReadAllLines(log)
        Assert.Equal(2, lines.Length)
        ' Anchored at both ends, so the line must be exactly a timestamp, one space and the
        ' message, with no extra prefix or suffix.
        Assert.Matches("^\d{4}-\d\d-\d\d \d\d:\d\d:\d\d Update failed$", lines(0))
        Assert.EndsWith(" boom", lines(1))
    End Sub

    <Fact>
    Public Sub LocalDeActivationCheckRefusesDataThatIsNotTheFlag()
        Dim functions As DORSARA.Functions = WithNewKey()
        Dim registration As New DORSARA.Registration
        ' Both ciphertext that cannot decrypt and a correctly encrypted value other than the flag
        ' must be refused with the same message.
        For Each data As String In {Convert.ToBase64String({1, 2, 3, 4, 5}), functions.EncryptData("N")}
            Dim message As String = Nothing
            Assert.False(registration.CheckForApplicationDeActivatedLocal(data, functions.parmIV, functions.parmKey, message))
            Assert.StartsWith("This Application has been disabled", message)
        Next
    End Sub

    <Fact>
    Public Sub ReadStatesDSLogsTheOleDbErrorAndReturnsNothing()
        Dim log As String = IO.Path.GetTempFileName()
        Dim registration As New DORSARA.Registration
        Assert.Null(registration.ReadStatesDS("Provider=Microsoft.ACE.OLEDB.12.0;Data Source=states.accdb", log))
        Assert.Single(IO.File.ReadAllLines(log))
    End Sub

End Class
