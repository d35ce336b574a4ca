<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmPreferences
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmPreferences))
        Me.Label1 = New System.Windows.Forms.Label
        Me.txtTimeout = New System.Windows.Forms.TextBox
        Me.btnClose = New System.Windows.Forms.Button
        Me.Label2 = New System.Windows.Forms.Label
        Me.txtAppConnName = New System.Windows.Forms.TextBox
        Me.chkAllowOverRide = New System.Windows.Forms.CheckBox
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.PictureBox1 = New System.Windows.Forms.PictureBox
        Me.Label3 = New System.Windows.Forms.Label
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.GroupBox2 = New System.Windows.Forms.GroupBox
        Me.Label4 = New System.Windows.Forms.Label
        Me.txtUC = New System.Windows.Forms.TextBox
        Me.Label5 = New System.Windows.Forms.Label
        Me.txtBG = New System.Windows.Forms.TextBox
        Me.Label6 = New System.Windows.Forms.Label
        Me.txtDA = New System.Windows.Forms.TextBox
        Me.Label7 = New System.Windows.Forms.Label
        Me.txtCPU = New System.Windows.Forms.TextBox
        Me.Label8 = New System.Windows.Forms.Label
        Me.txtAM = New System.Windows.Forms.TextBox
        Me.txtMasterRefreshRate = New System.Windows.Forms.TextBox
        Me.chkGlobalDefault = New System.Windows.Forms.CheckBox
        Me.Label9 = New System.Windows.Forms.Label
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 55)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(105, 13)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Connection Timeout:"
        '
        'txtTimeout
        '
        Me.txtTimeout.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtTimeout.Location = New System.Drawing.Point(153, 53)
        Me.txtTimeout.MaxLength = 3
        Me.txtTimeout.Name = "txtTimeout"
        Me.txtTimeout.Size = New System.Drawing.Size(38, 20)
        Me.txtTimeout.TabIndex = 1
        Me.txtTimeout.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.txtTimeout.WordWrap = False
        '
        'btnClose
        '
        Me.btnClose.Location = New System.Drawing.Point(412, 386)
        Me.btnClose.Name = "btnClose"
        Me.btnClose.Size = New System.Drawing.Size(75, 23)
        Me.btnClose.TabIndex = 2
        Me.btnClose.Text = "Close"
        Me.btnClose.UseVisualStyleBackColor = True
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(12, 90)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(95, 13)
        Me.Label2.TabIndex = 3
        Me.Label2.Text = "Connection Name:"
        '
        'txtAppConnName
        '
        Me.txtAppConnName.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtAppConnName.Location = New System.Drawing.Point(153, 88)
        Me.txtAppConnName.MaxLength = 128
        Me.txtAppConnName.Name = "txtAppConnName"
        Me.txtAppConnName.Size = New System.Drawing.Size(315, 20)
        Me.txtAppConnName.TabIndex = 4
        Me.txtAppConnName.WordWrap = False
        '
        'chkAllowOverRide
        '
        Me.chkAllowOverRide.AutoSize = True
        Me.chkAllowOverRide.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.chkAllowOverRide.Location = New System.Drawing.Point(18, 28)
        Me.chkAllowOverRide.Name = "chkAllowOverRide"
        Me.chkAllowOverRide.Size = New System.Drawing.Size(290, 17)
        Me.chkAllowOverRide.TabIndex = 5
        Me.chkAllowOverRide.Text = "Allow Refresh Rates below 3 Seconds (use with caution)"
        Me.chkAllowOverRide.UseVisualStyleBackColor = True
        '
        'Panel1
        '
        Me.Panel1.BackColor = System.Drawing.Color.White
        Me.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel1.Font = New System.Drawing.Font("Tahoma", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Panel1.Location = New System.Drawing.Point(0, 0)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(499, 34)
        Me.Panel1.TabIndex = 6
        '
        'PictureBox1
        '
        Me.PictureBox1.Image = Global.Dramevio.My.Resources.Resources.ss6_1
        Me.PictureBox1.Location = New System.Drawing.Point(455, 40)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(32, 32)
        Me.PictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.PictureBox1.TabIndex = 7
        Me.PictureBox1.TabStop = False
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(153, 114)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(238, 13)
        Me.Label3.TabIndex = 8
        Me.Label3.Text = "The program_name that appears in sysprocesses"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.GroupBox2)
        Me.GroupBox1.Controls.Add(Me.txtMasterRefreshRate)
        Me.GroupBox1.Controls.Add(Me.chkGlobalDefault)
        Me.GroupBox1.Controls.Add(Me.chkAllowOverRide)
        Me.GroupBox1.Location = New System.Drawing.Point(12, 142)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(475, 225)
        Me.GroupBox1.TabIndex = 9
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Refresh Rate:"
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.Label4)
        Me.GroupBox2.Controls.Add(Me.txtUC)
        Me.GroupBox2.Controls.Add(Me.Label5)
        Me.GroupBox2.Controls.Add(Me.txtBG)
        Me.GroupBox2.Controls.Add(Me.Label6)
        Me.GroupBox2.Controls.Add(Me.txtDA)
        Me.GroupBox2.Controls.Add(Me.Label7)
        Me.GroupBox2.Controls.Add(Me.txtCPU)
        Me.GroupBox2.Controls.Add(Me.Label8)
        Me.GroupBox2.Controls.Add(Me.txtAM)
        Me.GroupBox2.Location = New System.Drawing.Point(18, 87)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(438, 118)
        Me.GroupBox2.TabIndex = 18
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Override:"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(20, 28)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(82, 13)
        Me.Label4.TabIndex = 8
        Me.Label4.Text = "Activity Monitor:"
        '
        'txtUC
        '
        Me.txtUC.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtUC.Location = New System.Drawing.Point(324, 53)
        Me.txtUC.MaxLength = 3
        Me.txtUC.Name = "txtUC"
        Me.txtUC.Size = New System.Drawing.Size(51, 20)
        Me.txtUC.TabIndex = 17
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(20, 55)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(70, 13)
        Me.Label5.TabIndex = 9
        Me.Label5.Text = "CPU Monitor:"
        '
        'txtBG
        '
        Me.txtBG.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtBG.Location = New System.Drawing.Point(324, 26)
        Me.txtBG.MaxLength = 3
        Me.txtBG.Name = "txtBG"
        Me.txtBG.Size = New System.Drawing.Size(51, 20)
        Me.txtBG.TabIndex = 16
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(20, 82)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(93, 13)
        Me.Label6.TabIndex = 10
        Me.Label6.Text = "Database Activity:"
        '
        'txtDA
        '
        Me.txtDA.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtDA.Location = New System.Drawing.Point(120, 80)
        Me.txtDA.MaxLength = 3
        Me.txtDA.Name = "txtDA"
        Me.txtDA.Size = New System.Drawing.Size(51, 20)
        Me.txtDA.TabIndex = 15
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(215, 55)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(94, 13)
        Me.Label7.TabIndex = 11
        Me.Label7.Text = "User Connections:"
        '
        'txtCPU
        '
        Me.txtCPU.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtCPU.Location = New System.Drawing.Point(120, 53)
        Me.txtCPU.MaxLength = 3
        Me.txtCPU.Name = "txtCPU"
        Me.txtCPU.Size = New System.Drawing.Size(51, 20)
        Me.txtCPU.TabIndex = 14
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(215, 28)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(75, 13)
        Me.Label8.TabIndex = 12
        Me.Label8.Text = "Bubble Graph:"
        '
        'txtAM
        '
        Me.txtAM.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtAM.Location = New System.Drawing.Point(120, 26)
        Me.txtAM.MaxLength = 3
        Me.txtAM.Name = "txtAM"
        Me.txtAM.Size = New System.Drawing.Size(51, 20)
        Me.txtAM.TabIndex = 13
        '
        'txtMasterRefreshRate
        '
        Me.txtMasterRefreshRate.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtMasterRefreshRate.Location = New System.Drawing.Point(186, 61)
        Me.txtMasterRefreshRate.MaxLength = 3
        Me.txtMasterRefreshRate.Name = "txtMasterRefreshRate"
        Me.txtMasterRefreshRate.Size = New System.Drawing.Size(52, 20)
        Me.txtMasterRefreshRate.TabIndex = 7
        '
        'chkGlobalDefault
        '
        Me.chkGlobalDefault.AutoSize = True
        Me.chkGlobalDefault.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.chkGlobalDefault.Location = New System.Drawing.Point(18, 63)
        Me.chkGlobalDefault.Name = "chkGlobalDefault"
        Me.chkGlobalDefault.Size = New System.Drawing.Size(159, 17)
        Me.chkGlobalDefault.TabIndex = 6
        Me.chkGlobalDefault.Text = "Global Default Refresh Rate:"
        Me.chkGlobalDefault.UseVisualStyleBackColor = True
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(195, 59)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(75, 13)
        Me.Label9.TabIndex = 10
        Me.Label9.Text = "Must be: >=10"
        Me.Label9.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'frmPreferences
        '
        Me.AcceptButton = Me.btnClose
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(499, 425)
        Me.Controls.Add(Me.Label9)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.PictureBox1)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.txtAppConnName)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.btnClose)
        Me.Controls.Add(Me.txtTimeout)
        Me.Controls.Add(Me.Label1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmPreferences"
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Preferences"
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtTimeout As System.Windows.Forms.TextBox
    Friend WithEvents btnClose As System.Windows.Forms.Button
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents txtAppConnName As System.Windows.Forms.TextBox
    Friend WithEvents chkAllowOverRide As System.Windows.Forms.CheckBox
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents txtMasterRefreshRate As System.Windows.Forms.TextBox
    Friend WithEvents chkGlobalDefault As System.Windows.Forms.CheckBox
    Friend WithEvents txtDA As System.Windows.Forms.TextBox
    Friend WithEvents txtCPU As System.Windows.Forms.TextBox
    Friend WithEvents txtAM As System.Windows.Forms.TextBox
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents txtUC As System.Windows.Forms.TextBox
    Friend WithEvents txtBG As System.Windows.Forms.TextBox
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents Label9 As System.Windows.Forms.Label
End Class
