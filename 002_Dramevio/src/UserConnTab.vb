' Displays a server's active connections in a grid that refreshes on a timer, and builds a
' resource report for one connection on demand. Each tmrScan tick stops the timer and starts
' mBkWorkerEx, whose DoWork calls KickOff to begin an asynchronous reader. HandleCallback ends the
' read on a pool thread and invokes FillGrid on the UI thread, which loads SuperTable behind
' GridBindingSource. RunWorkerCompleted restarts the timer unless blnPaused is set, and
' isExecuting keeps two reads from overlapping. Column widths and order travel as one
' comma-separated string between colOrder.dat, sColDisplayValues and the grid, while the filter,
' sort and export handlers all work on the bound table.
Imports System.Windows.Forms.SystemInformation
Imports System.ComponentModel
Imports System.Data.SqlClient
Imports System.Globalization
Imports System.IO
Imports System.Reflection
Imports System.Text.RegularExpressions
Imports Dramevio.ISpySQL
Imports System.Threading
Public Class UserConnTab

    Dim mRefreshValue As Integer
    ''' <summary>
    ''' Tab caption captured at the end of the constructor and passed with each code lookup in
    ''' FindTheDamnSQLCode.
    ''' </summary>
    Dim tabTextTitle As String

    ''' <summary>
    ''' Header panel that fills the tab; the constructor moves the grid into its panel and docks the
    ''' tool strip above it.
    ''' </summary>
    Friend WithEvents KryptonHeaderGroup1 As ComponentFactory.Krypton.Toolkit.KryptonHeaderGroup = New ComponentFactory.Krypton.Toolkit.KryptonHeaderGroup()

