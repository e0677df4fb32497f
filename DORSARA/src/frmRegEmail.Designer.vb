<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmRegEmail
    Inherits System.Windows.Forms.Form
    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.lblOldEmail = New System.Windows.Forms.Label
        Me.lblNewEmail = New System.Windows.Forms.Label
        Me.txtNewEmail = New System.Windows.Forms.TextBox
        Me.btnOK = New System.Windows.Forms.Button
        Me.btnCancel = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'lblOldEmail
        '
        Me.lblOldEmail.Location = New System.Drawing.Point(12, 15)
        Me.lblOldEmail.Name = "lblOldEmail"
        Me.lblOldEmail.Size = New System.Drawing.Size(318, 20)
        Me.lblOldEmail.TabIndex = 0
        Me.lblOldEmail.Text = ""
        '
        'lblNewEmail
        '
        Me.lblNewEmail.AutoSize = True
        Me.lblNewEmail.Location = New System.Drawing.Point(12, 48)
        Me.lblNewEmail.Name = "lblNewEmail"
        Me.lblNewEmail.TabIndex = 1
        Me.lblNewEmail.Text = "New Email Address:"
        '
        'txtNewEmail
        '
        Me.txtNewEmail.Location = New System.Drawing.Point(130, 45)
        Me.txtNewEmail.Name = "txtNewEmail"
        Me.txtNewEmail.Size = New System.Drawing.Size(200, 20)
        Me.txtNewEmail.TabIndex = 2
        '
        'btnOK
        '
        Me.btnOK.Location = New System.Drawing.Point(174, 80)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(75, 25)
        Me.btnOK.TabIndex = 3
        Me.btnOK.UseVisualStyleBackColor = True
        Me.btnOK.Text = "OK"
        '
        'btnCancel
        '
        Me.btnCancel.Location = New System.Drawing.Point(255, 80)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(75, 25)
        Me.btnCancel.TabIndex = 4
        Me.btnCancel.UseVisualStyleBackColor = True
        Me.btnCancel.Text = "Cancel"
        '
        'frmRegEmail
        '
        Me.AcceptButton = Me.btnOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(344, 117)
        Me.Controls.Add(Me.lblOldEmail)
        Me.Controls.Add(Me.lblNewEmail)
        Me.Controls.Add(Me.txtNewEmail)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.btnCancel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmRegEmail"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Change Email Address"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblOldEmail As System.Windows.Forms.Label
    Friend WithEvents lblNewEmail As System.Windows.Forms.Label
    Friend WithEvents txtNewEmail As System.Windows.Forms.TextBox
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
End Class
