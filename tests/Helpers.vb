Public Module Helpers

    ''' <summary>Starts a SQL Server stand-in on a fresh database holding the registration schema
    ''' and returns a connection string to it.</summary>
    Public Function NewDatabase() As String
        Dim server As New SqlServerStandIn.TdsServer(IO.Path.GetTempFileName())
        server.RunScript(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Registration.sql"))
        Return "Data Source=127.0.0.1," & server.Start(0) & ";User ID=host;Password=host"
    End Function

    ''' <summary>A loopback port that nothing listens on.</summary>
    Public Function ClosedPort() As Integer
        Dim listener As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        listener.Start()
        ClosedPort = CType(listener.LocalEndpoint, Net.IPEndPoint).Port
        listener.Stop()
    End Function

    ''' <summary>Runs action on the first form of type T once a modal loop has shown it.</summary>
    Public Sub OnShown(Of T As Form)(action As Action(Of T))
        Dim timer As New Timer With {.Interval = 100}
        AddHandler timer.Tick, Sub()
                                   Dim form As T = Application.OpenForms.OfType(Of T)().FirstOrDefault()
                                   If form IsNot Nothing AndAlso form.Visible Then
                                       timer.Stop()
                                       action(form)
                                   End If
                               End Sub
        timer.Start()
    End Sub

    Public Function Find(form As Form, name As String) As Control
        Return form.Controls.Find(name, True)(0)
    End Function

    Public Sub Click(form As Form, name As String)
        CType(Find(form, name), Button).PerformClick()
    End Sub

End Module
