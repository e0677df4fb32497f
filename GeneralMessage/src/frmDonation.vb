''' <summary>
''' Shows a fixed donation appeal in txtMessage and closes either on Timer1's first tick or through
''' btnClose, depending on parmEnableTimer. Callers must set parmEnableTimer before the form loads.
''' </summary>
Public Class frmDonation
    Public parmEnableTimer As Boolean = True
    Private strGeneralMessage As String

    Private Sub frmDonation_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The flag is read only here, so changing it after the form is shown has no effect. When
        ' it is False the form stays open until btnClose is used.
        If parmEnableTimer = True Then
            Timer1.Enabled = True
        Else
            Timer1.Enabled = False
            btnClose.Visible = True
        End If

        strGeneralMessage = "Please consider a donation to the General Ministry"
        strGeneralMessage += " of Riverside Community Church."
        strGeneralMessage += vbLf + vbLf + "Thousands of souls every year get saved through our doctrinal ministries."
        strGeneralMessage += vbLf + vbLf + "Donations help us continue to promote the Gospel of Jesus Christ through mail, radio programs, maps, calendars, and our website."

        txtMessage.Text = strGeneralMessage
    End Sub

    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        Close()
    End Sub

    Private Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClose.Click

        Close()
    End Sub

    Private Sub LinkLabel1_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LinkLabel1.LinkClicked
        ' The link's text is replaced with the target address, which is then passed to
        ' Process.Start to open in the default handler.
        LinkLabel1.Text = "https://store.riverside.example/Donations"
        Process.Start(LinkLabel1.Text)
    End Sub
End Class
