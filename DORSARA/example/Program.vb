' Example host for the DORSARA library. Each command takes a connection string, a computer code,
' an application id and a log path:
'   register ...              reads the states, registers this computer and prints code and message
'   email ...                 changes the registered e-mail address and prints the message
'   check ... [DATA IV KEY]   prints what the three licence checks return
Module Program

    Function Main(args As String()) As Integer
        If args.Length < 5 OrElse Not {"register", "email", "check"}.Contains(args(0)) Then
            Console.Error.WriteLine("usage: DORSARAExample.exe register|email|check CONNECTION_STRING COMPUTER_CODE APPL_ID LOG_PATH [DATA IV KEY]")
            Return 2
        End If
        Dim conn As String = args(1), computerCode As String = args(2), applId As String = args(3), log As String = args(4)
        Dim registration As New DORSARA.Registration
        Select Case args(0)
            Case "register"
                ' ReadStatesDS needs OLE DB, which Mono lacks, so the states come through SQLClass2
                Dim states As DataSet = Nothing
                Try
                    states = New DORSARA.SQLClass2 With {.wConnStr = conn}.GetDataSet("select id,code from state order by code")
                Catch ex As Exception
                    Console.WriteLine("Could not read the states: " & ex.Message)
                End Try
                Dim message As String = Nothing
                Dim result As Long = registration.DoRegistration(conn, computerCode, states, applId, message)
                Console.WriteLine(result & " " & message)
            Case "email"
                Console.WriteLine(If(registration.ChangeEmailAddress(conn, computerCode, log, applId), "(Nothing: cancelled)"))
            Case "check"
                Dim data As String = If(args.Length > 5, args(5), ""), iv As String = If(args.Length > 6, args(6), ""), key As String = If(args.Length > 7, args(7), "")
                Report("CheckForActivationCode", Function() registration.CheckForActivationCode(conn, computerCode, iv, key, applId))
                Report("CheckForApplicationDeActivated", Function()
                                                             Dim message As String = Nothing
                                                             Return registration.CheckForApplicationDeActivated(conn, computerCode, applId, message) & " " & message
                                                         End Function)
                Report("CheckForApplicationDeActivatedLocal", Function()
                                                                  Dim message As String = Nothing
                                                                  Return registration.CheckForApplicationDeActivatedLocal(data, iv, key, message) & " " & message
                                                              End Function)
        End Select
        Return 0
    End Function

    Private Sub Report(name As String, check As Func(Of String))
        Try
            Console.WriteLine(name & ": " & If(check(), "(Nothing)"))
        Catch ex As Exception
            Console.WriteLine(name & " failed: " & ex.Message)
        End Try
    End Sub

End Module
