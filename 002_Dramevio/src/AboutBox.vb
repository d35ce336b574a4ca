''' <summary>Help\About: program name, version and what it does.</summary>
Public Class AboutBox
    Inherits Form

    Private lblName As Label
    Private lblVersion As Label
    Private lblDescription As Label
    Private btnOK As Button

    Public Sub New()
        InitializeComponent()
        ' The name, version and title are read from the assembly's application info after
        ' InitializeComponent has created the labels.
        lblName.Text = My.Application.Info.ProductName
        lblVersion.Text = "Version " & My.Application.Info.Version.ToString()
        Text = "About " & My.Application.Info.ProductName
    End Sub

    Private Sub InitializeComponent()
        lblName = New Label
        lblVersion = New Label
        lblDescription = New Label
        btnOK = New Button
        SuspendLayout()
        lblName.Font = New Font(Font.FontFamily, 14.0!, FontStyle.Bold)
        lblName.Location = New Point(12, 12)
        lblName.Size = New Size(336, 28)
        lblVersion.Location = New Point(12, 44)
        lblVersion.Size = New Size(336, 20)
        lblDescription.Text = "Live monitoring of Microsoft SQL Server: user connections, activity, " & _
            "database activity, connection bubbles, CPU and the SQL services of your machines."
        lblDescription.Location = New Point(12, 70)
        lblDescription.Size = New Size(336, 56)
        btnOK.Text = "OK"
        btnOK.DialogResult = DialogResult.OK
        btnOK.Location = New Point(268, 134)
        btnOK.Size = New Size(80, 26)
        ClientSize = New Size(360, 172)
        Controls.AddRange(New Control() {lblName, lblVersion, lblDescription, btnOK})
        AcceptButton = btnOK
        CancelButton = btnOK
        FormBorderStyle = FormBorderStyle.FixedDialog
        MaximizeBox = False
        MinimizeBox = False
        ShowInTaskbar = False
        StartPosition = FormStartPosition.CenterParent
        ResumeLayout(False)
    End Sub
End Class
