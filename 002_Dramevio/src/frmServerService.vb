Imports System.IO

''' <summary>
''' Tools\SQL Service Monitor\Configure: the machines whose SQL services are monitored. Saves them
''' to ServiceMonitor.txt in the program folder, one per line, as Common.ReadInServers reads it; an
''' empty list removes the file.
''' </summary>
Public Class frmServerService
    Inherits Form

    Private lblMachine As Label
    Private WithEvents txtMachine As TextBox
    Private WithEvents btnAdd As Button
    Private WithEvents lstMachines As ListBox
    Private WithEvents btnRemove As Button
    Private WithEvents btnSave As Button
    Private btnCancel As Button
    Private ReadOnly filePath As String = My.Application.Info.DirectoryPath & "\ServiceMonitor.txt"

    Public Sub New()
        InitializeComponent()
        If File.Exists(filePath) Then
            For Each line As String In File.ReadAllLines(filePath)
                AddMachine(line)
            Next
        End If
        UpdateButtons()
    End Sub

    Private Sub AddMachine(ByVal name As String)
        name = name.Trim()
        If name.Length = 0 Then Return
        For Each item As String In lstMachines.Items
            If String.Compare(item, name, StringComparison.OrdinalIgnoreCase) = 0 Then Return
        Next
        lstMachines.Items.Add(name)
    End Sub

    Private Sub UpdateButtons() Handles txtMachine.TextChanged, lstMachines.SelectedIndexChanged
        btnAdd.Enabled = txtMachine.Text.Trim().Length > 0
        btnRemove.Enabled = lstMachines.SelectedIndex >= 0
    End Sub

    Private Sub btnAdd_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnAdd.Click
        AddMachine(txtMachine.Text)
        txtMachine.Clear()
        txtMachine.Focus()
    End Sub

    Private Sub btnRemove_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnRemove.Click
        If lstMachines.SelectedIndex >= 0 Then lstMachines.Items.RemoveAt(lstMachines.SelectedIndex)
        UpdateButtons()
    End Sub

    Private Sub btnSave_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnSave.Click
        Try
            If lstMachines.Items.Count = 0 Then
                If File.Exists(filePath) Then File.Delete(filePath)
            Else
                Dim names As New List(Of String)
                For Each item As String In lstMachines.Items
                    names.Add(item)
                Next
                File.WriteAllLines(filePath, names.ToArray())
            End If
            DialogResult = DialogResult.OK
        Catch ex As IOException
            MessageBox.Show("Could not save " & filePath & ": " & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Catch ex As UnauthorizedAccessException
            MessageBox.Show("Could not save " & filePath & ": " & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub InitializeComponent()
        lblMachine = New Label
        txtMachine = New TextBox
        btnAdd = New Button
        lstMachines = New ListBox
        btnRemove = New Button
        btnSave = New Button
        btnCancel = New Button
        SuspendLayout()
        lblMachine.Text = "Machine name:"
        lblMachine.AutoSize = True
        lblMachine.Location = New Point(10, 12)
        txtMachine.Location = New Point(10, 32)
        txtMachine.Size = New Size(250, 20)
        txtMachine.TabIndex = 0
        btnAdd.Text = "Add"
        btnAdd.Location = New Point(270, 30)
        btnAdd.Size = New Size(80, 24)
        btnAdd.TabIndex = 1
        lstMachines.Location = New Point(10, 64)
        lstMachines.Size = New Size(250, 160)
        lstMachines.TabIndex = 2
        btnRemove.Text = "Remove"
        btnRemove.Location = New Point(270, 64)
        btnRemove.Size = New Size(80, 24)
        btnRemove.TabIndex = 3
        btnSave.Text = "Save"
        btnSave.Location = New Point(180, 236)
        btnSave.Size = New Size(80, 26)
        btnSave.TabIndex = 4
        btnCancel.Text = "Cancel"
        btnCancel.DialogResult = DialogResult.Cancel
        btnCancel.Location = New Point(270, 236)
        btnCancel.Size = New Size(80, 26)
        btnCancel.TabIndex = 5
        ClientSize = New Size(362, 274)
        Controls.AddRange(New Control() {lblMachine, txtMachine, btnAdd, lstMachines, btnRemove, btnSave, btnCancel})
        AcceptButton = btnAdd
        CancelButton = btnCancel
        FormBorderStyle = FormBorderStyle.FixedDialog
        MaximizeBox = False
        MinimizeBox = False
        ShowInTaskbar = False
        StartPosition = FormStartPosition.CenterParent
        Text = "SQL Service Monitor - Configure"
        ResumeLayout(False)
        PerformLayout()
    End Sub
End Class
