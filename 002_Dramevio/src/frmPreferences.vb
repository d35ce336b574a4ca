' Loads monitor refresh rates, a timeout and a connection name from the options registry key into
' a dialog, lets the user edit them, and writes them back when the close button is pressed. On
' load the values fill the text boxes and are copied into the iOldVal fields; each rate box's
' Validated handler checks its text with CheckValue and either reverts to that copy or makes the
' new text the copy. The override check box sets the lower limit CheckValue enforces, and the
' global-default check box disables the per-monitor boxes and makes the save write 5 for each of
' them. Clicking the picture box fills the connection name with two random words from a word list
' file.
Imports Microsoft
Imports Microsoft.Win32

Public Class frmPreferences

    ''' <summary>
    ''' Last accepted text of each per-monitor box, set on load and on each passing Validated check,
    ''' so a rejected entry can be put back.
    ''' </summary>
    Dim iOldValAM As String
    Dim iOldValCPU As String
    Dim iOldValDA As String
    Dim iOldValBG As String
    Dim iOldValUC As String

    ''' <summary>
    ''' Writes the settings in order and returns on the first failing rate check, so values written
    ''' before that check (timeout, override flag, name, global-default flag and any earlier rates)
    ''' stay in the registry while the form stays open.
    ''' </summary>
    Private Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClose.Click
        Try
            ' write new settings

            'create new registry data
            My.Computer.Registry.SetValue("HKEY_LOCAL_MACHINE\Software\AlveDex\SQL SPY 6\options", "GlobalTimeOut", CInt(txtTimeout.Text))

            If chkAllowOverRide.CheckState = CheckState.Checked Then
                My.Computer.Registry.SetValue("HKEY_LOCAL_MACHINE\Software\AlveDex\SQL SPY 6\options", "RefreshValOverRide", "1")
            Else
                My.Computer.Registry.SetValue("HKEY_LOCAL_MACHINE\Software\AlveDex\SQL SPY 6\options", "RefreshValOverRide", "0")
            End If

            My.Computer.Registry.SetValue("HKEY_LOCAL_MACHINE\Software\AlveDex\SQL SPY 6\options", "AppConnName", txtAppConnName.Text)

            'global default
            If chkGlobalDefault.CheckState = CheckState.Checked Then
                My.Computer.Registry.SetValue("HKEY_LOCAL_MACHINE\Software\AlveDex\SQL SPY 6\options", "GlobalDefault", "1")
            Else
                My.Computer.Registry.SetValue("HKEY_LOCAL_MACHINE\Software\AlveDex\SQL SPY 6\options", "GlobalDefault", "0")
            End If

            'global refresh rate
            If Not CheckValue(txtMasterRefreshRate) Then
                MessageBox.Show("Global Refresh Rate Value is incorrect!")
                Exit Sub
            Else
                My.Computer.Registry.SetValue("HKEY_LOCAL_MACHINE\Software\AlveDex\SQL SPY 6\options", "MasterRefreshRate", txtMasterRefreshRate.Text)
            End If

            'activity monitor refresh rate
            If Not CheckValue(txtAM) Then
                MessageBox.Show("Activity Monitor Value is incorrect!")
                Exit Sub
            Else
                ' With the global default checked, the box text is still validated but 5 is
                ' written in its place; for example txtAM holding 12 still stores AM as 5.
                If chkGlobalDefault.CheckState = CheckState.Checked Then
                    My.Computer.Registry.SetValue("HKEY_LOCAL_MACHINE\Software\AlveDex\SQL SPY 6\options", "AM", "5")
                Else
                    My.Computer.Registry.SetValue("HKEY_LOCAL_MACHINE\Software\AlveDex\SQL SPY 6\options", "AM", txtAM.Text)
                End If
            End If

            'cpu monitor
            If Not CheckValue(txtCPU) Then
                MessageBox.Show("CPU Monitor Value is incorrect!")
                Exit Sub
            Else
                If chkGlobalDefault.CheckState = CheckState.Checked Then
                    My.Computer.Registry.SetValue("HKEY_LOCAL_MACHINE\Software\AlveDex\SQL SPY 6\options", "CPU", "5")
                Else
                    My.Computer.Registry.SetValue("HKEY_LOCAL_MACHINE\Software\AlveDex\SQL SPY 6\options", "CPU", txtCPU.Text)
                End If
            End If


            'user connections
            If Not CheckValue(txtUC) Then
                MessageBox.Show("User Connections Value is incorrect!")
                Exit Sub
            Else
                If chkGlobalDefault.CheckState = CheckState.Checked Then
                    My.Computer.Registry.SetValue("HKEY_LOCAL_MACHINE\Software\AlveDex\SQL SPY 6\options", "UC", "5")
                Else
                    My.Computer.Registry.SetValue("HKEY_LOCAL_MACHINE\Software\AlveDex\SQL SPY 6\options", "UC", txtUC.Text)
                End If
            End If


            'db activity
            If Not CheckValue(txtDA) Then
                MessageBox.Show("Database Activity Value is incorrect!")
                Exit Sub
            Else
                If chkGlobalDefault.CheckState = CheckState.Checked Then
                    My.Computer.Registry.SetValue("HKEY_LOCAL_MACHINE\Software\AlveDex\SQL SPY 6\options", "DA", "5")
                Else
                    My.Computer.Registry.SetValue("HKEY_LOCAL_MACHINE\Software\AlveDex\SQL SPY 6\options", "DA", txtDA.Text)
                End If
            End If

            'bubble graph
            If Not CheckValue(txtBG) Then
                MessageBox.Show("Bubble Graph Value is incorrect!")
                Exit Sub
            Else
                If chkGlobalDefault.CheckState = CheckState.Checked Then
                    My.Computer.Registry.SetValue("HKEY_LOCAL_MACHINE\Software\AlveDex\SQL SPY 6\options", "BG", "5")
                Else
                    My.Computer.Registry.SetValue("HKEY_LOCAL_MACHINE\Software\AlveDex\SQL SPY 6\options", "BG", txtBG.Text)
                End If
            End If

            ' Reached only when all five rate checks and the master rate check pass.
            Me.Close()
        Catch ex As Exception
            mxErrorHandler.ErrHandler(ex, Reflection.MethodBase.GetCurrentMethod.Name)
        End Try
    End Sub

    ''' <summary>
    ''' Fills the form from the registry; Common.ReadRegSetParams is called first, and the timeout
    ''' and connection name are then taken from Common's fields instead of read here.
    ''' </summary>
    Private Sub OnLoadReadValues()
        Common.ReadRegSetParams()
        ' A missing value gives the default 0, so a fresh install shows both boxes unchecked;
        ' setting Checked raises CheckedChanged when the state changes, which updates which boxes
        ' are enabled.
        chkAllowOverRide.Checked = CInt(My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\Software\AlveDex\SQL SPY 6\options", "RefreshValOverRide", 0)) <> 0
        chkGlobalDefault.Checked = CInt(My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\Software\AlveDex\SQL SPY 6\options", "GlobalDefault", 0)) <> 0
        txtTimeout.Text = Common.iGlobalTimeOut.ToString
        txtAppConnName.Text = Common.AppConnName
        txtMasterRefreshRate.Text = My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\Software\AlveDex\SQL SPY 6\options", "MasterRefreshRate", 5)

        ' When the global default is on, the stored per-monitor values are ignored and each box
        ' shows 5, matching what the save writes in that case.
        If chkGlobalDefault.CheckState = CheckState.Unchecked Then
            txtAM.Text = My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\Software\AlveDex\SQL SPY 6\options", "AM", 5)
            txtCPU.Text = My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\Software\AlveDex\SQL SPY 6\options", "CPU", 5)
            txtBG.Text = My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\Software\AlveDex\SQL SPY 6\options", "BG", 5)
            txtDA.Text = My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\Software\AlveDex\SQL SPY 6\options", "DA", 5)
            txtUC.Text = My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\Software\AlveDex\SQL SPY 6\options", "UC", 5)
        Else
            txtAM.Text = 5
            txtCPU.Text = 5
            txtBG.Text = 5
            txtDA.Text = 5
            txtUC.Text = 5
        End If

        ' Snapshot taken after the boxes are filled, so the first failed Validated check reverts
        ' to the loaded value.
        iOldValAM = txtAM.Text
        iOldValCPU = txtCPU.Text
        iOldValDA = txtDA.Text
        iOldValBG = txtBG.Text
        iOldValUC = txtUC.Text
    End Sub

    Private Sub txtTimeout_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtTimeout.KeyPress
        ' Lets through only the keys 0 to 9 and Backspace; every other typed character is
        ' swallowed by setting Handled.
        If (Not (e.KeyChar >= "0"c And e.KeyChar <= "9"c) And e.KeyChar <> ControlChars.Back) Then
            e.Handled = True
        End If
    End Sub

    Private Sub frmPreferences_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        OnLoadReadValues()
    End Sub

    Private Sub Panel1_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Panel1.Paint
        ' The gradient is painted through a separate Graphics from Panel1.CreateGraphics, and the
        ' caption is then drawn with the Paint event's Graphics.
        DrawGradient(System.Drawing.Color.LightSteelBlue, System.Drawing.Color.FloralWhite, _
             Drawing.Drawing2D.LinearGradientMode.Horizontal)
        With e.Graphics
            .InterpolationMode = Drawing2D.InterpolationMode.HighQualityBilinear
            .TextRenderingHint = Drawing.Text.TextRenderingHint.ClearTypeGridFit
            TextRenderer.DrawText(e.Graphics, "SQL SPY Preferences", _
                Panel1.Font, New Point(10, 5), Color.Blue)
        End With
    End Sub


    Private Sub DrawGradient( _
    ByVal color1 As Color, _
    ByVal color2 As Color, _
    ByVal mode As Drawing2D.LinearGradientMode)
        'draw a gradient in the panel's background
        Dim rect As New RectangleF(0, 0, Me.Width, Me.Height)
        Dim brush As New Drawing2D.LinearGradientBrush( _
            rect, color1, color2, mode)
        Dim gr As Graphics = Panel1.CreateGraphics
        gr.FillRectangle(brush, New RectangleF(0, 0, _
            Panel1.Width, Panel1.Height))
        gr.Dispose()
        brush.Dispose()
    End Sub

    ''' <summary>
    ''' Global default on means only the master rate is editable; off means the five per-monitor
    ''' rates are editable and the master rate is locked.
    ''' </summary>
    Private Sub chkGlobalDefault_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkGlobalDefault.CheckedChanged
        If chkGlobalDefault.CheckState = CheckState.Checked Then
            txtAM.Enabled = False
            txtDA.Enabled = False
            txtUC.Enabled = False
            txtBG.Enabled = False
            txtCPU.Enabled = False
            txtMasterRefreshRate.Enabled = True
        Else
            txtAM.Enabled = True
            txtDA.Enabled = True
            txtUC.Enabled = True
            txtBG.Enabled = True
            txtCPU.Enabled = True
            txtMasterRefreshRate.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' With override off a value must be 4 or more, with it on 1 or more; for example "3" fails
    ''' with override off and passes with it on, and "0" or an empty box fail either way.
    ''' </summary>
    Private Function CheckValue(ByVal txtbx As TextBox) As Boolean
        If chkAllowOverRide.CheckState = CheckState.Unchecked Then
            '4 or greater
            If txtbx.Text.Length = 0 Then
                Return False
            End If
            If Not Common.IsNumeric(txtbx.Text) Then
                Return False
            End If
            ' CInt throws on text beyond the Integer range, so a very long run of digits raises an
            ' exception here rather than returning False.
            If CInt(txtbx.Text) = 0 Then
                Return False
            End If
            If CInt(txtbx.Text) < 4 And CInt(txtbx.Text) > 0 Then
                Return False
            End If
            If CInt(txtbx.Text) < 1 Then
                Return False
            End If
            Return True
        Else
            '1 or greater
            If txtbx.Text.Length = 0 Then
                Return False
            End If
            If Not Common.IsNumeric(txtbx.Text) Then
                Return False
            End If
            If CInt(txtbx.Text) = 0 Then
                Return False
            End If
            If CInt(txtbx.Text) < 1 Then
                Return False
            End If
            Return True
        End If
    End Function

    Private Sub txtAM_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtAM.KeyPress
        If (Not (e.KeyChar >= "0"c And e.KeyChar <= "9"c) And e.KeyChar <> ControlChars.Back) Then
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' A failing value is reported and replaced by the last accepted text, so the box never keeps a
    ''' rejected value after losing focus.
    ''' </summary>
    Private Sub txtAM_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtAM.Validated
        If Not CheckValue(txtAM) Then
            MessageBox.Show("Activity Monitor Value is incorrect!")
            txtAM.Text = iOldValAM
        Else
            iOldValAM = txtAM.Text
        End If
    End Sub

    Private Sub txtBG_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtBG.KeyPress
        If (Not (e.KeyChar >= "0"c And e.KeyChar <= "9"c) And e.KeyChar <> ControlChars.Back) Then
            e.Handled = True
        End If
    End Sub

    Private Sub txtBG_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtBG.Validated
        If Not CheckValue(txtBG) Then
            MessageBox.Show("Bubble Graph Value is incorrect!")
            txtBG.Text = iOldValBG
        Else
            iOldValBG = txtBG.Text
        End If
    End Sub

    Private Sub txtCPU_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtCPU.KeyPress
        If (Not (e.KeyChar >= "0"c And e.KeyChar <= "9"c) And e.KeyChar <> ControlChars.Back) Then
            e.Handled = True
        End If
    End Sub

    Private Sub txtCPU_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtCPU.Validated
        If Not CheckValue(txtCPU) Then
            MessageBox.Show("CPU Monitor Value is incorrect!")
            txtCPU.Text = iOldValCPU
        Else
            iOldValCPU = txtCPU.Text
        End If
    End Sub

    Private Sub txtDA_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtDA.KeyPress
        If (Not (e.KeyChar >= "0"c And e.KeyChar <= "9"c) And e.KeyChar <> ControlChars.Back) Then
            e.Handled = True
        End If
    End Sub

    Private Sub txtDA_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDA.Validated
        If Not CheckValue(txtDA) Then
            MessageBox.Show("Database Activity Value is incorrect!")
            txtDA.Text = iOldValDA
        Else
            iOldValDA = txtDA.Text
        End If
    End Sub

    Private Sub txtUC_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtUC.KeyPress
        If (Not (e.KeyChar >= "0"c And e.KeyChar <= "9"c) And e.KeyChar <> ControlChars.Back) Then
            e.Handled = True
        End If
    End Sub

    Private Sub txtUC_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtUC.Validated
        If Not CheckValue(txtUC) Then
            MessageBox.Show("User Connection Value is incorrect!")
            txtUC.Text = iOldValUC
        Else
            iOldValUC = txtUC.Text
        End If
    End Sub

    Private Sub txtMasterRefreshRate_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtMasterRefreshRate.KeyPress
        If (Not (e.KeyChar >= "0"c And e.KeyChar <= "9"c) And e.KeyChar <> ControlChars.Back) Then
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' Only checked when override is off, and a failure resets the box to 5 instead of a saved
    ''' earlier value; with override on any text is left as typed until the save checks it.
    ''' </summary>
    Private Sub txtMasterRefreshRate_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtMasterRefreshRate.Validated
        If chkAllowOverRide.CheckState = CheckState.Unchecked Then
            If Not CheckValue(txtMasterRefreshRate) Then
                MessageBox.Show("Master Value is incorrect!")
                txtMasterRefreshRate.Text = "5"
            Else
            End If
        Else
        End If
    End Sub

    Private Sub txtTimeout_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtTimeout.Validated
        'should not be less than 10
        If txtTimeout.Text.Length = 0 OrElse CInt(txtTimeout.Text) < 10 Then
            txtTimeout.Text = 10
        End If
    End Sub

    Private Sub txtAppConnName_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtAppConnName.Validated
        'if blank, set default name
        If txtAppConnName.Text.Length = 0 Then
            txtAppConnName.Text = "SQL SPY 6 Live Monitoring Edition"
        End If
    End Sub

#Region "Random Name Gen"

    ''' <summary>
    ''' Word list keyed by line index, filled by LoadWordList and emptied after each use in
    ''' PictureBox1_Click.
    ''' </summary>
    Dim htWlist As New Hashtable
    Private Function RandomNumber(ByVal low As Integer, ByVal high As Integer) As Integer
        ' Static keeps one Random for all calls, and Next excludes its upper bound, so high + 1
        ' makes high reachable; RandomNumber(0, 100) returns 0 through 100.
        Static NumberGen As New Random
        Return NumberGen.Next(low, high + 1)
    End Function

    Private Function GetRandomWord() As String
        ' An empty or missing list gives Nothing, which VB concatenation treats as an empty
        ' string.
        If Not htWlist Is Nothing AndAlso htWlist.Count > 0 Then
            Dim iX As Integer
            ' Only keys 0 to 100 are drawn; a key that a blank line left unused gives Nothing.
            iX = RandomNumber(0, 100)
            Return CStr(htWlist.Item(iX))
        Else

        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Reads at most 272 lines, keys 0 to 271; blank lines are skipped but still use up their key,
    ''' and a missing file leaves the list empty without an error.
    ''' </summary>
    Private Sub LoadWordList()
        Try
            ' load word list into memory
            Dim sTmp As String, sReadFile As String
            Dim sr As IO.StreamReader, ndx As Integer
            sReadFile = My.Application.Info.DirectoryPath & "\includes\wordlist800.txt"

            If My.Computer.FileSystem.FileExists(sReadFile) Then
                sr = New IO.StreamReader(sReadFile)
                ndx = 0

                'Continue reading until you reach the end of the file
                Do
                    ' The count is checked before the read, so reading stops after key 271 even
                    ' when the file has more lines.
                    If ndx > 271 Then
                        Exit Do
                    End If
                    ' One line is read a pass, so key n holds line n + 1 of the file.
                    sTmp = sr.ReadLine
                    ' At end of file ReadLine returns Nothing, so the placeholder is stored under
                    ' the next key and the loop condition then ends the loop.
                    If IsDBNull(sTmp) OrElse sTmp Is Nothing Then
                        sTmp = "cat rack"
                        htWlist.Add(ndx, sTmp.Trim)
                    Else
                        If Not sTmp Is Nothing AndAlso sTmp.Length > 0 Then
                            htWlist.Add(ndx, sTmp.Trim)
                        End If
                    End If
                    ndx += 1
                Loop While Not sTmp Is Nothing
                ' Closed only on a normal exit from the loop; an exception thrown inside it goes
                ' straight to the Catch.
                sr.Close()
            End If

        Catch nErr As NullReferenceException
            mxErrorHandler.ErrHandler(nErr, "random name gen")
        Catch e As Exception
            mxErrorHandler.ErrHandler(e, "random name gen")
        End Try
    End Sub
#End Region

    Private Sub PictureBox1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PictureBox1.Click
        ' The list is rebuilt on every click and cleared afterwards, because Hashtable.Add throws
        ' on a key that is already present.
        LoadWordList()
        ' If the file is missing both calls give Nothing and the name becomes a single space,
        ' which the Validated check then keeps because its length is not 0.
        txtAppConnName.Text = GetRandomWord() & Space(1) & GetRandomWord()
        htWlist.Clear()
    End Sub

End Class