#Region "Class Variables"

    ''' <summary>
    ''' Last SQL text built by FindTheDamnSQLCode, overwritten on every lookup.
    ''' </summary>
    Dim sUserConnScript As String
    ''' <summary>
    ''' Appended to the application directory, so the layout file sits beside the executable and
    ''' every tab of this kind reads and writes the same file.
    ''' </summary>
    Const ColOrderDatPath As String = "\colOrder.dat"
    ''' <summary>
    ''' Fixed en-US culture used by ParseDecimalInvariant, so a period is the decimal separator
    ''' whatever the user's locale.
    ''' </summary>
    Dim ci As System.Globalization.CultureInfo = New CultureInfo("en-US")
    ''' <summary>
    ''' Layout string of entries like Name=X~Width=N!Index=N joined by commas; read from the file at
    ''' load, applied by SetColInfo and rebuilt by SaveColumnInfo.
    ''' </summary>
    Dim sColDisplayValues As String
    ''' <summary>
    ''' Connection string after Common.FixAppConnectionName; used by scans, code lookups and the
    ''' kill menu.
    ''' </summary>
    Dim sConnectionString As String
    ''' <summary>
    ''' Comparison chosen in cboExpressions, such as "&gt;=" or "Not Like"; FilterSource compares it
    ''' in lower case.
    ''' </summary>
    Dim strExpress As String
    ''' <summary>
    ''' True while paused; checked before the timer is restarted or re-enabled.
    ''' </summary>
    Dim blnPaused As Boolean
    ''' <summary>
    ''' Full result of the last scan. FillGrid replaces it each time and tbSaveAs exports it, so an
    ''' export holds every row, not only those passing the filter.
    ''' </summary>
    Dim SuperTable As DataTable = New DataTable()

    ''' <summary>
    ''' Grid row count taken at the start of a tick, before the new scan lands, and shown in the
    ''' window text.
    ''' </summary>
    Dim iDisplayedRowCount As String = "0"

    Dim connection As SqlConnection

    ''' <summary>
    ''' One-shot flag: True until SetColInfo has applied the saved layout once, so column changes
    ''' the user makes after the first load are not overwritten by later ticks.
    ''' </summary>
    Dim blnCol As Boolean = True

    ''' <summary>
    ''' Set by kDataGridView_MouseDown when a press lands on a column header.
    ''' </summary>
    Private IsColumnHeader As Boolean
    ''' <summary>
    ''' Column chosen for filtering; it goes straight into the filter expression, so it must name a
    ''' column of the loaded table.
    ''' </summary>
    Private colHeaderName As String
    Private sServer As String
    Private tempCaption As String
    ''' <summary>
    ''' Kept with a leading space; the header click handler trims it before comparing and toggles
    ''' between asc and desc.
    ''' </summary>
    Private Cdirection As String = " asc"

    ''' <summary>
    ''' Sits between SuperTable and the grid so that sort and filter are held here across each
    ''' reload.
    ''' </summary>
    Private WithEvents GridBindingSource As BindingSource = New BindingSource()

#End Region

#Region " Private Functions "

    ''' <summary>
    ''' Returns the saved layout, or an empty string when the file is absent or cannot be read.
    ''' Access and IO errors are logged rather than thrown, so a bad file only means the grid keeps
    ''' its default layout.
    ''' </summary>
    Private Function ReadColOrder() As String

        Try
            If IO.File.Exists(My.Application.Info.DirectoryPath & UserConnTab.ColOrderDatPath) Then
                Return My.Computer.FileSystem.ReadAllText(My.Application.Info.DirectoryPath & UserConnTab.ColOrderDatPath)
            Else
                Return ""
            End If
        Catch ex As UnauthorizedAccessException
            ErrHandler(ex, System.Reflection.MethodBase.GetCurrentMethod.Name)
            Return ""
        Catch ex1 As IO.IOException
            ErrHandler(ex1, System.Reflection.MethodBase.GetCurrentMethod.Name)
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Applies one saved width and display position to the named column. A name no longer in the
    ''' grid makes Columns.Item return Nothing, and the resulting NullReferenceException is logged
    ''' without affecting the other columns.
    ''' </summary>
    Private Sub SetCols(ByVal ColName As String, ByVal ColWidth As Integer, ByVal ColPos As Integer)

        Try
            If Not GridBindingSource Is Nothing Or Not kDataGridView.DataSource Is Nothing Then

                If String.IsNullOrEmpty(ColName) Then
                    Exit Sub
                End If

                ' Example: a saved width of 0 is widened to 30 pixels so the column stays visible;
                ' a negative position skips the column entirely.
                If ColWidth <= 0 Then ColWidth = 30

                If ColPos < 0 Then
                    Exit Sub
                End If

                With kDataGridView
                    .Columns.Item(ColName).Width = ColWidth
                    .Columns.Item(ColName).DisplayIndex = ColPos

                End With
            End If
        Catch ex As NullReferenceException
            ErrHandler(ex, System.Reflection.MethodBase.GetCurrentMethod.Name)
        End Try
    End Sub

    ''' <summary>
    ''' Parses sColDisplayValues and hands each column's name, width and position to SetCols, once
    ''' per tab.
    ''' </summary>
    Private Sub SetColInfo()

        Try
            If Not sColDisplayValues Is Nothing And sColDisplayValues.Length > 0 Then
                If blnCol Then
                    Dim columns As String()
                    Dim strColName As String = String.Empty
                    Dim strWidth As String = String.Empty
                    Dim strPos As String = String.Empty
                    Dim i As Int32 = 0
                    Dim j As Int32 = 0
                    Dim k As Int32 = 0

                    ' Cleared before parsing, so a layout that fails to parse is not retried on
                    ' every tick.
                    blnCol = False
                    columns = sColDisplayValues.Split(CChar(","))

                    For Each colEntry As String In columns
                        ' Worked example for "Name=SPID~Width=60!Index=0": "~" is at 9, so the
                        ' name part is "Name=SPID", giving SPID; "!" is at 18, so characters 9 to
                        ' 17 are "~Width=60", giving 60; the last "=" is at 24, so the rest is
                        ' "0".
                        i = colEntry.IndexOf("~", System.StringComparison.OrdinalIgnoreCase)
                        strColName = Regex.Replace(colEntry.Substring(0, i), "Name=", "")
                        j = colEntry.IndexOf("!", System.StringComparison.OrdinalIgnoreCase)
                        strWidth = Regex.Replace(colEntry.Substring(i, j - i), "~Width=", "")
                        k = colEntry.LastIndexOf("=", System.StringComparison.OrdinalIgnoreCase)
                        strPos = Regex.Replace(colEntry.Substring(k + 1, colEntry.Length - (k + 1)), "!", "")
                        ' An empty name stops the loop, leaving any later entries unapplied.
                        If String.IsNullOrEmpty(strColName) Then

                            Exit For
                        End If
                        ' CInt on a non-numeric width or position throws InvalidCastException,
                        ' caught below, which also abandons the remaining entries.
                        SetCols(strColName, CInt(strWidth), CInt(strPos))
                    Next
                    Array.Clear(columns, 0, 0)
                    columns = Nothing
                End If
            End If
        Catch ex3 As InvalidCastException
            ErrHandler(ex3, System.Reflection.MethodBase.GetCurrentMethod.Name)
        End Try
    End Sub

    ''' <summary>
    ''' Builds the layout string from the grid's current names, widths and display indexes and
    ''' writes it to colOrder.dat, replacing the file.
    ''' </summary>
    Private Sub SaveColumnInfo(ByVal dg As DataGridView)

        Try
            If Not (dg.DataSource Is Nothing) Then
                Dim sLayout As String = String.Empty
                For Each Col As DataGridViewColumn In dg.Columns
                    ' Each column adds e.g. "Name=CPU~Width=80!Index=3,"; the trailing comma is
                    ' cut after the loop.
                    sLayout = sLayout & "Name=" & Col.Name.ToString & "~Width=" & Col.Width.ToString & "!" & "Index=" & Col.DisplayIndex.ToString & ","
                Next
                ' A grid with no columns leaves sColDisplayValues as it was.
                If sLayout.Length > 0 Then
                    sLayout = sLayout.Substring(0, sLayout.Length - 1)
                    sColDisplayValues = sLayout
                End If
            End If
        Catch ex As InvalidOperationException
            ' The rebuild is skipped, but the Finally block below still writes whatever layout
            ' string is held.
            Exit Sub
        Catch ex2 As InvalidCastException
            ErrHandler(ex2, System.Reflection.MethodBase.GetCurrentMethod.Name)
        Catch ex1 As Exception
            ErrHandler(ex1, System.Reflection.MethodBase.GetCurrentMethod.Name)
        Finally
            If Not (sColDisplayValues Is Nothing) Then
                ' Runs even after an exception; if the grid had no data source, the string read at
                ' load is written back unchanged, keeping the previous layout.
                My.Computer.FileSystem.WriteAllText(My.Application.Info.DirectoryPath & UserConnTab.ColOrderDatPath, sColDisplayValues, False)
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Runs KickOff off the UI thread; its completion event is where the scan timer is restarted.
    ''' </summary>
    Private WithEvents mBkWorkerEx As ISpySQL.Threading.BackgroundWorkerEx = New ISpySQL.Threading.BackgroundWorkerEx() 'Provides a background thread
    ' Used to ensure we're only running the query once
    Private isExecuting As Boolean
    ''' <summary>
    ''' This will be the initial method called to prepare the background worker.
    ''' </summary>
    ''' <returns>True if the connection was made, False if failed.</returns>
    Private Function KickOff() As Boolean

        ' Ensure we don't already have a command running.
        If isExecuting Then Return False

        ' Notify the user a request is being made.
        Invoke(New DisplayStatusDelegate(AddressOf DisplayStatus), _
               "Requesting Data...")

        ' Declared outside Try so the general catch block can close a connection that opened
        ' before the failure.
        Dim cn As SqlConnection = Nothing
        Try
            If mBkWorkerEx.CancellationPending Then 'Stop immediately if cancelling
                Return False
            End If
            ' Create a new connection and command.
            cn = New SqlConnection(sConnectionString)
            ' The grid query runs on a connection owned by this call; the reader opened below
            ' takes it over.
            Dim cmd As New SqlCommand(sUserConnScriptMain, cn)

            ' Open the connection and execute the command.
            cn.Open()
            ' Set only once the connection is open; HandleCallback's Finally clears it when the
            ' read ends.
            isExecuting = True ' Note that we're executing.

            If mBkWorkerEx.CancellationPending Then 'Stop immediately if cancelling
                cn.Close()
                isExecuting = False
                Return False
            End If
            ' Create an asynchronous callback, which will re-check the
            ' progess from the main UI thread, then start the execution.
            Dim async As New AsyncCallback(AddressOf HandleCallback)
            ' With CloseConnection, closing the reader in FillGrid also closes cn. The command
            ' travels as the state object so HandleCallback can end it. This call returns at once,
            ' so KickOff, and with it RunWorkerCompleted, can finish before any rows arrive.
            cmd.BeginExecuteReader(async, cmd, CommandBehavior.CloseConnection)

            ' Don't close the connection; when control is returned to
            ' mBkWorkerEx_DoWork method, the connection will terminate...
            ' causing the SqlDataReader to throw a DataReader Is Closed
            ' exception.
        Catch ex As SqlException
            ' Stored in the shared GlobalSqlException so SetSQLMessage can format it for the
            ' status line.
            GlobalSqlException = ex
            SetSQLMessage()
            Return False
        Catch exCode As Exception
            ' Some other exception occurred; display it.
            Invoke(New DisplayStatusDelegate(AddressOf DisplayStatus), exCode.Message)

            If Not (cn Is Nothing) Then ' Make sure we close any open connections.
                cn.Close()
            End If
            ' No read was started, so no callback will clear the flag.
            isExecuting = False

        End Try

    End Function

    ' Provides callback functionality that can occur on a different
    ' thread than the main UI thread.
    ''' <summary>
    ''' When the worker is complete, it calls back asynchronously with this method
    ''' (from another thread other than the UI) and then transfers control to the UI thread.
    ''' </summary>
    ''' <param name="result"></param>
    Private Sub HandleCallback(ByVal result As IAsyncResult)
        Try

            ' Declared here so the catch blocks can see reader; it stays Nothing if
            ' EndExecuteReader throws.
            Dim cmd As SqlCommand, reader As SqlDataReader

            Try
                ' Get the command and get its results.
                cmd = CType(result.AsyncState, SqlCommand)
                ' A query that failed on the server, for example by timing out, throws here and
                ' lands in the SqlException branch.
                reader = cmd.EndExecuteReader(result)

                ' Create a callback and call the main UI thread.
                ' We'll transfer the reader to the main UI where
                ' it will fill the grid.
                Dim mCallback As New FillGridDelegate(AddressOf FillGrid)
                ' Invoke blocks this pool thread until FillGrid has loaded and closed the reader
                ' on the UI thread.
                Invoke(mCallback, reader)
            Catch exSql As SqlException
                GlobalSqlException = exSql
                ' The IsDisposed check keeps a tab closed mid-query from throwing when Invoke
                ' targets a disposed control.
                If Not IsDisposed Then Invoke(New DisplayStatusDelegate(AddressOf DisplayStatus), "Error: " & GetSQLError(exSql))
            Catch ex As Exception
                ' The tab may have closed while the query ran: then the reader is closed here and
                ' there is no status line left to show the error in.
                If reader IsNot Nothing Then reader.Close()
                If Not IsDisposed Then Invoke(New DisplayStatusDelegate(AddressOf DisplayStatus), "Error: " & ex.Message)
            End Try
        Finally
            ' Cleared whatever the outcome, so the next tick can start a new query even after a
            ' failure.
            isExecuting = False ' Note that we're not executing any more.

        End Try

    End Sub

    ''' <summary>
    ''' Shadows hides a base member of the same name; used with Invoke so other threads can update
    ''' tbMessage.
    ''' </summary>
    Private Shadows Delegate Sub DisplayStatusDelegate(ByVal Text As String)
    ''' <summary>
    ''' Matches FillGrid so Invoke can carry the reader across to the UI thread.
    ''' </summary>
    Private Delegate Sub FillGridDelegate(ByVal reader As SqlDataReader)

    ''' <summary>
    ''' Runs on the UI thread through Invoke. Loads every row into a fresh SuperTable, rebinds,
    ''' reapplies the sort and stamps the time; the Finally block closes the reader, which also
    ''' closes its connection.
    ''' </summary>
    Private Sub FillGrid(ByVal reader As SqlDataReader)
        Try
            ' Load the reader.
            SuperTable = New DataTable()
            SuperTable.Load(reader)          ' Preferable method

            ' Update the grid with the data.
            GridBindingSource.DataSource = SuperTable
            ' Mono's grid makes no columns for a binding source that had no list when the grid was
            ' bound, so the grid is bound again once the first table has columns.
            If kDataGridView.ColumnCount = 0 Then kDataGridView.DataSource = Nothing : kDataGridView.DataSource = GridBindingSource
            ' Mono's BindingSource keeps the filter but not the sort on a new list, so the sort is set again.
            GridBindingSource.Sort = GridBindingSource.Sort
            ' Notify the user that the grid contains new data.
            DisplayStatus("Last Scan Complete")
            ' Local time of the last successful load; a failed load leaves the previous time
            ' showing.
            lblLastUpdated.Text = "Last Updated: " & Date.Now.ToLongTimeString()
        Catch exBadReader As Exception
            ' Most likely the result of a failed connection.
            DisplayStatus(String.Format("Ready (last attempt failed: {0})", _
                exBadReader.Message))
        Finally
            ' Make sure the reader is closed.
            If Not reader Is Nothing Then
                reader.Close()
            End If

        End Try

    End Sub

    ''' <summary>
    ''' Must run on the UI thread; callers on other threads reach it through DisplayStatusDelegate
    ''' and Invoke.
    ''' </summary>
    Private Sub DisplayStatus(ByVal Text As String)
        tbMessage.Text = Text
    End Sub

    ''' <summary>
    ''' Runs on the worker thread. KickOff's Boolean is stored as an Integer, so e.Result is not
    ''' Nothing whenever this returns normally.
    ''' </summary>
    Private Sub mBkWorkerEx_DoWork(ByVal sender As Object, _
        ByVal e As DoWorkEventArgs) Handles mBkWorkerEx.DoWork

        ' Simply call the initializer function.  Recall, it will
        ' dispatch back to the main thread before returning the result.
        e.Result = CInt(KickOff())

    End Sub

    ''' <summary>
    ''' Runs once KickOff has returned, which can be before the asynchronous read ends, so its
    ''' status text may then be replaced by FillGrid's "Last Scan Complete".
    ''' </summary>
    Private Sub mBkWorkerEx_RunWorkerCompleted(ByVal sender As Object, _
        ByVal e As RunWorkerCompletedEventArgs) Handles mBkWorkerEx.RunWorkerCompleted

        Try
            ' Check for specific events, like cancelling, and an
            ' exception which may occur if the user closes a form
            ' while running an operation.

            Try
                If e.Cancelled Then
                    ' The user cancelled; we'll do nothing.
                    Invoke(New DisplayStatusDelegate(AddressOf DisplayStatus), "Operation Stopped")
                Else
                    If Not e.Error Is Nothing Then
                        ' Some error condition occurred; notifiy the user.
                        Dim msg As String = String.Format _
                            ("An error occurred: {0}", e.Error.ToString)
                        ErrHandler(e.Error, System.Reflection.MethodBase.GetCurrentMethod.Name)
                    Else
                        If e.Result Is Nothing Then
                            WriteToErrorLog(e.Error.ToString & vbCrLf & System.Reflection.MethodBase.GetCurrentMethod.Name & vbCrLf & "User Connections")
                            Return
                        End If
                        ' The command ran; everything succeeded.
                        If Not e.Result Is Nothing Then
                            Invoke(New DisplayStatusDelegate(AddressOf DisplayStatus), "Background Operation Complete")
                        End If

                    End If

                End If
            Catch ex As System.InvalidCastException
                ErrHandler(ex, System.Reflection.MethodBase.GetCurrentMethod.Name)
            Catch ex8 As System.Reflection.TargetInvocationException
                ErrHandler(ex8, System.Reflection.MethodBase.GetCurrentMethod.Name)
            Catch ex9 As ThreadAbortException
                ' ResetAbort stops the ThreadAbortException from being raised again at the end of
                ' this catch block.
                System.Threading.Thread.ResetAbort()
            Catch ex9 As Exception
                ErrHandler(ex9, System.Reflection.MethodBase.GetCurrentMethod.Name)
            End Try
        Finally
            ' Called after every completion, successful or not.
            ForceGarbageCollection()
            ' The tick handler stops the timer before starting the worker, and this is where it
            ' starts again, so a slow query never overlaps the next scan. It restarts whatever the
            ' outcome, including errors and cancellation, unless the monitor is paused.
            If blnPaused = False Then tmrScan.Start()
        End Try
    End Sub

    ''' <summary>
    ''' Fills the filter drop-downs. Column texts become colHeaderName and go straight into the
    ''' filter expression, so each must match a column name the grid query returns.
    ''' </summary>
    Private Sub LoadColumnCombo()
        Try
            cboColumns.DropDownItems.Clear()
            cboColumns.DropDownItems.Add("SPID")
            cboColumns.DropDownItems.Add("Blocker")
            cboColumns.DropDownItems.Add("Command")
            cboColumns.DropDownItems.Add("Login")
            cboColumns.DropDownItems.Add("DB")
            cboColumns.DropDownItems.Add("Program")
            cboColumns.DropDownItems.Add("Host")
            cboColumns.DropDownItems.Add("IO")
            cboColumns.DropDownItems.Add("CPU")
            cboColumns.DropDownItems.Add("Pages")
            cboColumns.DropDownItems.Add("Memory")
            cboColumns.DropDownItems.Add("Locks")
            cboColumns.DropDownItems.Add("Minutes")
            cboColumns.DropDownItems.Add("WorkStationProcessID")

            ' Operator texts are matched in lower case by FilterSource, which decides per operator
            ' whether the value is quoted.
            cboExpressions.DropDownItems.Clear()
            cboExpressions.DropDownItems.Add("=")
            cboExpressions.DropDownItems.Add(">")
            cboExpressions.DropDownItems.Add(">=")
            cboExpressions.DropDownItems.Add("<")
            cboExpressions.DropDownItems.Add("<=")
            cboExpressions.DropDownItems.Add("<>")
            cboExpressions.DropDownItems.Add("Like")
            cboExpressions.DropDownItems.Add("Not Like")
        Catch ex As Exception
            ErrHandler(ex, System.Reflection.MethodBase.GetCurrentMethod.Name)
        End Try
    End Sub

    ''' <summary>
    ''' Adds the status strip to the tab's own controls and repaints.
    ''' </summary>
    Private Sub LoadStatusBar()
        Try
            Me.Controls.Add(Me.StatusStrip1)
            Me.Invalidate()
        Catch ex As Exception
            ErrHandler(ex, System.Reflection.MethodBase.GetCurrentMethod.Name)
        End Try
    End Sub

