''' <summary>
''' A small fixed tool window, centred on screen and kept off the taskbar, that holds a single label
''' for a progress message.
''' </summary>
Friend Class frmProgress
    Inherits System.Windows.Forms.Form
    ' Shows how far a long calculation has gone (Visibility writes lblMessage).

    Friend WithEvents lblMessage As System.Windows.Forms.Label

    Public Sub New()
        MyBase.New()
        lblMessage = New System.Windows.Forms.Label
        ' The label leaves a 12-pixel margin on each side of the 300-wide client area: 12 + 276 +
        ' 12 = 300.
        lblMessage.SetBounds(12, 12, 276, 24)
        Controls.Add(lblMessage)
        ClientSize = New System.Drawing.Size(300, 48)
        FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        ShowInTaskbar = False
    End Sub
End Class
