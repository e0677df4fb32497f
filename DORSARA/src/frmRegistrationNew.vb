Public Class frmRegistrationNew
    ''' <summary>Set parmStateDS before showing the form; its first table's code column fills the
    ''' state list. The other fields are read after the form closes, when
    ''' parmRegisteredSuccessfully is True.</summary>
    Public parmStateDS As DataSet
    Public parmFirstName As String
    Public parmLastName As String
    Public parmCity As String
    Public parmState As String
    Public parmEmail As String
    Public parmRegisteredSuccessfully As Boolean = False

    Private Sub frmRegistrationNew_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If parmStateDS IsNot Nothing Then
            For Each wRow As DataRow In parmStateDS.Tables(0).Rows
                cboState.Items.Add(wRow.Item("code"))
            Next
        End If
    End Sub

    Private Sub btnRegister_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRegister.Click
        'Every field is required; the first empty one is named and the form stays open
        For Each wField As System.Windows.Forms.Control In New System.Windows.Forms.Control() {txtFirstName, txtLastName, txtCity, cboState, txtEmail}
            If wField.Text.Trim.Length = 0 Then
                lblMessage.Text = wField.Tag & " is missing"
                wField.Focus()
                Return
            End If
        Next

        parmFirstName = txtFirstName.Text.Trim
        parmLastName = txtLastName.Text.Trim
        parmCity = txtCity.Text.Trim
        parmState = cboState.Text
        parmEmail = txtEmail.Text.Trim
        parmRegisteredSuccessfully = True
        Close()
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Close()
    End Sub
End Class
