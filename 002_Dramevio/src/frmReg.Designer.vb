<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmReg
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
        Me.KryptonHeaderGroup1 = New ComponentFactory.Krypton.Toolkit.KryptonHeaderGroup
        Me.KryptonButton1 = New ComponentFactory.Krypton.Toolkit.KryptonButton
        Me.chkWinAuth = New ComponentFactory.Krypton.Toolkit.KryptonCheckBox
        Me.txtPassword = New ComponentFactory.Krypton.Toolkit.KryptonTextBox
        Me.txtUID = New ComponentFactory.Krypton.Toolkit.KryptonTextBox
        Me.txtServer = New ComponentFactory.Krypton.Toolkit.KryptonTextBox
        Me.btnSave = New ComponentFactory.Krypton.Toolkit.KryptonButton
        Me.lblServerName = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        CType(Me.KryptonHeaderGroup1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.KryptonHeaderGroup1.Panel, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.KryptonHeaderGroup1.Panel.SuspendLayout()
        Me.KryptonHeaderGroup1.SuspendLayout()
        Me.SuspendLayout()
        '
        'KryptonHeaderGroup1
        '
        Me.KryptonHeaderGroup1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.KryptonHeaderGroup1.HeaderStylePrimary = ComponentFactory.Krypton.Toolkit.HeaderStyle.Secondary
        Me.KryptonHeaderGroup1.Location = New System.Drawing.Point(0, 0)
        Me.KryptonHeaderGroup1.Name = "KryptonHeaderGroup1"
        '
        'KryptonHeaderGroup1.Panel
        '
        Me.KryptonHeaderGroup1.Panel.Controls.Add(Me.KryptonButton1)
        Me.KryptonHeaderGroup1.Panel.Controls.Add(Me.chkWinAuth)
        Me.KryptonHeaderGroup1.Panel.Controls.Add(Me.txtPassword)
        Me.KryptonHeaderGroup1.Panel.Controls.Add(Me.txtUID)
        Me.KryptonHeaderGroup1.Panel.Controls.Add(Me.txtServer)
        Me.KryptonHeaderGroup1.Panel.Controls.Add(Me.btnSave)
        Me.KryptonHeaderGroup1.Panel.Controls.Add(Me.lblServerName)
        Me.KryptonHeaderGroup1.Panel.Controls.Add(Me.Label2)
        Me.KryptonHeaderGroup1.Panel.Controls.Add(Me.Label3)
        Me.KryptonHeaderGroup1.Size = New System.Drawing.Size(324, 215)
        Me.KryptonHeaderGroup1.TabIndex = 55
        Me.KryptonHeaderGroup1.Text = "Register a New SQL Server"
        Me.KryptonHeaderGroup1.ValuesPrimary.Description = ""
        Me.KryptonHeaderGroup1.ValuesPrimary.Heading = "Register a New SQL Server"
        Me.KryptonHeaderGroup1.ValuesPrimary.Image = My.Resources.Resources.ASInstanceRename_32512
        Me.KryptonHeaderGroup1.ValuesSecondary.Description = ""
        Me.KryptonHeaderGroup1.ValuesSecondary.Heading = "Description: Add a SQL Server to use with SQL SPY"
        Me.KryptonHeaderGroup1.ValuesSecondary.Image = Nothing
        '
        'KryptonButton1
        '
        Me.KryptonButton1.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.KryptonButton1.Location = New System.Drawing.Point(113, 118)
        Me.KryptonButton1.Name = "KryptonButton1"
        Me.KryptonButton1.Size = New System.Drawing.Size(90, 25)
        Me.KryptonButton1.TabIndex = 5
        Me.KryptonButton1.Text = "Cancel"
        Me.KryptonButton1.Values.ExtraText = ""
        Me.KryptonButton1.Values.Image = Nothing
        Me.KryptonButton1.Values.ImageStates.ImageCheckedNormal = Nothing
        Me.KryptonButton1.Values.ImageStates.ImageCheckedPressed = Nothing
        Me.KryptonButton1.Values.ImageStates.ImageCheckedTracking = Nothing
        Me.KryptonButton1.Values.Text = "Cancel"
        '
        'chkWinAuth
        '
        Me.chkWinAuth.Location = New System.Drawing.Point(14, 41)
        Me.chkWinAuth.Name = "chkWinAuth"
        Me.chkWinAuth.Size = New System.Drawing.Size(131, 20)
        Me.chkWinAuth.TabIndex = 1
        Me.chkWinAuth.Text = "Use Windows Login"
        Me.chkWinAuth.Values.ExtraText = ""
        Me.chkWinAuth.Values.Image = Nothing
        Me.chkWinAuth.Values.Text = "Use Windows Login"
        '
        'txtPassword
        '
        Me.txtPassword.Location = New System.Drawing.Point(88, 92)
        Me.txtPassword.Name = "txtPassword"
        Me.txtPassword.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txtPassword.Size = New System.Drawing.Size(212, 20)
        Me.txtPassword.TabIndex = 3
        '
        'txtUID
        '
        Me.txtUID.Location = New System.Drawing.Point(88, 66)
        Me.txtUID.Name = "txtUID"
        Me.txtUID.Size = New System.Drawing.Size(211, 20)
        Me.txtUID.TabIndex = 2
        '
        'txtServer
        '
        Me.txtServer.Location = New System.Drawing.Point(88, 15)
        Me.txtServer.Name = "txtServer"
        Me.txtServer.Size = New System.Drawing.Size(212, 20)
        Me.txtServer.TabIndex = 0
        '
        'btnSave
        '
        Me.btnSave.Location = New System.Drawing.Point(209, 118)
        Me.btnSave.Name = "btnSave"
        Me.btnSave.Size = New System.Drawing.Size(90, 25)
        Me.btnSave.TabIndex = 4
        Me.btnSave.Text = "Save"
        Me.btnSave.Values.ExtraText = ""
        Me.btnSave.Values.Image = Nothing
        Me.btnSave.Values.ImageStates.ImageCheckedNormal = Nothing
        Me.btnSave.Values.ImageStates.ImageCheckedPressed = Nothing
        Me.btnSave.Values.ImageStates.ImageCheckedTracking = Nothing
        Me.btnSave.Values.Text = "Save"
        '
        'lblServerName
        '
        Me.lblServerName.BackColor = System.Drawing.Color.Transparent
        Me.lblServerName.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblServerName.ForeColor = System.Drawing.Color.Black
        Me.lblServerName.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.lblServerName.Location = New System.Drawing.Point(11, 16)
        Me.lblServerName.Name = "lblServerName"
        Me.lblServerName.Size = New System.Drawing.Size(75, 16)
        Me.lblServerName.TabIndex = 16
        Me.lblServerName.Text = "SQL Server:"
        '
        'Label2
        '
        Me.Label2.BackColor = System.Drawing.Color.Transparent
        Me.Label2.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.ForeColor = System.Drawing.Color.Black
        Me.Label2.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Label2.Location = New System.Drawing.Point(11, 96)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(72, 16)
        Me.Label2.TabIndex = 18
        Me.Label2.Text = "Password:"
        '
        'Label3
        '
        Me.Label3.BackColor = System.Drawing.Color.Transparent
        Me.Label3.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.ForeColor = System.Drawing.Color.Black
        Me.Label3.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Label3.Location = New System.Drawing.Point(11, 69)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(58, 16)
        Me.Label3.TabIndex = 17
        Me.Label3.Text = "User:"
        '
        'frmReg
        '
        Me.AcceptButton = Me.btnSave
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.KryptonButton1
        Me.ClientSize = New System.Drawing.Size(324, 215)
        Me.Controls.Add(Me.KryptonHeaderGroup1)
        Me.DoubleBuffered = True
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.SizableToolWindow
        Me.Name = "frmReg"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "SQL Server Registration Window"
        CType(Me.KryptonHeaderGroup1.Panel, System.ComponentModel.ISupportInitialize).EndInit()
        Me.KryptonHeaderGroup1.Panel.ResumeLayout(False)
        Me.KryptonHeaderGroup1.Panel.PerformLayout()
        CType(Me.KryptonHeaderGroup1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.KryptonHeaderGroup1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents KryptonHeaderGroup1 As ComponentFactory.Krypton.Toolkit.KryptonHeaderGroup
    Friend WithEvents chkWinAuth As ComponentFactory.Krypton.Toolkit.KryptonCheckBox
    Friend WithEvents txtPassword As ComponentFactory.Krypton.Toolkit.KryptonTextBox
    Friend WithEvents txtUID As ComponentFactory.Krypton.Toolkit.KryptonTextBox
    Friend WithEvents txtServer As ComponentFactory.Krypton.Toolkit.KryptonTextBox
    Friend WithEvents btnSave As ComponentFactory.Krypton.Toolkit.KryptonButton
    Friend WithEvents lblServerName As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents KryptonButton1 As ComponentFactory.Krypton.Toolkit.KryptonButton
End Class
