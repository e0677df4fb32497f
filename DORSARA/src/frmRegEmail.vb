Public Class frmRegEmail
    ''' <summary>Set parmOldEmailAddr before showing the form. After it closes, parmCancel tells
    ''' whether the user cancelled; otherwise parmNewEmailAddr holds what was typed.</summary>
    Public parmOldEmailAddr As String
    Public parmNewEmailAddr As String = ""
    Public parmCancel As Boolean = True

    Private Sub frmRegEmail_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        lblOldEmail.Text = "Current Email Address: " & parmOldEmailAddr
    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        parmNewEmailAddr = txtNewEmail.Text.Trim
        parmCancel = False
        Close()
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Close()
    End Sub
End Class
