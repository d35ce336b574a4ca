''' <summary>
''' Collects a server name, user ID, password and Windows-authentication choice, and exposes them
''' through read-only properties that a caller reads after the form closes. Save tells which button
''' closed the form: btnSave sets it true, KryptonButton1 sets it false, and any other close keeps
''' the last value.
''' </summary>
Public Class frmReg
    ''' <summary>
    ''' Starts False, so a form closed without either button reports no save.
    ''' </summary>
    Dim blnSave As Boolean
    Readonly Property Server() As String
        Get
            Return txtServer.Text
        End Get
    End Property
    Readonly Property uid() As String
        Get
            Return txtUID.Text
        End Get
    End Property
    Readonly Property pwd() As String
        Get
            Return txtPassword.Text
        End Get
    End Property
    Readonly Property UseWin() As Boolean
        Get
            Return chkWinAuth.Checked
        End Get
    End Property
    Readonly Property Save() As Boolean
        Get
            Return blnSave
        End Get
    End Property
    Private Sub btnSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSave.Click
        blnSave = True
        Me.Close()
    End Sub

    Private Sub chkWinAuth_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkWinAuth.CheckedChanged
        ' Both branches clear the credentials. An Indeterminate state matches neither branch and
        ' leaves the fields unchanged.
        If chkWinAuth.CheckState = System.Windows.Forms.CheckState.Checked Then
            txtUID.Text = String.Empty
            txtPassword.Text = String.Empty
            Me.txtUID.Enabled = False
            Me.txtPassword.Enabled = False
        End If
        If chkWinAuth.CheckState = System.Windows.Forms.CheckState.Unchecked Then
            txtUID.Text = String.Empty
            txtPassword.Text = String.Empty
            Me.txtUID.Enabled = True
            Me.txtPassword.Enabled = True
        End If
    End Sub

    Private Sub KryptonButton1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles KryptonButton1.Click
        blnSave = False
        Me.Close()
    End Sub
End Class
