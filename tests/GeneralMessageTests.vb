''' <summary>
''' Drives frmDonation through real modal loops and checks its controls from inside a Shown handler,
''' because ShowDialog does not return until the form has closed. One test relies on the form's
''' timer to close it, and another clicks the close button itself. The link test raises the click by
''' reflection, and the last test checks ReportLayout's paging against a two-row DataTable.
''' </summary>
Public Class GeneralMessageTests

    Private Shared Function Timer1(form As GeneralMessage.frmDonation) As Timer
        ' Timer1 is a non-public instance property, so it is read by reflection. If the name
        ' changes, GetProperty returns Nothing and GetValue then throws NullReferenceException.
        Return CType(form.GetType().GetProperty("Timer1", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(form), Timer)
    End Function

    <Fact>
    Public Sub TimedAppealShowsTheMessageAndClosesOnTheFirstTick()
        Dim form As New GeneralMessage.frmDonation With {.parmEnableTimer = True}
        Dim closeVisible As Boolean = True, timerOn As Boolean, message As String = ""
        ' Shown fires once the dialog is visible inside ShowDialog's modal loop, so the values are
        ' captured here and checked only after ShowDialog returns.
        AddHandler form.Shown, Sub()
                                   closeVisible = Find(form, "btnClose").Visible
                                   timerOn = Timer1(form).Enabled
                                   message = Find(form, "txtMessage").Text
                               End Sub
        Dim clock As Stopwatch = Stopwatch.StartNew()
        form.ShowDialog()
        ' With no other way out of the dialog, ShowDialog returns only when the timer closes it.
        ' The elapsed time therefore stands for the delay to the first tick, with slack for slow
        ' start-up.
        Assert.InRange(clock.Elapsed.TotalSeconds, 7.5, 12)
        Assert.True(timerOn)
        Assert.False(closeVisible)
        Assert.StartsWith("Please consider a donation to the General Ministry of Riverside Community Church.", message)
    End Sub

    <Fact>
    Public Sub AppealWithoutTimerHasACloseButtonThatClosesIt()
        Dim form As New GeneralMessage.frmDonation With {.parmEnableTimer = False}
        Dim closeVisible As Boolean, timerOn As Boolean = True
        AddHandler form.Shown, Sub()
                                   closeVisible = Find(form, "btnClose").Visible
                                   timerOn = Timer1(form).Enabled
                                   ' The click has to happen inside Shown, since nothing else
                                   ' would end the modal loop and the test would hang.
                                   Click(form, "btnClose")
                               End Sub
        form.ShowDialog()
        Assert.True(closeVisible)
        Assert.False(timerOn)
        ' A form closed from ShowDialog is normally hidden rather than disposed, so either outcome
        ' is accepted.
        Assert.True(form.IsDisposed OrElse Not form.Visible)
    End Sub

    <Fact>
    Public Sub DonationLinkClickPutsTheAddressIntoTheLink()
        Dim form As New GeneralMessage.frmDonation
        Dim link As LinkLabel = CType(Find(form, "LinkLabel1"), LinkLabel)
        Try
            ' OnLinkClicked is protected, so it is invoked by reflection to raise LinkClicked as a
            ' user click would. Any failure inside the handler arrives wrapped in
            ' TargetInvocationException.
            GetType(LinkLabel).GetMethod("OnLinkClicked", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(link, {New LinkLabelLinkClickedEventArgs(link.Links(0))})
        Catch ex As TargetInvocationException
            ' Mono 6.8's Process.Start cannot open a web address
        End Try
        Assert.Equal("https://store.riverside.example/Donations", link.Text)
    End Sub

    <Fact>
    Public Sub LetterReportPrintsOnePagePerRecordWithItsOwnFields()
        Dim letters As New DataTable
        For Each column As String In {"Name", "CityStateZip", "Text1", "Phone"}
            letters.Columns.Add(column)
        Next
        letters.Rows.Add("Ann Lee", "Austin TX 78701", "Thank you.", "555-0101")
        letters.Rows.Add("Bob Ray", "Dallas TX 75201", "Welcome.", "555-0102")
        Dim report As New GeneralMessage.ReportLayout
        report.DataSource = letters
        report.Run()

        Assert.Equal(2, report.Pages.Count)
        For i As Integer = 0 To 1
            ' ToDictionary throws on a repeated name, so two items on a page with the same name
            ' would fail here before any assertion.
            Dim items = report.Pages(i).Items.ToDictionary(Function(item) item.Name)
            Assert.Equal(letters.Rows(i)("Name"), items("TextBox1").Text)
            Assert.Equal(letters.Rows(i)("Name"), items("TextBox10").Text)
            Assert.Equal(letters.Rows(i)("CityStateZip"), items("TextBox2").Text)
            Assert.Equal(letters.Rows(i)("Text1"), items("TextBox6").Text)
            Assert.Equal(letters.Rows(i)("Phone"), items("TextBox17").Text)
            ' Each page is checked for its position as well as its fields, so a layout change
            ' fails this test even when the data binding still works.
            Assert.Equal(0.8125!, items("TextBox1").Top)
            Assert.Equal(0.8!, items("TextBox1").Left)
        Next
    End Sub

End Class
