' Shows a grid of services in a docked tab and keeps it current by reloading it from
' ServiceStatusChecker on a timer, on the refresh button, and whenever the colour toggle changes.
' Every load is bound straight to the grid. A load that reports an error with text stops the
' timer, shows the text and calls AllStop, which leaves the tab paused with the button offering
' "Start". blnPaused records whether the timer is off by choice or after an error, so a new
' interval does not restart a paused tab. CellFormatting colours the Status column by state when
' colouring is on.
Imports System.Threading
Imports System.ServiceProcess

Public Class ServiceTab
    Private tabTextTitle As String
    Friend WithEvents KryptonHeaderGroup1 As New ComponentFactory.Krypton.Toolkit.KryptonHeaderGroup
    Dim blnColorize As Boolean
    ''' <summary>
    ''' Always set as the opposite of Timer1.Enabled, right after the pause button or AllStop
    ''' changes the timer.
    ''' </summary>
    Dim blnPaused As Boolean
    ''' <summary>
    ''' Each LoadServices result becomes the grid's DataSource, and HasError and ErrorString are
    ''' read after every load.
    ''' </summary>
    Private WithEvents MyServiceChecker As New ServiceStatusChecker

#Region "Constructors"

    Public Sub New(ByVal tag As String)

        ' Create a client area. 
        InitializeComponent()

        System.Windows.Forms.Application.EnableVisualStyles()
        ' Together these styles make the control paint itself in one buffered pass, which cuts
        ' flicker when the grid reloads.
        Me.SetStyle(ControlStyles.UserPaint, True)
        Me.SetStyle(ControlStyles.AllPaintingInWmPaint, True)
        Me.SetStyle(System.Windows.Forms.ControlStyles.DoubleBuffer, True)

        ' Change to 'False' for a more squared looked or'True' for 
        ' a more Windows Explorer 6 look.
        DirectCast(ToolStripManager.Renderer, ToolStripProfessionalRenderer).RoundedEdges = False

        Me.Controls.Add(KryptonHeaderGroup1)
        KryptonHeaderGroup1.Dock = DockStyle.Fill
        ' The grid sits inside the header group's panel, sized to that panel and anchored on all
        ' four sides, so it follows the panel when the tab is resized.
        KryptonHeaderGroup1.Panel.Controls.Add(ServiceGrid)

        ServiceGrid.Anchor = AnchorStyles.Left Or AnchorStyles.Top Or AnchorStyles.Right Or AnchorStyles.Bottom
        ServiceGrid.Left = 0
        ServiceGrid.Top = 0
        ServiceGrid.Width = KryptonHeaderGroup1.Panel.Width
        ServiceGrid.Height = KryptonHeaderGroup1.Panel.Height
        KryptonHeaderGroup1.ValuesPrimary.Image = Nothing
        KryptonHeaderGroup1.ValuesPrimary.Heading = "MSSQL Service Monitor"
        KryptonHeaderGroup1.HeaderStylePrimary = ComponentFactory.Krypton.Toolkit.HeaderStyle.Secondary
        KryptonHeaderGroup1.ValuesSecondary.Heading = "Description: Monitor all the MSSQL Services on a machine. You must have the needed permission!"

        ToolStripNum1.Value = 60
        ' The value of 60 is set before the minimum is set from Common.OverrideRefreshVal.
        ToolStripNum1.MinValue = Common.OverrideRefreshVal
        ToolStripNum1.MaxValue = 120
        ToolStripNum1.Width = 50
        ' The value is in seconds and the timer takes milliseconds, so 60 becomes 60000.
        Timer1.Interval = ToolStripNum1.Value * 1000
        ToolStripNum1.AutoToolTip = True
        ToolStrip1.RenderMode = ToolStripRenderMode.ManagerRenderMode
        ' The designer's Colorize loads the services first; an error there has already paused the tab.
        If Not blnPaused Then Timer1.Enabled = True

        Me.Controls.Add(ToolStrip1)
        ToolStrip1.Dock = DockStyle.Top

        ServiceGrid.AutoGenerateColumns = True

        Me.TabText = "SQL Service Monitor"
        Me.Tag = tag

    End Sub

#End Region