#Region "Code for treeview"
    ''' <summary>
    ''' Looks up the SQL text a session is running by filling a script with the SPID and running it
    ''' through ExecuteTheDamnQuery. It runs on the calling thread, which during a report is the UI
    ''' thread.
    ''' </summary>
    Private Function FindTheDamnSQLCode(ByVal spid As Integer) As String

        ' SPIDs of 50 or less get a fixed message and no query.
        If spid <= 50 Then
            Return "SPID less than 50"
        End If

        With Me

            Dim js As DataSet = New DataSet()
            js.Locale = CultureInfo.InvariantCulture

            Dim SQLCode As DataTable
            SQLCode = New DataTable
            SQLCode.Locale = CultureInfo.InvariantCulture

            Try

                Dim result As String = String.Empty

                ' A version of zero or less returns an empty string, so the report shows no code.
                If Common.MajorVersionSQL <= 0 Then
                    Return String.Empty
                ElseIf Common.MajorVersionSQL = 90 OrElse Common.MajorVersionSQL = 10 Then  'as in sql2005 or 2008
                    ' Every "?" in the script becomes the SPID, e.g. 57; which script file is read
                    ' depends on Common.MajorVersionSQL.
                    sUserConnScript = System.Text.RegularExpressions.Regex.Replace(Common.ReadSQLScript("GetSQL2005Code.sql", "srv"), _
                                                                      "\?", spid.ToString(CultureInfo.InvariantCulture))

                Else
                    sUserConnScript = System.Text.RegularExpressions.Regex.Replace(Common.ReadSQLScript("GetSQL2000Code.sql", "srv"), _
                                                                      "\?", spid.ToString(CultureInfo.InvariantCulture))
                End If

                js = ExecuteTheDamnQuery("sqlcode", sUserConnScript, sConnectionString, js, Me.tabTextTitle, Me.Guid.ToString)

                ' Only the first table of the returned DataSet is read.
                SQLCode = GetTableFromDataSetByNumber(js, 0)

                If SQLCode Is Nothing Then Return "No Code Found"

                If SQLCode.Rows.Count > 0 Then
                    ' Each row overwrites result, so the report shows the first column of the last
                    ' row.
                    For Each Row As DataRow In SQLCode.Rows
                        result = Row(0, DataRowVersion.Current).ToString()
                    Next
                Else
                    result = "No Code Found"
                End If

                ' Carriage returns are stripped from the code text before it is HTML-encoded into
                ' the report.
                result = System.Text.RegularExpressions.Regex.Replace(result, "\r", "")
                result = System.Text.RegularExpressions.Regex.Replace(result, Environment.NewLine, "")
                Return result

            Catch ex1 As OutOfMemoryException
            Catch ex As InvalidOperationException
                ErrHandler(ex, System.Reflection.MethodBase.GetCurrentMethod.Name)
            Catch exSql As SqlException
                GlobalSqlException = exSql
                SetSQLMessage()
            Catch ex6 As Exception
                ErrHandler(ex6, System.Reflection.MethodBase.GetCurrentMethod.Name)

            Finally

                ' Runs on every path, including the early returns inside Try, so the DataSet and
                ' table are disposed even when the lookup finds nothing.
                If Not (js) Is Nothing Then
                    js.Dispose()
                    js = Nothing
                End If

                If Not SQLCode Is Nothing Then
                    SQLCode.Dispose()
                    SQLCode = Nothing
                End If

                Common.ForceGarbageCollection()

            End Try

        End With
    End Function

    ''' <summary>
    ''' Parses with en-US rules through ci, so "1,234.5" gives 1234.5, and Nothing gives 0. A failed
    ''' parse is logged and the function falls through to its default of zero.
    ''' </summary>
    Private Function ParseDecimalInvariant(ByVal value As String) As Decimal
        Try
            If value Is Nothing Then
                Return 0.0
            End If
            Return Decimal.Parse(value, NumberStyles.Number, ci)
        Catch ex As Exception
            ErrHandler(ex, System.Reflection.MethodBase.GetCurrentMethod.Name)
        End Try
    End Function

    ''' <summary>
    ''' Builds the HTML report for the current grid row. spid only gates the empty case and feeds
    ''' the header and the code lookup; every other figure is read from the selected row by column
    ''' name.
    ''' </summary>
    Private Function ConsumerStats(ByVal spid As String) As String
        Try
            If spid Is Nothing OrElse spid.Length = 0 Then
                Return String.Empty
            End If
            ' Mono matches column names case-sensitively, so they are spelt as UserConnGrid.sql returns them.
            Dim Host As String = kDataGridView.Item("Host", kDataGridView.CurrentRow.Index).Value.ToString()
            Dim db As String = kDataGridView.Item("DB", kDataGridView.CurrentRow.Index).Value.ToString()
            Dim Program As String = kDataGridView.Item("Program", kDataGridView.CurrentRow.Index).Value.ToString()
            Dim MinsConnected As String = kDataGridView.Item("Minutes", kDataGridView.CurrentRow.Index).Value.ToString()
            Dim sLogin As String = kDataGridView.Item("Login", kDataGridView.CurrentRow.Index).Value.ToString()
            Dim cpu As String = kDataGridView.Item("CPU", kDataGridView.CurrentRow.Index).Value.ToString()
            Dim memory As String = kDataGridView.Item("Memory", kDataGridView.CurrentRow.Index).Value.ToString()
            Dim io As String = kDataGridView.Item("IO", kDataGridView.CurrentRow.Index).Value.ToString()
            Dim pagecache As String = kDataGridView.Item("Pages", kDataGridView.CurrentRow.Index).Value.ToString()

            ' Zero written with a comma separator is normalised first: memory keeps two decimals,
            ' the other three become a plain 0.
            If cpu = "0,00" Then cpu = "0"
            If String.Compare(memory, "0,00", StringComparison.OrdinalIgnoreCase) = 0 Then memory = "0.00"
            If io = "0,00" Then io = "0"
            If pagecache = "0,00" Then pagecache = "0"

            Dim strRUC As String = String.Empty
            Dim sRuc_Rating_Value As String = String.Empty

            ' Anything non-numeric, including an empty cell, becomes "0.0" so the parses below do
            ' not throw.
            If Not Common.IsNumeric(cpu) OrElse cpu = String.Empty Then cpu = "0.0"
            If Not Common.IsNumeric(memory) OrElse memory = String.Empty Then memory = "0.0"
            If Not Common.IsNumeric(io) OrElse io = String.Empty Then io = "0.0"
            If Not Common.IsNumeric(pagecache) OrElse pagecache = String.Empty Then pagecache = "0.0"

            ' Empty text fields are shown as UnKnown in the report.
            If Host.Length = 0 Or Host Is Nothing Then
                Host = "UnKnown"
            End If

            If db.Length = 0 Or db Is Nothing Then
                db = "UnKnown"
            End If

            If Program.Length = 0 Or Program Is Nothing Then
                Program = "UnKnown"
            End If

            If sLogin.Length = 0 Or sLogin Is Nothing Then
                sLogin = "UnKnown"
            End If

            ' An empty Minutes value becomes 0, which GenerateConsumedResources later lifts to 1.
            If MinsConnected.Length = 0 Or MinsConnected Is Nothing Then
                MinsConnected = "0"
            End If

            Dim cpuimp As Decimal = Nothing
            ' Parse failures here are logged and leave the value at zero; the second parse further
            ' down replaces these results.
            Try
                cpuimp = ParseDecimalInvariant(cpu)
            Catch ex2 As System.FormatException
                cpuimp = Nothing
                ErrHandler(ex2, System.Reflection.MethodBase.GetCurrentMethod.Name)
            Catch ex As System.ArgumentException
                cpuimp = Nothing
                ErrHandler(ex, System.Reflection.MethodBase.GetCurrentMethod.Name)
            End Try

            Dim memoryimp As Decimal = Nothing
            Try
                memoryimp = ParseDecimalInvariant(memory)
            Catch ex2 As System.FormatException
                memoryimp = Nothing
                ErrHandler(ex2, System.Reflection.MethodBase.GetCurrentMethod.Name)
            Catch ex As System.ArgumentException
                memoryimp = Nothing
                ErrHandler(ex, System.Reflection.MethodBase.GetCurrentMethod.Name)
            End Try

            Dim ioimp As Decimal = Nothing
            Try
                ioimp = ParseDecimalInvariant(io)
            Catch ex2 As System.FormatException
                ioimp = Nothing
                ErrHandler(ex2, System.Reflection.MethodBase.GetCurrentMethod.Name)
            Catch ex As System.ArgumentException
                ioimp = Nothing
                ErrHandler(ex, System.Reflection.MethodBase.GetCurrentMethod.Name)
            End Try

            Dim cachesizeimp As Decimal = Nothing
            Try
                cachesizeimp = ParseDecimalInvariant(pagecache)
            Catch ex2 As System.FormatException
                cachesizeimp = Nothing
                ErrHandler(ex2, System.Reflection.MethodBase.GetCurrentMethod.Name)
            Catch ex As System.ArgumentException
                cachesizeimp = Nothing
                ErrHandler(ex, System.Reflection.MethodBase.GetCurrentMethod.Name)
            End Try

            ' A new NumberFormatInfo is culture-independent, so its decimal separator is already a
            ' period.
            Dim regionalSettings As Globalization.NumberFormatInfo = New Globalization.NumberFormatInfo

            ' When the user's culture uses a comma, the UI thread's culture is switched to en-US,
            ' and the switch stays in force after this method returns.
            If System.Globalization.NumberFormatInfo.CurrentInfo.NumberDecimalSeparator.Equals(",") Then
                System.Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-US", True)
                regionalSettings.NumberDecimalSeparator = "."
            End If

            ' These parses set the figures used from here on.
            cpuimp = Decimal.Parse(cpu, regionalSettings)
            memoryimp = Decimal.Parse(memory, regionalSettings)
            ioimp = Decimal.Parse(io, regionalSettings)
            cachesizeimp = Decimal.Parse(pagecache, regionalSettings)

            ' Negative CPU, memory and page figures are clamped to zero.
            If cpuimp < Decimal.Zero Then cpuimp = Decimal.Zero
            If memoryimp < Decimal.Zero Then memoryimp = Decimal.Zero

            If ioimp = Decimal.Zero Then ioimp = Decimal.Zero

            If cachesizeimp < Decimal.Zero Then cachesizeimp = Decimal.Zero

            ' CInt rounds a fractional Minutes value, e.g. "12.6" becomes 13, before it picks the
            ' rating band.
            sRuc_Rating_Value = Me.GenerateConsumedResources(CInt(MinsConnected), cpuimp, memoryimp, ioimp, cachesizeimp)

            ' A blank or non-numeric rating, as returned after an arithmetic error, is shown as
            ' 0.0.
            If sRuc_Rating_Value Is Nothing OrElse sRuc_Rating_Value.Length = 0 OrElse Not Common.IsNumeric(sRuc_Rating_Value) Then
                sRuc_Rating_Value = "0.0"
            End If

            ' Report header, stamped with the local date and time it was built.
            Dim strHTMLStart As String = "<!DOCTYPE HTML PUBLIC -//W3C//DTD HTML 4.01 Transitional//EN > "
            strHTMLStart &= "<html>"
            strHTMLStart &= "<head>"
            strHTMLStart &= "<title>Resource Usage Cost</title>"
            strHTMLStart &= "<meta http-equiv=Content-Type content=text/html> "
            strHTMLStart &= "</head>"
            strHTMLStart &= "<body>"
            strHTMLStart &= "<p><font face=Arial, Helvetica, sans-serif><strong><font size=3>Resource Usage Cost</font></strong><br>"
            strHTMLStart &= "<font size=2>Report generated on: " & Date.Now.ToLongDateString & " " & Date.Now.ToLongTimeString & "<br>"
            strHTMLStart &= "</font></font></p>"

            Dim StrHTMLEnd As String = String.Empty

            ' Checked again because Minutes can still hold non-numeric text; the earlier step only
            ' filled in empty values.
            If MinsConnected Is Nothing OrElse Not Common.IsNumeric(MinsConnected) Then
                MinsConnected = "0.00"
            End If

            Dim Rating_DBL As Double = Common.ParseDoubleInvariant(sRuc_Rating_Value)
            Dim spid_INT As Integer = CInt(spid)
            ' Minutes multiplied by 60, e.g. 12 gives 720, is the value Duration formats for Time
            ' Connected.
            Dim MinConn_DBL As Double = Common.ParseDoubleInvariant(MinsConnected) * (60.0)

            ' Text fields from the row and the server name are HTML-encoded, while numeric figures
            ' and the rating go in as formatted. Building this string calls FindTheDamnSQLCode, so
            ' a database query runs while the report is created.
            StrHTMLEnd = "SQL SPY measures multiple resources that are consumed by a particular connection." & _
                        "<br> Based on an algorithm that evaluates those resources, SQL SPY rates the level of usage for a connection. " & _
                        "<br> See the 'Resource Usage Cost'(RUC) rating at the end of this report. <br>" & _
                        "<b><i>RUC ratings do not apply to SQL Agent connections. </i></b><br><br>" & _
                        " <b><font color='#0000A0'>Connection Info:</font></b><br><br>" & _
                        "<b><font color='#0000A0'>SQL Server:" & System.Net.WebUtility.HtmlEncode(sServer) & "</font></b><br>" & _
                        "SPID:" & System.Net.WebUtility.HtmlEncode(spid) & "<br>" & _
                        "Login:" & System.Net.WebUtility.HtmlEncode(sLogin) & "<br>" & _
                        "Program:" & System.Net.WebUtility.HtmlEncode(Program) & "<br>" & _
                        "Host:" & System.Net.WebUtility.HtmlEncode(Host) & "<br>" & _
                        "Database:" & System.Net.WebUtility.HtmlEncode(db) & "<br>" & _
                        "-----------------<br><b><font color='#0000A0'>Connection Stats:</font></b><br>" & _
                        "CPU Usage: " & cpuimp.ToString() & "<br>" & _
                        "I/O Usage: " & ioimp.ToString() & "<br>" & _
                        "Memory Usage in mb: " & memoryimp.ToString() & "<br>" & _
                        "Pages used in Cache: " & cachesizeimp.ToString() & "<br>" & _
                        "Time Connected: " & Duration(MinConn_DBL, 2).ToString() & "<br>" & _
                        "-----------------<br>" & _
                        "<b><font color='#0000A0'>SQL Code:</font></b><br>" & _
                        System.Net.WebUtility.HtmlEncode(Me.FindTheDamnSQLCode(spid_INT)) & "<br>" & _
                        "-----------------<br><br>" & _
                        "<b><font color='#0000A0'>RUC Score:</font></b><br>Resource Usage Cost: " & sRuc_Rating_Value & " " & Common.RUC_Scale(Rating_DBL) & _
                        "<br><br>* RUC Rating Scale:<br>0.00 to 847.99 is low<br>848.00 to 1254.99 is moderate" & _
                        "<br>1255.00 to 2541.00 is high<br>2541.01 and greater is heavy</body></html>"


            Dim strHTML As String = String.Empty

            If strHTMLStart Is Nothing OrElse strHTMLStart.Length = 0 OrElse StrHTMLEnd Is Nothing OrElse StrHTMLEnd.Length = 0 Then
                StrHTMLEnd = "Error 155"
                strHTML = strHTMLStart & StrHTMLEnd
            Else
                strHTML = strHTMLStart & StrHTMLEnd
            End If

            ' After any caught exception the function returns Nothing instead of HTML.
            Return strHTML
        Catch ex As OutOfMemoryException
        Catch ex1 As FormatException
            ErrHandler(ex1, System.Reflection.MethodBase.GetCurrentMethod.Name)
        Catch ex2 As FieldAccessException
            ErrHandler(ex2, System.Reflection.MethodBase.GetCurrentMethod.Name)
        Catch ex2 As System.IO.FileNotFoundException
            ErrHandler(ex2, System.Reflection.MethodBase.GetCurrentMethod.Name)
        Catch ex2 As NullReferenceException
            ErrHandler(ex2, System.Reflection.MethodBase.GetCurrentMethod.Name)
        Catch ex2 As InvalidCastException
            ErrHandler(ex2, System.Reflection.MethodBase.GetCurrentMethod.Name)
        End Try
    End Function

    ''' <summary>
    ''' Turns a connection's totals into a Resource Usage Cost string: the five figures are summed,
    ''' divided by 1000, multiplied by 1.064, then by a factor chosen from minutes connected. The
    ''' result uses invariant formatting.
    ''' </summary>
    Private Function GenerateConsumedResources(ByVal mMin As Integer, _
                                               ByVal CPU As Decimal, _
                                               ByVal Mem As Decimal, _
                                               ByVal IO As Decimal, _
                                               ByVal PC As Decimal) As String
        Try
            Dim sum As Decimal = Nothing
            Dim CostPerMS As Decimal = 0.0
            Dim MsPerMin As Decimal = 0.0
            Dim OverallResource As Decimal = 0.0
            ' Scale 3 places the decimal point three digits from the right, so this is 1.064.
            CostPerMS = New Decimal(1064, 0, 0, False, 3)
            MsPerMin = 1000.0
            Dim ResourceConsumed As Decimal = 0.0

            ' Minutes are added as a plain number alongside the resource figures, before mMin is
            ' adjusted below.
            sum = CPU + IO + Mem + PC + mMin

            Dim NormalizedCost As Decimal = sum / MsPerMin

            Dim flexRUCRate = kDataGridView.Item("Minutes", kDataGridView.CurrentRow.Index).Value

            ' Zero or negative minutes count as one minute, which falls in the first band.
            If mMin <= 0 Then mMin = 1

            ' Band factors are 2.128 times 1, 2, 3 and 4. Example: mMin 3, CPU 100, IO 200, Mem
            ' 50, PC 650 give a sum of 1003, normalised 1.003, times 1.064 is 1.067192, times
            ' 2.128 is about 2.271.
            Select Case mMin
                Case 0
                    ResourceConsumed = NormalizedCost * CostPerMS
                Case 1 To 5
                    ' The product passes through Double for the multiply and is converted back to
                    ' Decimal on assignment.
                    ResourceConsumed = Convert.ToDouble(NormalizedCost * CostPerMS) * 2.128
                Case 6 To 10
                    ResourceConsumed = Convert.ToDouble(NormalizedCost * CostPerMS) * 4.256
                Case 11 To 20
                    ResourceConsumed = Convert.ToDouble(NormalizedCost * CostPerMS) * 6.384
                Case Is > 20
                    ResourceConsumed = Convert.ToDouble(NormalizedCost * CostPerMS) * 8.512
                Case Else
            End Select

            If ResourceConsumed = Decimal.Zero Then ResourceConsumed = Decimal.Zero

            ' Invariant formatting keeps a period as the decimal separator regardless of the
            ' user's culture.
            Return ResourceConsumed.ToString(CultureInfo.InvariantCulture)
        Catch ex As System.ArithmeticException
            ErrHandler(ex, System.Reflection.MethodBase.GetCurrentMethod.Name)
            ' Decimal overflow from very large totals ends here with an empty rating, which
            ' ConsumerStats shows as 0.0.
            Return String.Empty
        End Try
    End Function

#End Region
#End Region

#Region "Selection Code"
    ''' <summary>
    ''' Returns the first cell's value of every selected row and copies the same values into the
    ''' shared arrSelectedRows, cleared first so it holds only the latest selection. An empty grid
    ''' yields an empty list.
    ''' </summary>
    Private Shared Function GetSelectedRows(ByVal dg As DataGridView) As ArrayList

        Dim mSelectedRows As New ArrayList() ' We'll use this to return the data.

        If dg Is Nothing OrElse dg.RowCount <= 0 Then
            Return mSelectedRows ' We'll return an empty list for the grid.
        ElseIf dg.SelectedRows Is Nothing Then
            Return mSelectedRows
        End If

        Try
            ' Add each of the selected rows to mSelectedRows.
            arrSelectedRows.Clear()
            For Each myRow As DataGridViewRow In dg.SelectedRows
                ' Add the value in Cell 0 into mSelectedRows.
                mSelectedRows.Add(myRow.Cells(0).Value)
                arrSelectedRows.Add(myRow.Cells(0).Value)
            Next

            ' Return an ArrayList of the selected values.
            Return mSelectedRows

        Catch exArg As ArgumentOutOfRangeException
            MessageBox.Show(exArg.ToString)
            ErrHandler(exArg.InnerException, System.Reflection.MethodBase.GetCurrentMethod.Name)
        Catch ex As Exception
            MessageBox.Show(ex.ToString)
            ' Handle other exceptions trapped by the handler.
            ErrHandler(ex.InnerException, System.Reflection.MethodBase.GetCurrentMethod.Name)
        End Try

    End Function
