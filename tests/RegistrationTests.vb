''' <summary>
''' Tests the registration workflow against a fresh database whose connection string all three
''' fields share, so rows written through mRegistration are read back through mSql. Dialog-driven
''' tests script the form with OnShown before calling the Registration method that opens it, then
''' check the returned code, the message and the stored rows. Across the tests DoRegistration
''' returns 1 when the server cannot be reached, 2 when already registered, 3 on success and 4 on
''' cancel.
''' </summary>
Public Class RegistrationTests

    ''' <summary>
    ''' Field initializers run in declaration order, so mConn must stay above mSql, which copies it
    ''' into wConnStr.
    ''' </summary>
    Private ReadOnly mConn As String = NewDatabase()
    Private ReadOnly mRegistration As New DORSARA.Registration
    Private ReadOnly mSql As New DORSARA.SQLClass2 With {.wConnStr = mConn}

    ''' <summary>
    ''' Inserts a registration row directly, without the form, under application id "4", for tests
    ''' that need an existing registration.
    ''' </summary>
    Private Sub Register(computerCode As String)
        Assert.True(mRegistration.UpdateRegistrationDB(mConn, computerCode, "Ann", "Lee", "Austin", "TX", "ann@example.com", "4"))
    End Sub

    <Fact>
    Public Sub UnreachableDatabaseGivesCodeOne()
        Dim message As String = Nothing
        ' The port comes from ClosedPort, and Connect Timeout=5 caps how long the failed attempt
        ' waits before code 1 is returned.
        Dim conn As String = "Data Source=127.0.0.1," & ClosedPort() & ";User ID=host;Password=host;Connect Timeout=5"
        Assert.Equal(1L, mRegistration.DoRegistration(conn, "PC-1", Nothing, "4", message))
        Assert.Equal("No Internet Connection..Try registration when connected to the internet", message)
    End Sub

    <Fact>
    Public Sub RegistrationThroughTheFormThenAlreadyRegistered()
        ' The states data set is passed to DoRegistration so the form's state combo can offer
        ' "TX".
        Dim states As DataSet = mSql.GetDataSet("select id,code from state order by code")
        Dim firstTry As String = Nothing, stayedOpen As Boolean
        OnShown(Of DORSARA.frmRegistrationNew)(
            Sub(form)
                Find(form, "txtFirstName").Text = "Ann"
                ' The first click has only a first name filled in, so validation reports the
                ' missing last name and the form stays visible for the second attempt.
                Click(form, "btnRegister")
                firstTry = Find(form, "lblMessage").Text
                stayedOpen = form.Visible
                Find(form, "txtLastName").Text = "Lee"
                Find(form, "txtCity").Text = "Austin"
                CType(Find(form, "cboState"), ComboBox).SelectedItem = "TX"
                Find(form, "txtEmail").Text = "ann@example.com"
                Click(form, "btnRegister")
            End Sub)
        Dim message As String = Nothing
        Assert.Equal(3L, mRegistration.DoRegistration(mConn, "PC-1", states, "4", message))
        Assert.Equal("Successfully Registered", message)
        Assert.Equal("Last Name is missing", firstTry)
        Assert.True(stayedOpen)
        Dim row As DataRow = mSql.GetDataSet("select * from Registrations").Tables(0).Rows.Cast(Of DataRow)().Single()
        Assert.Equal({"4", "PC-1", "Ann", "Lee", "Austin", "TX", "ann@example.com"},
                     {"applId", "computerCode", "firstName", "lastName", "city", "state", "email"}.Select(Function(c) row(c).ToString()))

        ' The same computer code and application id now return 2, and no form actions are set up
        ' for this call.
        Assert.Equal(2L, mRegistration.DoRegistration(mConn, "PC-1", states, "4", message))
        Assert.Equal("Already Registered", message)
        Assert.True(mRegistration.CheckPrevReg(mConn, "PC-1", "4"))
        ' CheckPrevReg matches on computer code, so an unregistered "PC-2" gives False.
        Assert.False(mRegistration.CheckPrevReg(mConn, "PC-2", "4"))
        Assert.True(mRegistration.CheckForInternetConnection(mConn))
    End Sub

    <Fact>
    Public Sub CancelledRegistrationGivesCodeFourAndNoRow()
        OnShown(Of DORSARA.frmRegistrationNew)(Sub(form) Click(form, "btnCancel"))
        Dim message As String = Nothing
        ' Cancelling returns 4, and the count below confirms that nothing was written.
        Assert.Equal(4L, mRegistration.DoRegistration(mConn, "PC-1", mSql.GetDataSet("select id,code from state"), "4", message))
        Assert.Equal("Registration Cancelled", message)
        Assert.Equal(0, mSql.GetCount("select count(*) from Registrations"))
    End Sub

    <Fact>
    Public Sub ChangeEmailAddressReportsEachOutcome()
        Dim log As String = IO.Path.GetTempFileName()
        ' Before any row exists, ChangeEmailAddress returns this message instead of opening the
        ' email form.
        Assert.Equal("You have not Registered yet...Please register and make a donation.", mRegistration.ChangeEmailAddress(mConn, "PC-1", log, "4"))
        Register("PC-1")
        Dim shown As String = Nothing
        OnShown(Of DORSARA.frmRegEmail)(Sub(form)
                                            shown = Find(form, "lblOldEmail").Text
                                            Click(form, "btnCancel")
                                        End Sub)
        ' Cancelling the email form returns Nothing, while the label captured above shows the
        ' stored address.
        Assert.Null(mRegistration.ChangeEmailAddress(mConn, "PC-1", log, "4"))
        Assert.Contains("ann@example.com", shown)
        OnShown(Of DORSARA.frmRegEmail)(Sub(form) Click(form, "btnOK"))
        ' OK with an empty new address is rejected with a message rather than updating the row.
        Assert.Equal("New Email Address is missing", mRegistration.ChangeEmailAddress(mConn, "PC-1", log, "4"))
        OnShown(Of DORSARA.frmRegEmail)(Sub(form)
                                            Find(form, "txtNewEmail").Text = "ann@new.example"
                                            Click(form, "btnOK")
                                        End Sub)
        Assert.Equal("Update successful", mRegistration.ChangeEmailAddress(mConn, "PC-1", log, "4"))
        Assert.Equal("ann@new.example", mSql.GetDataSet("select email from Registrations").Tables(0).Rows(0)(0))
    End Sub

    <Fact>
    Public Sub LicenceChecksRefuseARegistrationThatIsNeitherActivatedNorActive()
        Register("PC-1")
        Dim count As Integer
        ' The row is marked Inactive with raw SQL so that both licence checks see a registration
        ' that is neither activated nor active.
        mSql.ExecuteNonQueryReturnNbrRecords("update Registrations set ComputerCodeActive='Inactive'", count)
        Assert.Null(mRegistration.CheckForActivationCode(mConn, "PC-1", "", "", "4"))
        Dim message As String = Nothing
        Assert.False(mRegistration.CheckForApplicationDeActivated(mConn, "PC-1", "4", message))
        Assert.StartsWith("This Application has been disabled", message)
    End Sub

End Class