#Region "Functions"

    ''' <summary>
    ''' Uses the same load-and-check path as the timer, but is triggered by hand and works even
    ''' while the tab is paused.
    ''' </summary>
    Private Sub tbRefresh_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles tbRefresh.Click

        ServiceGrid.DataSource = MyServiceChecker.LoadServices
        If MyServiceChecker.HasError And MyServiceChecker.ErrorString <> "" Then
            Timer1.Enabled = False
            MessageBox.Show(MyServiceChecker.ErrorString)
            AllStop(MyServiceChecker.ErrorString)
            Exit Sub
        End If
    End Sub

    ''' <summary>
    ''' Toggles between two states. Running goes to paused, and the icon then offers "Start". Paused
    ''' goes back to running, and the message reads "Please Wait..." until the next tick reloads the
    ''' grid.
    ''' </summary>
    Private Sub tbPause_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles tbPause.Click
        If Timer1.Enabled Then
            Timer1.Enabled = False
            blnPaused = Not (Timer1.Enabled)
            Me.tbPause.Image = Image.FromFile(Common.sAppPath & "/images/servicerunning.ico")
            Me.tbPause.ToolTipText = "Start"

            Me.TabText = Me.TabText
            Me.Text = Me.TabText
            Me.tbMessage.Text = "Paused"
        Else
            If Timer1.Enabled = False Then
                ' Removes only the word, so "SQL Service Monitor Stopped" becomes "SQL Service
                ' Monitor " with its trailing space kept.
                Me.TabText = System.Text.RegularExpressions.Regex.Replace(Me.TabText, "Stopped", "")
                Timer1.Enabled = True
                blnPaused = Not (Timer1.Enabled)
                Timer1.Start()
                Me.tbPause.Image = Image.FromFile(Common.sAppPath & "/images/servicepaused.ico")
                Me.tbPause.ToolTipText = "Pause"
                Me.Text = Me.TabText
                Me.tbMessage.Text = "Please Wait..."

            Else

                Exit Sub
            End If
        End If
        Exit Sub
    End Sub

    ''' <summary>
    ''' Turning the timer off and on again restarts its countdown, so the new interval counts from
    ''' the moment of the change. For example, 90 gives 90000 ms. A paused tab stays paused.
    ''' </summary>
    Private Sub ToolStripNum1_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ToolStripNum1.ValueChanged
        Timer1.Enabled = False
        Timer1.Interval = ToolStripNum1.Value * 1000
        If Not blnPaused Then Timer1.Enabled = True
        Exit Sub
    End Sub

    Private Sub tbColorize_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles tbColorize.CheckedChanged

        ' Both Checked and Indeterminate turn colouring on. Reloading the data source makes the
        ' grid format its cells again with the new setting.
        blnColorize = tbColorize.CheckState <> CheckState.Unchecked
        ServiceGrid.DataSource = MyServiceChecker.LoadServices
        If MyServiceChecker.HasError And Not String.IsNullOrEmpty(MyServiceChecker.ErrorString) Then
            Timer1.Enabled = False
            MessageBox.Show(MyServiceChecker.ErrorString)
            ' Unlike the refresh and timer paths, this passes a fixed message to AllStop rather
            ' than the checker's text.
            AllStop("Colorizer Error")
            Exit Sub
        End If


    End Sub

    Private Sub Timer1_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Timer1.Tick

        ServiceGrid.DataSource = MyServiceChecker.LoadServices
        If MyServiceChecker.HasError And Not String.IsNullOrEmpty(MyServiceChecker.ErrorString) Then
            ' Stopped before the box, so no further tick opens another box while it is up.
            Timer1.Enabled = False
            MessageBox.Show(MyServiceChecker.ErrorString)
            AllStop(MyServiceChecker.ErrorString)
        End If

        ' Lets pending window messages, such as repaints from the new binding, run before the
        ' second error check.
        System.Windows.Forms.Application.DoEvents()
        ' Catches an error that came with no text, which the first check skips. In that case the
        ' tab pauses without a message box.
        If MyServiceChecker.HasError Then
            AllStop("SQL Service Checker HasError = True")
            Exit Sub
        End If
    End Sub

    ''' <summary>
    ''' Returns at once when colouring is off. Otherwise it acts only on the Status column, and only
    ''' once data is bound and rows exist.
    ''' </summary>
    Private Sub ServiceGrid_CellFormatting(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellFormattingEventArgs) Handles ServiceGrid.CellFormatting

        If blnColorize = False Then
            Exit Sub
        End If
        Dim statusText As String = ""

        If ServiceGrid.Columns(e.ColumnIndex).Name.Equals("Status") Then
            If ServiceGrid.DataSource IsNot Nothing Then
                If ServiceGrid.ColumnCount > 1 Then
                    If ServiceGrid.RowCount > 0 Then
                        ' Reads the state from cell index 2 of the row rather than from e.Value,
                        ' so it relies on Status being the third column. TryCast gives Nothing for
                        ' a value that is not a String, and then no colour matches.
                        statusText = TryCast(ServiceGrid.Rows(e.RowIndex).Cells(2).Value, String)
                        ' Each comparison ignores case, so "running" and "Running" both get
                        ' DarkSeaGreen. Text that matches no listed state keeps the default style.
                        If [String].Compare(statusText, "stopped", StringComparison.OrdinalIgnoreCase) = 0 Then
                            e.CellStyle.BackColor = Color.Red
                            e.CellStyle.ForeColor = Color.White
                        End If
                        If [String].Compare(statusText, "StopPending", StringComparison.OrdinalIgnoreCase) = 0 Then
                            e.CellStyle.BackColor = Color.Orange
                        End If
                        If [String].Compare(statusText, "Paused", StringComparison.OrdinalIgnoreCase) = 0 Then
                            e.CellStyle.BackColor = Color.Yellow
                        End If
                        If [String].Compare(statusText, "PausePending", StringComparison.OrdinalIgnoreCase) = 0 Then
                            e.CellStyle.BackColor = Color.Goldenrod
                        End If
                        If [String].Compare(statusText, "StartPending", StringComparison.OrdinalIgnoreCase) = 0 Then
                            e.CellStyle.BackColor = Color.LightGreen
                        End If
                        If [String].Compare(statusText, "ContinuePending", StringComparison.OrdinalIgnoreCase) = 0 Then
                            e.CellStyle.BackColor = Color.LightPink
                        End If
                        If [String].Compare(statusText, "Running", StringComparison.OrdinalIgnoreCase) = 0 Then
                            e.CellStyle.BackColor = Color.DarkSeaGreen
                        End If
                        Return
                    End If
                End If
            End If
        End If

    End Sub

    Private Sub ServiceTab_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Sizes columns to fit only the rows on screen, which keeps each reload cheap. Colouring
        ' starts switched on.
        ServiceGrid.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.DisplayedCells
        blnColorize = True
        Me.tbRefresh.ToolTipText = "Manual Refresh"
    End Sub

#End Region

#Region "Local Subs"

    ''' <summary>
    ''' Puts the tab into the same paused state as the pause button. The timer is switched off and
    ''' blnPaused is set before the icon is loaded, so a missing icon file still leaves the tab
    ''' paused.
    ''' </summary>
    Private Sub AllStop(ByVal msg As String)

        Try
            Timer1.Enabled = False
            blnPaused = Not (Timer1.Enabled)

            Me.tbPause.Image = Image.FromFile(Common.sAppPath & "/images/servicerunning.ico")
            Me.tbPause.ToolTipText = "Start"
            tbPause.Invalidate()
            Me.TabText = Me.TabText
            Me.tbMessage.Text = "Paused"

        Catch Exc As FieldAccessException
            ' Each caught exception goes to mxErrorHandler.ErrHandler together with this method's
            ' name.
            mxErrorHandler.ErrHandler(Exc, System.Reflection.MethodBase.GetCurrentMethod.Name)
        Catch Exc As System.IO.FileNotFoundException
            mxErrorHandler.ErrHandler(Exc, System.Reflection.MethodBase.GetCurrentMethod.Name)
        Catch Exc As NullReferenceException
            mxErrorHandler.ErrHandler(Exc, System.Reflection.MethodBase.GetCurrentMethod.Name)
        End Try

    End Sub
#End Region
  
    ''' <summary>
    ''' Opens the help page from the includes folder under the application directory. A form shown
    ''' with ShowDialog is not disposed when it closes, so it is disposed explicitly afterwards.
    ''' </summary>
    Private Sub tbInfo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tbInfo.Click
        Dim frmInfoBox As New frmInfo(My.Application.Info.DirectoryPath & "\includes\SQLServicesMonitorInfo.html")
        frmInfoBox.ShowDialog()
        frmInfoBox.Dispose()

    End Sub
End Class