#End Region

    ''' <summary>
    ''' Builds a one-item context menu around TerminateSPID's kill item and hands it this tab's
    ''' connection string, scan timer and pause button before showing it at the click point.
    ''' </summary>
    Private Sub KillMenuSetup(ByVal grid As DataGridView, ByVal x As Integer, ByVal y As Integer, ByVal cTimer As System.Windows.Forms.Timer, ByVal cButton As ToolStripButton)
        Dim Mnu As New ContextMenu
        TerminateSPID.mnuKill.OwnerDraw = False

        Mnu.MenuItems.Clear()

        Mnu.MenuItems.Add(TerminateSPID.mnuKill)
        TerminateSPID.SetConnectionString = sConnectionString
        TerminateSPID.TheTimer = cTimer
        TerminateSPID.TheButton = cButton
        Mnu.Show(grid, New Point(x, y))
        grid.AllowUserToAddRows = False
    End Sub

    ''' <summary>
    ''' Example: q "\[User Connections]" loses "\[" and "]" to become "User Connections", so the
    ''' file is named User Connections.htm. VB's Replace matches text literally, so the first call
    ''' turns a double backslash into one.
    ''' </summary>
    Private Shared Sub SaveMeNew(ByVal dt As DataTable, ByVal q As String, ByVal servername As String)
        q = Replace(q, "\\", "\")
        q = Replace(q, "\[", "")
        q = Replace(q, "]", "")

        SaveDataGridToHTML.SaveDataGridContentsToHTMLNew(dt, q & ".htm", servername & q, True, 0)
    End Sub

    ''' <summary>
    ''' Each tick stops the timer, starts a scan if the worker is idle and not cancelling, reapplies
    ''' the filter and updates the title. The timer stays stopped until RunWorkerCompleted restarts
    ''' it.
    ''' </summary>
    Private Sub tmrScan_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles tmrScan.Tick

        ' Reload the data
        Try
            ' Counts rows the grid shows now, after any filter, so the title reflects the previous
            ' scan rather than the one about to start.
            iDisplayedRowCount = kDataGridView.RowCount.ToString(CultureInfo.InvariantCulture)
            tmrScan.Stop()

            ' If the worker is still busy, the tick skips the scan, and the timer restarts when
            ' that run completes.
            If Not mBkWorkerEx.IsBusy And Not mBkWorkerEx.CancellationPending Then
                mBkWorkerEx.RunWorkerAsync()
            End If

            FilterSource()
            Me.Text = sServer & "\User Connections (" & iDisplayedRowCount & ")"
            If kDataGridView.RowCount > 0 Then

                ' The saved layout is applied on the first tick that finds rows, since the grid
                ' has columns only after data is bound.
                If blnCol Then
                    SetColInfo()
                End If
            End If
        Catch ex As Exception
            ErrHandler(ex, System.Reflection.MethodBase.GetCurrentMethod.Name)
        End Try
    End Sub

    ''' <summary>
    ''' A left click on any header toggles one shared direction, so clicking a new column after a
    ''' descending sort gives ascending. Example: with Cdirection " asc", clicking CPU sets the sort
    ''' to "CPU  desc".
    ''' </summary>
    Private Sub kDataGridView_ColumnHeaderMouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellMouseEventArgs) Handles kDataGridView.ColumnHeaderMouseClick

        If e.Button = Windows.Forms.MouseButtons.Right Then
            Exit Sub
        End If

        Try
            If String.Compare(Cdirection.Trim(), "asc", StringComparison.OrdinalIgnoreCase) = 0 Then
                Cdirection = " desc"

            Else
                Cdirection = " asc"

            End If

            ' Sorting goes through the binding source so FillGrid can reapply it after each
            ' reload.
            If Not GridBindingSource Is Nothing Then GridBindingSource.Sort = kDataGridView.Columns(e.ColumnIndex).Name.ToString & " " & Cdirection

        Catch ex As InvalidOperationException
            Exit Sub
        Catch ex1 As NullReferenceException
            Exit Sub
        Catch ex2 As ArgumentOutOfRangeException
            ErrHandler(ex2, System.Reflection.MethodBase.GetCurrentMethod.Name)
        Catch ex As Exception
            ErrHandler(ex, System.Reflection.MethodBase.GetCurrentMethod.Name)
        End Try

    End Sub

    Private Sub kDataGridView_ColumnHeaderMouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellMouseEventArgs) Handles kDataGridView.ColumnHeaderMouseDoubleClick
        Try
            If e.Button = Windows.Forms.MouseButtons.Right Then
                Exit Sub
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Suppresses the grid's default error handling for the listed exception types; any other type
    ''' keeps the default behaviour.
    ''' </summary>
    Private Sub kDataGridView_DataError(ByVal sender As Object, _
       ByVal e As System.Windows.Forms.DataGridViewDataErrorEventArgs) _
       Handles kDataGridView.DataError
        Try
            If TypeOf (e.Exception) Is IndexOutOfRangeException Then
                e.ThrowException = False
            End If

            If TypeOf (e.Exception) Is ArgumentOutOfRangeException Then
                e.ThrowException = False
            End If

            If TypeOf (e.Exception) Is NullReferenceException Then
                e.ThrowException = False
            End If

            If TypeOf (e.Exception) Is InvalidOperationException Then
                e.ThrowException = False
            End If

            If TypeOf (e.Exception) Is OutOfMemoryException Then
                e.ThrowException = False
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Opens the resource report for the current row. The first cell's text is passed as the SPID,
    ''' the report is written to tempbin\ruc.html under sAppPath, replacing the previous one, and
    ''' opened as a file URL. Header double-clicks are ignored through IsColumnHeader.
    ''' </summary>
    Private Sub kDataGridView_DoubleClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles kDataGridView.DoubleClick

        Try
            If kDataGridView.DataSource Is Nothing Then
                Exit Sub
            End If

            If Me.IsColumnHeader Then
                Exit Sub
            End If
            ' Single selection is used while the report is built and turned back on after it
            ' opens.
            kDataGridView.MultiSelect = False

            Dim strSpid As String = kDataGridView.Item(0, kDataGridView.CurrentRow.Index).Value.ToString()

            If Not strSpid Is Nothing Then

                ' While paused the grid can be stale, so the user is warned but the report still
                ' runs.
                If blnPaused Then

                    MessageBox.Show("User Connection Monitor is paused!" & _
                              Environment.NewLine & "SPID numbers are recycled and what you are querying on could now apply to another connection." & _
                             Environment.NewLine & "Review the results closely.", _
                            "Warning", _
                           MessageBoxButtons.OK, _
                            MessageBoxIcon.Warning, _
                            MessageBoxDefaultButton.Button1, _
                             Common.GetMessageBoxOptions)

                End If

                ' ConsumerStats runs the code lookup query here on the UI thread, so the tab waits
                ' on the database until the file is written.
                My.Computer.FileSystem.WriteAllText(sAppPath & "\tempbin\ruc.html", ConsumerStats(strSpid), False)

                Common.ProcessOpen("file:///" & sAppPath & "\tempbin\ruc.html")

            Else
                Exit Sub
            End If


            kDataGridView.MultiSelect = True
        Catch ex1 As OutOfMemoryException
        Catch ex2 As InvalidOperationException
        Catch ex2 As ArgumentOutOfRangeException
            ErrHandler(ex2, System.Reflection.MethodBase.GetCurrentMethod.Name)
        Catch ex2 As NullReferenceException
        Catch ex2 As System.IO.FileNotFoundException
            ErrHandler(ex2, System.Reflection.MethodBase.GetCurrentMethod.Name)
        Catch ex6 As Exception
            ErrHandler(ex6, System.Reflection.MethodBase.GetCurrentMethod.Name)
        End Try

    End Sub

    ''' <summary>
    ''' Records whether the press landed on a column header. kDataGridView_DoubleClick reads the flag, so
    ''' header double-clicks, which also sort, do not open a report.
    ''' </summary>
    Private Sub kDataGridView_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs) Handles kDataGridView.MouseDown

        With kDataGridView

            If kDataGridView Is Nothing Then
                Exit Sub
            End If

            Dim ht As DataGridView.HitTestInfo = .HitTest(e.X, e.Y)
            Try
                If ht.Type = DataGridViewHitTestType.ColumnHeader Then
                    IsColumnHeader = True
                Else
                    IsColumnHeader = False
                End If
            Catch ex As InvalidOperationException
                'This occurs when opening different connections in ss2k5
            Catch ex As NullReferenceException
                Exit Sub
            Catch ex2 As ArgumentOutOfRangeException
                MessageBox.Show(ex2.ToString)
                ErrHandler(ex2.InnerException, System.Reflection.MethodBase.GetCurrentMethod.Name)
            Catch ex As Exception
                ErrHandler(ex, System.Reflection.MethodBase.GetCurrentMethod.Name)
            End Try

        End With

    End Sub

    ''' <summary>
    ''' A right click on a cell or row header opens the kill menu only when at least one row is
    ''' selected; GetSelectedRows also refreshes arrSelectedRows on the way.
    ''' </summary>
    Private Sub kDataGridView_MouseUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles kDataGridView.MouseUp
        Try

            If Not kDataGridView.DataSource Is Nothing Then
                Dim hit As DataGridView.HitTestInfo = kDataGridView.HitTest(e.X, e.Y)
                If e.Button = Windows.Forms.MouseButtons.Right Then
                    ' Show the kill menu if the right-click occurred
                    ' on a cell or a row header.
                    Select Case hit.Type

                        Case DataGridViewHitTestType.Cell
                            If GetSelectedRows(kDataGridView).Count > 0 Then
                                KillMenuSetup(kDataGridView, e.X, e.Y, tmrScan, tbPause)
                            End If
                        Case DataGridViewHitTestType.RowHeader
                            If GetSelectedRows(kDataGridView).Count > 0 Then
                                KillMenuSetup(kDataGridView, e.X, e.Y, tmrScan, tbPause)
                            End If
                    End Select
                End If

            End If
        Catch ex As InvalidOperationException
        Catch ex1 As NullReferenceException
        Catch ex2 As ArgumentOutOfRangeException
            ErrHandler(ex2, System.Reflection.MethodBase.GetCurrentMethod.Name)
        Catch ex2 As Exception
            ErrHandler(ex2, System.Reflection.MethodBase.GetCurrentMethod.Name)
        End Try
    End Sub

    ''' <summary>
    ''' Exports SuperTable, the full unfiltered result of the last scan, to HTML. Example: server
    ''' SRV\INST becomes "~[SRV~INST]" because the regex \\ matches each single backslash, and that
    ''' prefix is passed with the cleaned caption.
    ''' </summary>
    Private Sub tbSaveAs_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
    Handles tbSaveAs.Click

        ' Nothing is exported when the grid shows no rows, even if a filter is hiding rows that
        ' SuperTable holds.
        If kDataGridView.RowCount <= 0 Then
            Return
        End If

        If Not (kDataGridView.DataSource Is Nothing) Then

            SaveMeNew(Me.SuperTable, "\[" & tempCaption & "]", _
                                            System.Text.RegularExpressions.Regex.Replace("\[" & sServer & "]", "\\", "~"))

        Else
            MessageBox.Show("Unable to define DataTable", "error", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1, Common.GetMessageBoxOptions)
        End If

    End Sub

    ''' <summary>
    ''' blnPaused keeps the pause state. ToolStripNum1_ValueChanged and the scan's completion
    ''' read it, so neither restarts scanning while paused.
    ''' </summary>
    Private Sub tbPause_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
    Handles tbPause.Click

        If blnPaused = False Then
            tmrScan.Enabled = False
            ' Derived from the timer, so a disabled timer makes blnPaused True.
            blnPaused = Not tmrScan.Enabled
            ' Icons are loaded from the images folder under sAppPath; while paused the button
            ' offers Start.
            tbPause.Image = Image.FromFile(sAppPath & "/images/servicerunning.ico")
            tbPause.ToolTipText = "Start"
            Me.TabText = Me.TabText.Trim()
            Me.Text = Me.TabText
            tbMessage.Text = "Paused"

        ElseIf blnPaused = True Then
            ' Any "Stopped" text is removed from the tab caption before it is copied into the
            ' window text.
            Me.TabText = Regex.Replace(Me.TabText, "Stopped", "")
            tmrScan.Enabled = True
            blnPaused = Not tmrScan.Enabled
            tmrScan.Start()

            tbPause.Image = Image.FromFile(sAppPath & "/images/servicepaused.ico")
            tbPause.ToolTipText = "Pause"
            Me.Text = Me.TabText
            tbMessage.Text = "Please Wait..."
        End If

    End Sub

    ''' <summary>
    ''' Sets Control's non-public DoubleBuffered property through reflection, so any control,
    ''' including the grid, can be buffered. Skipped in a terminal server session, where buffering
    ''' is left off.
    ''' </summary>
    Public Shared Sub SetDoubleBuffered(ByVal control As Control)

        If TerminalServerSession Then
            Return
        End If

        GetType(Control).InvokeMember("DoubleBuffered", BindingFlags.NonPublic Or BindingFlags.Instance Or BindingFlags.SetProperty, Nothing, _
        control, New Object() {True}, Globalization.CultureInfo.InvariantCulture)

    End Sub

