''' <summary>
''' First-run dialog: tells a new user how to register a SQL Server. "Don't show this again" is
''' stored with Common.SaveNeverShowDialogRegVal when the dialog closes.
''' </summary>
Public Class Dialog2
    Inherits Form

    Private lblMessage As Label
    Private chkNeverShow As CheckBox
    Private btnOK As Button

    Public Sub New()
        InitializeComponent()
    End Sub

    Protected Overrides Sub OnFormClosing(ByVal e As FormClosingEventArgs)
        ' Runs on every close, whether by OK, Escape or the title bar, so a checked box is always
        ' saved.
        If chkNeverShow.Checked Then SaveNeverShowDialogRegVal(1)
        MyBase.OnFormClosing(e)
    End Sub

    Private Sub InitializeComponent()
        lblMessage = New Label
        chkNeverShow = New CheckBox
        btnOK = New Button
        SuspendLayout()
        lblMessage.Text = "Welcome!" & vbCrLf & vbCrLf & _
            "No SQL Server is registered yet. To start monitoring, click the button in the header " & _
            "of the Server Tree and choose to register a SQL Server: give the server name and a " & _
            "login. The server then appears in the tree with its monitors; double-click one to open it."
        lblMessage.Location = New Point(12, 12)
        lblMessage.Size = New Size(376, 104)
        chkNeverShow.Text = "Don't show this again"
        chkNeverShow.Location = New Point(12, 126)
        chkNeverShow.Size = New Size(240, 22)
        btnOK.Text = "OK"
        btnOK.DialogResult = DialogResult.OK
        btnOK.Location = New Point(308, 124)
        btnOK.Size = New Size(80, 26)
        ClientSize = New Size(400, 162)
        Controls.AddRange(New Control() {lblMessage, chkNeverShow, btnOK})
        AcceptButton = btnOK
        CancelButton = btnOK
        FormBorderStyle = FormBorderStyle.FixedDialog
        MaximizeBox = False
        MinimizeBox = False
        ShowInTaskbar = False
        StartPosition = FormStartPosition.CenterParent
        Text = "Getting started"
        ResumeLayout(False)
    End Sub
End Class
