''' <summary>
''' Builds a small modal question dialog in code, with a message label and OK and Cancel buttons.
''' Each button's DialogResult closes the shown dialog with that result. The title, message and
''' button captions are filled each time the form becomes visible, from strMsgBox and from the
''' strTexts entries for intLanguage.
''' </summary>
Friend Class MyMsgBox
    Inherits System.Windows.Forms.Form
    ' A question to confirm: shows strMsgBox with OK and Cancel; DialogResult.OK goes ahead.

    Friend WithEvents lblMessage As System.Windows.Forms.Label
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button

    Public Sub New()
        MyBase.New()
        lblMessage = New System.Windows.Forms.Label
        cmdOK = New System.Windows.Forms.Button
        cmdCancel = New System.Windows.Forms.Button
        lblMessage.SetBounds(12, 12, 336, 60)
        cmdOK.SetBounds(160, 80, 88, 26)
        ' Setting DialogResult on the button makes a dialog opened with ShowDialog close with this
        ' value when it is clicked, with no click handler needed.
        cmdOK.DialogResult = System.Windows.Forms.DialogResult.OK
        cmdCancel.SetBounds(260, 80, 88, 26)
        cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Controls.AddRange(New System.Windows.Forms.Control() {lblMessage, cmdOK, cmdCancel})
        ' Enter presses OK and Escape presses Cancel.
        AcceptButton = cmdOK
        CancelButton = cmdCancel
        ClientSize = New System.Drawing.Size(360, 118)
        FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
    End Sub

    ' the texts are set each time the box is shown, since strMsgBox changes between questions
    Private Sub MyMsgBox_VisibleChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Me.VisibleChanged
        If Not Visible Then Exit Sub
        Text = strTexts(22 + intLanguage)
        lblMessage.Text = strMsgBox
        cmdOK.Text = strTexts(12 + intLanguage)
        cmdCancel.Text = strTexts(10 + intLanguage)
    End Sub
End Class