#Region " Startup Code"
    ''' <summary>
    ''' Sets up the tab for one server: normalises the connection string, configures buffering and
    ''' the refresh spinner, docks the header group and tool strip, and records the caption. No scan
    ''' starts until Load.
    ''' </summary>
    Public Sub New(ByVal Servername As String, ByVal SQLConnectionString As String, ByVal sTag As String, ByVal RefreshRate As Integer, ByVal FromSavedLayout As Boolean)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        If Servername Is Nothing Then
            Me.Close()
        End If
        ' The adjusted string is stored both in TheConnectionStr and, below, in sConnectionString.
        SQLConnectionString = Common.FixAppConnectionName(SQLConnectionString)
        TheConnectionStr = SQLConnectionString
        Me.ServerName = Servername

        If Not (TerminalServerSession) Then
            Me.DoubleBuffered = True
            SetStyle(ControlStyles.UserPaint, True)
            SetStyle(ControlStyles.DoubleBuffer, True)
            SetStyle(ControlStyles.AllPaintingInWmPaint, True)
            SetStyle(ControlStyles.ResizeRedraw, True)
            UpdateStyles()
            SetDoubleBuffered(Me.kDataGridView)
        End If

        DirectCast(ToolStripManager.Renderer, ToolStripProfessionalRenderer).RoundedEdges = False

        ' Refresh rate in seconds, from OverrideRefreshVal to 120; a tab restored from a saved
        ' layout uses its own rate, a new tab uses the stored rate for "UC".
        ToolStripNum1.MinValue = OverrideRefreshVal
        ToolStripNum1.MaxValue = 120

        If Not (FromSavedLayout) Then
            ToolStripNum1.Value = Common.GetRefreshRate("UC")
        Else
            ToolStripNum1.Value = RefreshRate
        End If

        ToolStripNum1.Width = 50
        ' Seconds to milliseconds, e.g. 30 becomes 30000.
        tmrScan.Interval = ToolStripNum1.Value * 1000
        ToolStripNum1.AutoToolTip = True
        ToolStrip1.RenderMode = ToolStripRenderMode.ManagerRenderMode

        mBkWorkerEx.WorkerReportsProgress = True
        mBkWorkerEx.WorkerSupportsCancellation = True
        Me.Tag = sTag

        sServer = Servername
        sConnectionString = SQLConnectionString
        Me.tempCaption = "User Connections"
        Me.TabText = Servername & "\User Connections"

        Me.Controls.Add(KryptonHeaderGroup1)
        KryptonHeaderGroup1.Dock = DockStyle.Fill
        ' The grid moves into the header group's panel and is sized to it; anchoring on all sides
        ' keeps it filling the panel on resize.
        KryptonHeaderGroup1.Panel.Controls.Add(kDataGridView)
        kDataGridView.Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right
        kDataGridView.Left = 0
        kDataGridView.Top = 0
        kDataGridView.Width = KryptonHeaderGroup1.Panel.Width
        kDataGridView.Height = KryptonHeaderGroup1.Panel.Height
        KryptonHeaderGroup1.ValuesPrimary.Image = Nothing
        KryptonHeaderGroup1.ValuesPrimary.Heading = "Active User Connections"
        KryptonHeaderGroup1.HeaderStylePrimary = ComponentFactory.Krypton.Toolkit.HeaderStyle.Secondary
        KryptonHeaderGroup1.ValuesSecondary.Heading = "Displays active connections to the SQL Server you are monitoring"
        Me.Controls.Add(ToolStrip1)
        ToolStrip1.Dock = DockStyle.Top
        ' Captured after TabText is set, so it holds the server name followed by \User
        ' Connections.
        tabTextTitle = Me.TabText
    End Sub

    ''' <summary>
    ''' Binds the grid to the binding source before any data exists, enables the timer, reads the
    ''' layout string and starts the first scan right away instead of waiting one interval.
    ''' </summary>
    Private Sub UserConnTab_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.SuperTable.Locale = CultureInfo.InvariantCulture
        Me.kDataGridView.Text = "      All values are cumulative based on Minutes Connected"
        LoadStatusBar()
        kDataGridView.DataSource = GridBindingSource
        tmrScan.Enabled = True
        LoadColumnCombo()
        kDataGridView.TabStop = False
        ' Reset so the layout read below is applied on the first tick that has rows.
        blnCol = True

        ToolTip1.ToolTipTitle = "Filter Help"
        ToolTip1.ToolTipIcon = Common.ToolTipIcon
        ToolTip1.UseAnimation = True
        ToolTip1.UseFading = True
        ToolTip1.BackColor = Common.ToolTipBackColor
        ToolTip1.ForeColor = Common.ToolTipForeColor

        sColDisplayValues = ReadColOrder()

        kDataGridView.SelectionMode = DataGridViewSelectionMode.FullRowSelect
        tbMessage.Text = "Welcome!"
        ' The IsBusy check avoids a second RunWorkerAsync, which throws while the worker is
        ' running.
        If Not mBkWorkerEx.IsBusy And Not mBkWorkerEx.CancellationPending Then
            mBkWorkerEx.RunWorkerAsync()
        End If

        ' RefreshRate is kept in step with the spinner here and in both spinner handlers.
        RefreshRate = ToolStripNum1.Value

    End Sub
#End Region

    ''' <summary>
    ''' Requests cancellation if a scan is in progress, then saves the column layout in Finally, so
    ''' it is saved even when cancelling throws.
    ''' </summary>
    Private Sub UserConnTab_Closing(ByVal sender As Object, ByVal e As TD.SandDock.DockControlClosingEventArgs) Handles MyBase.Closing
        Try

            If mBkWorkerEx.IsBusy Then
                If Not mBkWorkerEx Is Nothing And Not mBkWorkerEx.CancellationPending Then
                    mBkWorkerEx.CancelAsync()

                End If
            End If
        Catch ex As Exception
            Exit Sub
        Finally
            SaveColumnInfo(kDataGridView)
        End Try
    End Sub

    Private Sub ToolStripNum1_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ToolStripNum1.TextChanged
        RefreshRate = ToolStripNum1.Value
    End Sub

    ''' <summary>
    ''' The timer is disabled while its interval changes and re-enabled only when not paused; e.g.
    ''' 45 gives 45000 ms.
    ''' </summary>
    Private Sub ToolStripNum1_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ToolStripNum1.ValueChanged

        tmrScan.Enabled = False
        tmrScan.Interval = ToolStripNum1.Value * 1000
        If blnPaused = False Then
            tmrScan.Enabled = True
        End If

        RefreshRate = ToolStripNum1.Value

    End Sub

    ''' <summary>
    ''' Builds a BindingSource.Filter expression from the chosen column, operator and text, or
    ''' removes the filter. It runs on every tick, so the filter follows the latest table, and
    ''' numeric operators need whole-number text or the filter is dropped.
    ''' </summary>
    Private Sub FilterSource()

        Try

            If tbFilter.CheckState = Windows.Forms.CheckState.Unchecked Then
                GridBindingSource.RemoveFilter()
                Exit Sub
            End If
            Dim sFilter As String = String.Empty
            Dim iResult As Integer = 0

            ' All three parts must be set; if any is missing the filter is removed.
            If Not String.IsNullOrEmpty(colHeaderName) AndAlso _
                txtFilterOn.Text.Length > 0 AndAlso _
                Not String.IsNullOrEmpty(strExpress) Then

                Dim str As String = strExpress.ToLowerInvariant()

                If str = "=" Then
                    ' Equality compares as quoted text, e.g. DB = 'Sales'.
                    sFilter = String.Concat(colHeaderName, " = '", txtFilterOn.Text.Trim(), "'")
                ElseIf str = ">" Then
                    ' Example: CPU, >, 500 gives "CPU > 500"; text such as 5.5 or abc fails
                    ' Int32.TryParse and clears the filter.
                    If Int32.TryParse(txtFilterOn.Text, iResult) Then
                        sFilter = String.Concat(colHeaderName, " > ", txtFilterOn.Text.Trim())
                    Else
                        GridBindingSource.RemoveFilter()
                        Exit Sub
                    End If
                ElseIf str = ">=" Then
                    If Int32.TryParse(txtFilterOn.Text, iResult) Then
                        sFilter = String.Concat(colHeaderName, " >= ", txtFilterOn.Text.Trim())
                    Else
                        GridBindingSource.RemoveFilter()
                        Exit Sub
                    End If

                ElseIf str = "<" Then
                    If Int32.TryParse(txtFilterOn.Text, iResult) Then
                        sFilter = String.Concat(colHeaderName, " < ", txtFilterOn.Text.Trim())
                    Else
                        GridBindingSource.RemoveFilter()
                        Exit Sub
                    End If
                ElseIf str = "<=" Then
                    If Int32.TryParse(txtFilterOn.Text, iResult) Then
                        sFilter = String.Concat(colHeaderName, " <= ", txtFilterOn.Text.Trim())
                    Else
                        GridBindingSource.RemoveFilter()
                        Exit Sub
                    End If
                ElseIf str = "<>" Then
                    ' Not-equal compares as a number when the text is a whole number, and as
                    ' quoted text otherwise.
                    If Int32.TryParse(txtFilterOn.Text, iResult) Then
                        sFilter = String.Concat(colHeaderName, " <>", txtFilterOn.Text.Trim())
                    Else
                        sFilter = String.Concat(colHeaderName, " <> '", txtFilterOn.Text.Trim(), "'")
                    End If
                ElseIf str = "like" Then
                    ' Like and Not Like pass the text through unchanged, so wildcards the user
                    ' types take effect.
                    sFilter = String.Concat(colHeaderName, " like '", txtFilterOn.Text.Trim(), "'")
                ElseIf str = "not like" Then
                    sFilter = String.Concat(colHeaderName, " Not Like '", txtFilterOn.Text.Trim(), "'")
                Else
                    GridBindingSource.RemoveFilter()
                    Exit Sub
                End If

                GridBindingSource.Filter = sFilter
            Else
                GridBindingSource.RemoveFilter()
            End If

            iResult = 0

        Catch ex9 As ArgumentException
            ' An ArgumentException or IndexOutOfRangeException while setting the filter removes
            ' it; other exceptions are logged and leave the filter as it was.
            GridBindingSource.RemoveFilter()
        Catch ex12 As IndexOutOfRangeException
            GridBindingSource.RemoveFilter()
        Catch ex As Exception
            ErrHandler(ex, System.Reflection.MethodBase.GetCurrentMethod.Name)
        End Try
    End Sub

    ''' <summary>
    ''' Stores the chosen column, refreshes the filter preview label and leaves only the clicked
    ''' item checked. The filter itself changes on the next tick.
    ''' </summary>
    Private Sub cboColumns_DropDownItemClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs) Handles cboColumns.DropDownItemClicked
        colHeaderName = e.ClickedItem.Text
        Me.lblFilterDisplayText.Text = "Filter: " & colHeaderName & " " & strExpress & " " & Me.txtFilterOn.Text

        For Each Item As ToolStripMenuItem In cboColumns.DropDownItems
            Item.Checked = False
        Next

        TryCast(e.ClickedItem, ToolStripMenuItem).Checked = True
    End Sub

    ''' <summary>
    ''' Same pattern as the column menu: the operator is stored, the preview updated and the filter
    ''' applied on the next tick.
    ''' </summary>
    Private Sub cboExpressions_DropDownItemClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs) Handles cboExpressions.DropDownItemClicked
        strExpress = e.ClickedItem.Text
        Me.lblFilterDisplayText.Text = "Filter: " & colHeaderName & " " & strExpress & " " & Me.txtFilterOn.Text
        For Each Item As ToolStripMenuItem In cboExpressions.DropDownItems
            Item.Checked = False
        Next
        TryCast(e.ClickedItem, ToolStripMenuItem).Checked = True
    End Sub

    ''' <summary>
    ''' Only the preview label updates; the typed text reaches the filter on the next tick.
    ''' </summary>
    Private Sub txtFilterOn_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtFilterOn.TextChanged
        Me.lblFilterDisplayText.Text = "Filter: " & colHeaderName & " " & strExpress & " " & Me.txtFilterOn.Text
    End Sub

    ''' <summary>
    ''' Formats the shared GlobalSqlException for the status line and returns the full text. Status
    ''' updates go through Invoke, so it can be called from the worker thread as well as the UI
    ''' thread.
    ''' </summary>
    Private Function SetSQLMessage() As String

        Dim errorText As String = GetSQLError(GlobalSqlException)

        If mBkWorkerEx Is Nothing Then Return errorText

        If String.IsNullOrEmpty(errorText) Then
            Invoke(New DisplayStatusDelegate(AddressOf DisplayStatus), _
            "SQL Error...")
            Return "SQL Error"
        End If

        Select Case errorText.Length
            Case Is = 0
                Invoke(New DisplayStatusDelegate(AddressOf DisplayStatus), _
                "SQL Error...")
            Case 1 To 50
                ' Timeouts get a waiting message instead of the raw text; Like here is VB pattern
                ' matching with * wildcards.
                If errorText Like "*Timeout* expired*" Then
                    Invoke(New DisplayStatusDelegate(AddressOf DisplayStatus), _
                   "Connection Timeout. Waiting on Response...")
                Else
                    Invoke(New DisplayStatusDelegate(AddressOf DisplayStatus), _
                    errorText)
                End If
            Case Is > 50
                If errorText Like "*Timeout* expired*" Then
                    Invoke(New DisplayStatusDelegate(AddressOf DisplayStatus), _
                   "Connection Timeout. Waiting on Response...")
                Else
                    ' Longer messages are cut to their first 50 characters plus an ellipsis, so an
                    ' 80-character error shows as 53 characters.
                    Invoke(New DisplayStatusDelegate(AddressOf DisplayStatus), _
                   Mid(errorText, 1, 50) & "...")
                End If

        End Select

        Return errorText

    End Function

    ''' <summary>
    ''' Shows the help page modally and disposes the form once it closes.
    ''' </summary>
    Private Sub tbInfo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tbInfo.Click
        Dim Info As New frmInfo(My.Application.Info.DirectoryPath & "\includes\UserConnInfo.html")
        Info.ShowDialog()
        Info.Dispose()
    End Sub
End Class
