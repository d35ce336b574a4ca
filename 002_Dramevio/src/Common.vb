' Shared helpers for a SQL Server client: settings read from the registry, .sql script text loaded
' from the application folder, scripts run against a server with the results turned into DataSets,
' and numbers and durations formatted for display. ReadRegSetParams fills module fields such as
' iGlobalTimeOut, AppConnName and the per-feature refresh values. GetRefreshRate,
' ExecuteTheDamnQuery, ReadData and FixAppConnectionName read those fields, so ReadRegSetParams
' should have run first. LoadScripts fills the script fields once, and GetSQLVersion,
' RetrieveSQLVersion and GlobalGetFinalValue pass those fields to ReadData or ExecuteTheDamnQuery.
' Both query runners report failure by returning Nothing, leaving the SqlException in
' GlobalSqlException and a category in ErrCode for callers to inspect and clear.
Imports System.IO
Imports System.Drawing
Imports System.Drawing.Printing
Imports System.ServiceProcess
Imports System.Data.SqlClient
Imports System.Text.RegularExpressions
Imports System.Runtime.InteropServices.Marshal
Imports System.Drawing.Drawing2D
Imports System.Math
Imports Microsoft.Win32
Imports System.Timers

Module Common
    Friend dgs As DataGridTableStyle
    Friend STR_TheClipboardCouldNotBeAccessedPleaseTryAgain As String = "The Clipboard could not be accessed. Please try again."

    Friend STR__SchemaXSD As String = "_Schema.XSD"

    Friend STR_ResultsCopiedToClipboard As String = "Results Copied to Clipboard"
    Friend STR_QueryResultsFileXmlxml As String = "XML File (*.xml)|*.xml"
    ''' <summary>
    ''' Category of the last query failure. ExecuteTheDamnQuery sets it to 0 on entry. Both query
    ''' runners set it to 198 for any SqlException, then change it to 170 or 233 for some error
    ''' numbers.
    ''' </summary>
    Friend ErrCode As Integer
    Friend err446 As Boolean ' avoids double writing to error_log
    ''' <summary>
    ''' ReadRegSetParams sets this to 3 when the RefreshValOverRide registry value is 0, and to 1
    ''' for any other value.
    ''' </summary>
    Friend OverrideRefreshVal As Integer = 3
    Friend dtErrorTable As New DataTable
    ''' <summary>
    ''' Command timeout in seconds, given to every SqlCommand built here. ReadRegSetParams replaces
    ''' it from the registry and falls back to 10 when the stored text is not an integer.
    ''' </summary>
    Public iGlobalTimeOut As Integer = 10
    Public SrvConfigPath As String = My.Application.Info.DirectoryPath & "\c7f\srvs.dat"

    Friend sDelimiter As String = ","
    Friend htTrapFilter As New Hashtable
    ''' <summary>
    ''' Filled by ReadInServers. Each key is a line of ServiceMonitor.txt and each value is the time
    ''' text from when that line was read.
    ''' </summary>
    Friend htServersToMonitor As New Hashtable
    Friend dtConnectionList As DataTable

    Friend sReportScript As String
    Friend sReportTitle As String
    Friend getDBScript As String
    Friend blnTrapSQL As Boolean
    Friend localizedOptions As MessageBoxOptions
    ''' <summary>
    ''' Shared error slot. The query runners clear it on entry and set it on a SqlException. Callers
    ''' such as GetSQLVersion test it and reset it to Nothing right after, so the next caller does
    ''' not see a stale error.
    ''' </summary>
    Friend GlobalSqlException As SqlException
    Friend sSPIDQueryText As String
    Friend sResourceBarScript As String
    Friend sBubbleScript As String
    Friend sCPUScript As String
    Friend sDBActivityScript As String
    Friend sUserConnScriptMain As String
    Friend sSQLVersionScript As String
    Friend sTooltipSQLVer As String

    Public Const xDel As String = "(*>7)" ' filts for PropertyBag Delimiter file
    Friend STR_6 As String = "[~6]"
    Friend STR_7 As String = "[~7]"
    Friend mInfoMessageTitle As String = "SQL SPY Infomation Message"
    ''' <summary>
    ''' Kept as text. ReadRegSetParams stores the registry value here through CStr.
    ''' </summary>
    Friend MasterRefreshRate As String = "5"  'in seconds

    Friend STR_QuestionMarks As String = "???"

    Friend PlanCacheScript As String
    Friend MajorVersionSQL As Integer = 7
    Friend ToolTipBackColor As Color = Color.GhostWhite
    Friend ToolTipForeColor As Color = Color.Black
    Friend ToolTipIcon As System.Windows.Forms.ToolTipIcon = System.Windows.Forms.ToolTipIcon.Info

    Friend arrSelectedRows As New ArrayList  'Activity Monitor not used

    Friend AppConnName As String

    ''' <summary>
    ''' Rereads all settings on every call. It returns the master rate when GlobalDefault is
    ''' nonzero, and otherwise the value for the given feature. A feature code other than AM, BG,
    ''' CPU, UC and DA keeps the default of 5.
    ''' </summary>
    Friend Function GetRefreshRate(ByVal feature As String) As Integer
        ReadRegSetParams()

        Dim ires As Integer = 5
        ' The stored integer is converted to Boolean, so any nonzero GlobalDefault counts as True.
        Dim blnGlobal As Boolean = CType(My.Computer.Registry.GetValue( _
       "HKEY_LOCAL_MACHINE\Software\AlveDex\SQL SPY 6\options", "GlobalDefault", 0), Integer)

        If blnGlobal = True Then
            ires = CType(My.Computer.Registry.GetValue( _
            "HKEY_LOCAL_MACHINE\Software\AlveDex\SQL SPY 6\options", "MasterRefreshRate", 5), Integer)
            Return ires
        End If

        ' Codes are compared upper-cased, so "cpu" and "CPU" both pick GlobalCPU. The Global
        ' fields hold registry text; for example, "10" gives 10.
        Select Case feature.ToUpperInvariant
            Case "AM"
                ires = CInt(GlobalAM)
            Case "BG"
                ires = CInt(GlobalBG)
            Case "CPU"
                ires = CInt(GlobalCPU)
            Case "UC"
                ires = CInt(GlobalUC)
            Case "DA"
                ires = CInt(GlobalDA)
        End Select
        Return ires
    End Function

    Friend GlobalAM As String
    Friend GlobalCPU As String
    Friend GlobalBG As String
    Friend GlobalDA As String
    Friend GlobalUC As String
    ''' <summary>
    ''' Copies the options registry values into module fields. Each GetValue names the default used
    ''' when the value is absent, so a missing AM gives "5". Any exception goes to
    ''' mxErrorHandler.ErrHandler with this method's name, and the fields assigned before the
    ''' failure keep their new values.
    ''' </summary>
    Friend Sub ReadRegSetParams()
        Try
            AppConnName = CStr(My.Computer.Registry.GetValue( _
            "HKEY_LOCAL_MACHINE\Software\AlveDex\SQL SPY 6\options", "AppConnName", _
            "SQL SPY 6 Live Monitoring Edition"))

            Dim str As String
            str = CStr(My.Computer.Registry.GetValue( _
           "HKEY_LOCAL_MACHINE\Software\AlveDex\SQL SPY 6\options", "GlobalTimeOut", _
           "10"))
            Dim val As Integer

            ' TryParse only validates the text. For example, "30" sets a 30-second timeout, while
            ' "abc" or an empty string falls back to 10.
            If Integer.TryParse(str, val) Then
                iGlobalTimeOut = CInt(str)
            Else
                iGlobalTimeOut = 10
            End If

            Dim ovr As Integer = CInt(My.Computer.Registry.GetValue( _
         "HKEY_LOCAL_MACHINE\Software\AlveDex\SQL SPY 6\options", "RefreshValOverRide", 0))

            If ovr = 0 Then
                OverrideRefreshVal = 3
            Else
                OverrideRefreshVal = 1
            End If
            MasterRefreshRate = CStr(My.Computer.Registry.GetValue( _
            "HKEY_LOCAL_MACHINE\Software\AlveDex\SQL SPY 6\options", "MasterRefreshRate", 5))

            GlobalAM = CStr(My.Computer.Registry.GetValue( _
                "HKEY_LOCAL_MACHINE\Software\AlveDex\SQL SPY 6\options", "AM", 5))

            GlobalCPU = CStr(My.Computer.Registry.GetValue( _
                "HKEY_LOCAL_MACHINE\Software\AlveDex\SQL SPY 6\options", "CPU", 5))

            GlobalBG = CStr(My.Computer.Registry.GetValue( _
                "HKEY_LOCAL_MACHINE\Software\AlveDex\SQL SPY 6\options", "BG", 5))

            GlobalDA = CStr(My.Computer.Registry.GetValue( _
                "HKEY_LOCAL_MACHINE\Software\AlveDex\SQL SPY 6\options", "DA", 5))

            GlobalUC = CStr(My.Computer.Registry.GetValue( _
                "HKEY_LOCAL_MACHINE\Software\AlveDex\SQL SPY 6\options", "UC", 5))

        Catch ex As Exception
            mxErrorHandler.ErrHandler(ex, Reflection.MethodBase.GetCurrentMethod.Name)
        End Try
    End Sub

    ''' <summary>
    ''' Captures the PictureBox's client area as it is currently drawn. It makes a Bitmap compatible
    ''' with the control's Graphics, then BitBlt copies the control's device context into the
    ''' Bitmap's device context with SRCCOPY.
    ''' </summary>
    Private Function GetFormImage(ByVal picBox As PictureBox) As Bitmap
        ' Make a Graphics object for the PictureBox.
        Dim g As Graphics = picBox.CreateGraphics()

        ' Make a Bitmap of the right size.
        Dim bm As New Bitmap( _
            picBox.ClientSize.Width, _
            picBox.ClientSize.Height, g)

        ' Make a Graphics object for the Bitmap.
        Dim bm_gr As Graphics = Graphics.FromImage(bm)

        ' Get device contexts
        Dim dc1 As IntPtr = bm_gr.GetHdc()
        Dim dc2 As IntPtr = g.GetHdc()

        ' Copy the image onto the Bitmap.
        safeNativeMethods.BitBlt(dc1, 0, 0, picBox.ClientSize.Width, picBox.ClientSize.Height, _
            dc2, 0, 0, safeNativeMethods.TernaryRasterOperations.SRCCOPY)

        ' Release the device contexts
        g.ReleaseHdc(dc2)
        bm_gr.ReleaseHdc(dc1)
        ' Each HDC is released before its Graphics is disposed. The Bitmap itself is not disposed,
        ' because the caller receives it.
        bm_gr.Dispose()
        g.Dispose()

        Return bm
    End Function

    ''' <summary>
    ''' Puts the captured Bitmap on the clipboard, then confirms with a message box laid out for the
    ''' reading direction of the current UI culture.
    ''' </summary>
    Friend Sub CopyImage(ByVal picBox As PictureBox)
        ' Copy the Bitmap to the clipboard.
        Clipboard.SetDataObject(GetFormImage(picBox))
        MessageBox.Show("Image copied to clipboard", mInfoMessageTitle, MessageBoxButtons.OK, MessageBoxIcon.Asterisk, MessageBoxDefaultButton.Button1, GetMessageBoxOptions)
    End Sub

    ''' <summary>
    ''' Parses with invariant rules whatever the user's culture, so "1,234.5" gives 1234.5.
    ''' NumberStyles.Number allows a sign, thousands separators and a decimal point but not an
    ''' exponent. Text that does not fit throws FormatException.
    ''' </summary>
    Public Function ParseDoubleInvariant(ByVal value As String) As Double
        Return Double.Parse(value, Globalization.NumberStyles.Number, Globalization.CultureInfo.InvariantCulture.NumberFormat)
    End Function

    ''' <summary>
    ''' Unlike ParseDoubleInvariant, this tests the text against the current culture's number
    ''' format. Calls to IsNumeric inside this module, such as the one in GetVersion, reach this
    ''' function.
    ''' </summary>
    Public Function IsNumeric(ByVal sText As String) As Boolean
        Dim ReturnValue As Double
        If Double.TryParse(sText, ReturnValue) Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Both values are set to the current time, so ElapsedTime on the pair reads 00:00:00 until the
    ''' end time is moved.
    ''' </summary>
    Friend Sub ResetTimeStamps(ByRef startDT As DateTime, ByRef endDT As DateTime)
        startDT = DateTime.Now
        endDT = DateTime.Now
    End Sub

    ''' <summary>
    ''' Reloads htServersToMonitor from ServiceMonitor.txt next to the executable, one server per
    ''' line. The table is cleared first, so a missing file leaves it empty and returns False after
    ''' a warning.
    ''' </summary>
    Friend Function ReadInServers() As Boolean
        Dim FullPath As String, strServers As String
        Try
            FullPath = My.Application.Info.DirectoryPath & "\ServiceMonitor.txt"

            htServersToMonitor.Clear()
            Dim srInFile As StreamReader

            If Not System.IO.File.Exists(FullPath) Then
                MessageBox.Show("File not found:" & FullPath & ControlChars.CrLf & _
                "Go to Tools\SQL Service Monitor\Configure to assign a server", "Warning", MessageBoxButtons.OK, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button1)
                Return False
            End If
            srInFile = New StreamReader(FullPath)
            If srInFile Is Nothing Then
                If Not srInFile Is Nothing Then
                    srInFile.Close()
                    srInFile.Dispose()
                End If
                Return False
            End If

            strServers = srInFile.ReadLine

            ' ReadLine returns Nothing at end of file, which ends the loop. A blank line is stored
            ' as an empty-string key.
            While Not strServers Is Nothing
                ' A repeated line is kept once, with the time of its first reading.
                If Not htServersToMonitor.ContainsKey(strServers) Then
                    htServersToMonitor.Add(strServers, Now.ToString)
                End If
                strServers = srInFile.ReadLine
            End While
            If Not srInFile Is Nothing Then
                ' End of file reached.  
                srInFile.Close()
                srInFile.Dispose()
            End If
            Return True
        Catch ex1 As System.IO.FileNotFoundException
            MessageBox.Show("File not found:" & ex1.InnerException.ToString, "Warning", MessageBoxButtons.OK, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button1)
            Return False

        Catch ex2 As System.IO.EndOfStreamException
            MessageBox.Show(ex2.InnerException.ToString, "Warning", MessageBoxButtons.OK, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button1)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Opens a file according to its extension. A .html file goes to the shell's default handler. A
    ''' .txt file is passed, quoted, to the program at strEditorPath after word wrap is switched
    ''' off. Other extensions and empty paths do nothing, and errors go to mxErrorHandler.
    ''' </summary>
    Friend Sub zProcessOpen(ByVal path As String)
        Try
            If path Is Nothing OrElse _
                 String.IsNullOrEmpty(path) = True Then
                Return
            End If
            Dim strArguments As String = String.Empty
            Dim strEditorPath As String = String.Empty
            Dim strExtention As String = String.Empty
            Dim fi As System.IO.FileInfo
            fi = New System.IO.FileInfo(path)

            strExtention = fi.Extension
            fi = Nothing
            ' LCase makes the match case-insensitive, so ".HTML" opens like ".html".
            Select Case LCase(strExtention)
                Case ".html"
                    System.Diagnostics.Process.Start(path)
                Case ".txt"
                    ' The quotes keep a path with spaces as one argument.
                    strArguments = ControlChars.Quote & path & ControlChars.Quote
                    strEditorPath = My.Application.Info.DirectoryPath

                    ' The program is started only when strEditorPath names an existing file. The
                    ' message about a missing editor appears only when strEditorPath is empty.
                    If My.Computer.FileSystem.FileExists(strEditorPath) Then
                        If Not strEditorPath Is Nothing Then
                            SetWordWrapOff()
                            System.Diagnostics.Process.Start(strEditorPath, strArguments)
                        End If
                    ElseIf strEditorPath Is Nothing OrElse strEditorPath.Length = 0 Then
                        If System.IO.File.Exists(strEditorPath) = False Then
                            MsgBox("Unable to find program that is associated with this file extension. Go to Edit\Options to define a default text editor", MsgBoxStyle.Exclamation, "Program Not Found")
                        End If
                    End If
            End Select
            strArguments = String.Empty
            strArguments = Nothing
            strEditorPath = String.Empty
            strEditorPath = Nothing
            strExtention = String.Empty
            strExtention = Nothing
            fi = Nothing
        Catch ex1 As IO.FileNotFoundException
            mxErrorHandler.ErrHandler(ex1, Reflection.MethodBase.GetCurrentMethod.Name)
        Catch ex As Exception
            mxErrorHandler.ErrHandler(ex, Reflection.MethodBase.GetCurrentMethod.Name)
        End Try
    End Sub

    ''' <summary>
    ''' Writes fWrap = 0 under the current user's Notepad settings key. Any failure is swallowed so
    ''' that opening the file goes on. This includes a missing key, because OpenSubKey then returns
    ''' Nothing and SetValue throws.
    ''' </summary>
    Friend Sub SetWordWrapOff()
        Try
            Dim R As Microsoft.Win32.RegistryKey = Registry.CurrentUser.OpenSubKey("Software\Microsoft\Notepad", True)
            R.SetValue("fWrap", 0)
            R.Close()
        Catch e As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Reads each script from Scripts\srv once into a module field. A missing file shows a message
    ''' and leaves that field empty; GetSQLVersion, for one, then returns 0 early.
    ''' </summary>
    Friend Sub LoadScripts()
        sSPIDQueryText = ReadSQLScript("GraphFinalValue.sql", "srv")
        sResourceBarScript = ReadSQLScript("ResourceBars.sql", "srv")
        sBubbleScript = ReadSQLScript("Bubbles.sql", "srv")
        sCPUScript = ReadSQLScript("cpuUsage.sql", "srv")
        sDBActivityScript = ReadSQLScript("DataBaseBusyPercent.sql", "srv")
        sUserConnScriptMain = ReadSQLScript("UserConnGrid.sql", "srv")
        sSQLVersionScript = ReadSQLScript("SQLVersionCheck.sql", "srv")
        sTooltipSQLVer = ReadSQLScript("sqlTooltipVersion.sql", "srv")
        getDBScript = ReadSQLScript("getDBlist.sql", "srv")

        PlanCacheScript = ReadSQLScript("PlanCache.sql", "srv")
    End Sub

    ''' <summary>
    ''' Folder of the running assembly. ReadSQLScript builds its script paths under it.
    ''' </summary>
    Friend sAppPath As String = System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location)

    ''' <summary>
    ''' Returns the whole text of Scripts\n\fiName under sAppPath, where n picks the subfolder, as
    ''' in ("cpuUsage.sql", "srv"). When the file is absent it shows a Stop message box and returns
    ''' an empty string.
    ''' </summary>
    Friend Function ReadSQLScript(ByVal fiName As String, ByVal n As String) As String
        Dim strScriptPath As String = String.Empty
        Dim sQueryText As String = String.Empty
        Try
            strScriptPath = sAppPath & "\Scripts\" & "\" & n & "\" & fiName

            If File.Exists(strScriptPath) Then
                Dim srScriptFile As StreamReader = New StreamReader(strScriptPath)
                sQueryText = srScriptFile.ReadToEnd()
                srScriptFile.Dispose()
                srScriptFile.Close()
                srScriptFile = Nothing
                Return sQueryText
            Else
                Dim mboptions As MessageBoxOptions = Common.GetMessageBoxOptions()
                MessageBox.Show("File " & strScriptPath & " not found", "File Error 7", MessageBoxButtons.OK, MessageBoxIcon.Stop, _
                 MessageBoxDefaultButton.Button1, mboptions)
                Return sQueryText
            End If
        Catch ex As FileNotFoundException
            mxErrorHandler.ErrHandler(ex, System.Reflection.MethodBase.GetCurrentMethod.Name)
            Return sQueryText
        End Try
    End Function

    ''' <summary>
    ''' Formats only the Hours, Minutes and Seconds parts of the span, so days are dropped: 25 hours
    ''' and 3 minutes reads "01:03:00 (hh:mm:ss)".
    ''' </summary>
    Friend Function ElapsedTime(ByVal mFinishTime As DateTime, ByVal mStartTime As DateTime) As String
        Dim ts As TimeSpan = mFinishTime.Subtract(mStartTime)

        Return ts.Hours.ToString("00", Globalization.CultureInfo.InvariantCulture) & ":" & _
                ts.Minutes.ToString("00", Globalization.CultureInfo.InvariantCulture) & ":" & _
                ts.Seconds.ToString("00", Globalization.CultureInfo.InvariantCulture) & " (hh:mm:ss)"
    End Function 'ElapsedTime

    ''' <summary>
    ''' Splits a second count into days, hours, minutes and seconds and joins them with suffixes
    ''' chosen by UpFormat. A value of 0 or any unknown value gives the "1d 1h 1m 1s" style, 1 gives
    ''' "1 day, 1:1:1", and 2 gives words in singular or plural. The day part is left out when it is
    ''' 0.
    ''' </summary>
    Friend Function Duration(ByVal TotalSeconds As Double, ByVal UpFormat As Integer) As String
        If UpFormat = Nothing Then
            UpFormat = 0
        End If
        Try
            ' Zero becomes 1, so Duration(0, 0) returns "0h 0m 1s".
            If TotalSeconds = Nothing OrElse TotalSeconds = 0 Then
                TotalSeconds = 1           'Just in case
            End If
            Dim Sec, Min, Hr, Day As Double
            Sec = Nothing
            Min = Nothing
            Hr = Nothing
            Day = Nothing
            Dim sDay, sHr, sMin, sSec As String
            sDay = String.Empty
            sHr = String.Empty
            sMin = String.Empty
            sSec = String.Empty
            ' Worked example for 90061 seconds: seconds are 90061 Mod 60 = 1, and minutes are
            ' (90061 \ 60) Mod 60 = 1501 Mod 60 = 1. Hours are (90061 \ 3600) Mod 24 = 25 Mod 24 =
            ' 1, and days are 25 \ 24 = 1. Round uses banker's rounding, so 90.5 becomes 90, and
            ' no part is zero-padded.
            Sec = CInt(Round(TotalSeconds) Mod 60) '                     Get number of seconds
            Min = CInt((Round(TotalSeconds) \ 60) Mod 60)  '           Get number of minutes
            Hr = CInt((Round(TotalSeconds) \ 3600) Mod 24) '           Get number of hours
            Day = CInt((Round(TotalSeconds) \ 3600) \ 24)  '           Get number of days
            Dim durResult As String
            Select Case UpFormat
                Case 0
                    sDay = "d "
                    sHr = "h "
                    sMin = "m "
                    sSec = "s"
                Case 1
                    If Day = 1 Then
                        sDay = " day, "
                    Else
                        sDay = " days, "
                    End If
                    sHr = ":"
                    sMin = ":"
                    sSec = String.Empty
                Case 2
                    If Day = 1 Then
                        sDay = " day "
                    Else
                        sDay = " days, "
                    End If
                    If Hr = 1 Then
                        sHr = "hr "
                    Else
                        sHr = "hrs "
                    End If
                    If Min = 1 Then
                        sMin = "min "
                    Else
                        sMin = "mins "
                    End If
                    If Sec = 1 Then
                        sSec = "sec "
                    Else
                        sSec = "secs"
                    End If
                Case Else
                    sDay = "d "
                    sHr = "h "
                    sMin = "m "
                    sSec = "s"
            End Select
            ' With Day at 0 and UpFormat 1, 3725 seconds gives "1:2:5".
            Select Case Day
                Case 0
                    durResult = CStr(Hr) & sHr & CStr(Min) & sMin & CStr(Sec) & sSec
                    Return durResult
                Case Else
                    durResult = CStr(Day) & sDay & CStr(Hr) & sHr & CStr(Min) & sMin & CStr(Sec) & sSec
                    Return durResult
            End Select
        Catch ex As NullReferenceException
            mxErrorHandler.ErrHandler(ex, System.Reflection.MethodBase.GetCurrentMethod.Name)
        Catch ex1 As System.AccessViolationException
            mxErrorHandler.ErrHandler(ex1, System.Reflection.MethodBase.GetCurrentMethod.Name)
        Catch ex2 As System.IO.IOException
            mxErrorHandler.ErrHandler(ex2, System.Reflection.MethodBase.GetCurrentMethod.Name)
        End Try
    End Function 'Duration

    ''' <summary>
    ''' Labels a value by band: up to 847.99 is Low, 848 to 1254.99 is Moderate, 1255 to 2541 is
    ''' High, and above 2541.01 is Heavy, so 1000 gives "(Moderate)". Zero, negatives and Nothing
    ''' return "0" instead of a label. A value between bands, such as 2541.005, matches no Case and
    ''' returns an empty string.
    ''' </summary>
    Friend Function RUC_Scale(ByVal dblVal As Double) As String
        Try
            If dblVal = Nothing OrElse dblVal <= 0 Then
                Return "0"
            End If

            ' Round-trips the value through invariant text, so the Select compares a value parsed
            ' without the user's number format.
            dblVal = ParseDoubleInvariant(dblVal.ToString(Globalization.CultureInfo.InvariantCulture))
            Dim sRUCs As String = String.Empty

            Select Case dblVal
                Case 0
                    sRUCs = "(Low)"
                Case 0.01 To 847.99
                    sRUCs = "(Low)"
                Case 848.0 To 1254.99
                    sRUCs = "(Moderate)"
                Case 1255.0 To 2541
                    sRUCs = "(High)"
                Case Is > 2541.01
                    sRUCs = "(Heavy)"
                Case Else
            End Select
            Return sRUCs
        Catch ex As System.DivideByZeroException
            Return "0"
        End Try

    End Function

    ''' <summary>
    ''' Fills workSet through a SqlDataAdapter, putting the result in a table named sQueryName and
    ''' applying FixAppConnectionName and iGlobalTimeOut. It returns workSet on success. It returns
    ''' Nothing on an empty argument, after a message, and on any error. The adapter opens and
    ''' closes the connection itself during Fill.
    ''' </summary>
    Friend Function ExecuteTheDamnQuery(ByVal sQueryName As String, ByVal Qstr As String, ByVal connectionString As String, ByRef workSet As DataSet, ByVal featureTtile As String, ByVal tabGUID As String) As DataSet
        If sQueryName Is Nothing OrElse sQueryName.Length <= 0 Then
            MessageBox.Show("Query Name=NULL", "Param Error", MessageBoxButtons.OK, MessageBoxIcon.Stop, MessageBoxDefaultButton.Button1, GetMessageBoxOptions)
            Return Nothing
        End If
        If Qstr Is Nothing OrElse Qstr.Length <= 0 Then
            MessageBox.Show("Query=NULL", "Param Error", MessageBoxButtons.OK, MessageBoxIcon.Stop, MessageBoxDefaultButton.Button1, GetMessageBoxOptions)
            Return Nothing
        End If
        If connectionString Is Nothing OrElse connectionString.Length <= 0 Then
            MessageBox.Show("Connection String=NULL", "Param Error", MessageBoxButtons.OK, MessageBoxIcon.Stop, MessageBoxDefaultButton.Button1, GetMessageBoxOptions)
            Return Nothing
        End If
        Dim myAdaper As SqlDataAdapter = New SqlDataAdapter()

        Dim myQuery As SqlCommand = New SqlCommand(Qstr)
        Dim myConnection As SqlConnection = New SqlConnection()

        ' Cleared before the Try, so a non-Nothing value after return belongs to this call.
        GlobalSqlException = Nothing

        Try
            ErrCode = 0

            ' The invariant locale keeps comparisons and formatting in the filled tables
            ' independent of the user's culture.
            workSet.Locale = System.Globalization.CultureInfo.InvariantCulture

            myConnection.ConnectionString = FixAppConnectionName(connectionString)

            myQuery.CommandTimeout = iGlobalTimeOut

            myQuery.CommandType = CommandType.Text

            myAdaper.SelectCommand = myQuery

            myAdaper.SelectCommand.Connection = myConnection

            ' Rows from an earlier fill are removed first. Existing tables stay, and Fill adds its
            ' rows to the table named sQueryName.
            workSet.Clear()

            ' Lets the UI process pending messages before the blocking Fill.
            System.Windows.Forms.Application.DoEvents()

            myAdaper.Fill(workSet, sQueryName)

            Return workSet

        Catch expE As System.Data.SqlClient.SqlException

            GlobalSqlException = expE

            ErrCode = 198

            ' ErrCode stays 198 unless a case changes it. Error numbers 170, 911, 18456 and any
            ' unlisted number set 170, and 233 sets 233. Numbers 446, 15009, 53 and 17142 keep
            ' 198. Only 170 and 911 show a message box.
            Select Case expE.Number
                Case 170
                    MessageBox.Show(expE.Message, "Script Error 170", MessageBoxButtons.OK, MessageBoxIcon.Stop, MessageBoxDefaultButton.Button1, GetMessageBoxOptions)
                    ErrCode = 170
                    mxErrorHandler.ErrHandler(expE, System.Reflection.MethodBase.GetCurrentMethod.Name)
                    Return Nothing

                Case 911
                    MessageBox.Show(expE.Message, "Script Error 911", MessageBoxButtons.OK, MessageBoxIcon.Stop, MessageBoxDefaultButton.Button1, GetMessageBoxOptions)
                    ErrCode = 170
                    mxErrorHandler.ErrHandler(expE, System.Reflection.MethodBase.GetCurrentMethod.Name)
                    Return Nothing

                Case 233
                    ErrCode = 233
                    mxErrorHandler.ErrHandler(expE, System.Reflection.MethodBase.GetCurrentMethod.Name)
                    Return Nothing

                ' err446 limits logging of error 446 to the first occurrence. Once the flag is
                ' True, later 446 errors return Nothing without a log entry.
                Case 446
                    If Not err446 Then
                        mxErrorHandler.ErrHandler(expE, System.Reflection.MethodBase.GetCurrentMethod.Name)
                        err446 = True
                    End If
                    Return Nothing

                Case 15009
                    mxErrorHandler.ErrHandler(expE, System.Reflection.MethodBase.GetCurrentMethod.Name)
                    Return Nothing

                Case 18456
                    ErrCode = 170
                    mxErrorHandler.ErrHandler(expE, System.Reflection.MethodBase.GetCurrentMethod.Name)
                    Return Nothing

                Case 53
                    mxErrorHandler.ErrHandler(expE, System.Reflection.MethodBase.GetCurrentMethod.Name)
                    Return Nothing

                ' This case has no Return, so control leaves the Try and the function ends. A
                ' Visual Basic Function that ends without a value returns Nothing.
                Case 17142
                    mxErrorHandler.ErrHandler(expE, System.Reflection.MethodBase.GetCurrentMethod.Name)
                Case Else
                    ErrCode = 170

                    mxErrorHandler.ErrHandler(expE, System.Reflection.MethodBase.GetCurrentMethod.Name)
                    Return Nothing
            End Select

        Catch exe1 As InvalidOperationException
            mxErrorHandler.ErrHandler(exe1, System.Reflection.MethodBase.GetCurrentMethod.Name)
            Return Nothing

        Catch ex As Exception
            mxErrorHandler.ErrHandler(ex, System.Reflection.MethodBase.GetCurrentMethod.Name)
            Return Nothing
        Finally
            If Not myAdaper Is Nothing Then
                myAdaper.Dispose()
            End If
            If Not myQuery Is Nothing Then
                myQuery.Dispose()
            End If
            If Not myConnection Is Nothing Then
                myConnection.Close()
                myConnection.Dispose()
            End If
            If Not workSet Is Nothing Then
                workSet.Dispose()
            End If
        End Try
    End Function

    ''' <summary>
    ''' Returns table iWhichTable, or Nothing when there is no DataSet or it has no tables. An index
    ''' past the last table is not checked here.
    ''' </summary>
    Friend Function GetTableFromDataSetByNumber(ByVal ds As DataSet, ByVal iWhichTable As Integer) As DataTable
        If Not ds Is Nothing Then
            If Not ds.Tables Is Nothing Then
                If ds.Tables.Count > 0 Then
                    Return ds.Tables(iWhichTable)
                Else
                    Return Nothing
                End If
            Else
                Return Nothing
            End If
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Runs a query through a data reader and returns a new DataSet with one table per result set,
    ''' also stored in workSet. GlobalSqlException is cleared on entry and holds this query's
    ''' SqlException, if any, afterwards.
    ''' </summary>
    Friend Function ReadData(ByVal sQueryName As String, ByVal queryString As String, ByVal connectionString As String, ByRef workSet As DataSet, ByVal featureTtile As String, ByVal tabGUID As String) As DataSet
        If sQueryName Is Nothing OrElse sQueryName.Length <= 0 Then
            MessageBox.Show("Query Name=NULL", "Param Error", _
         MessageBoxButtons.OK, MessageBoxIcon.Stop, _
          MessageBoxDefaultButton.Button1, GetMessageBoxOptions)
            Return Nothing
        End If

        If queryString Is Nothing OrElse queryString.Length <= 0 Then
            MessageBox.Show("Query=NULL", "Param Error", _
         MessageBoxButtons.OK, MessageBoxIcon.Stop, _
          MessageBoxDefaultButton.Button1, GetMessageBoxOptions)
            Return Nothing
        End If
        If connectionString Is Nothing OrElse connectionString.Length <= 0 Then
            MessageBox.Show("Connection String=NULL", "Param Error", _
         MessageBoxButtons.OK, MessageBoxIcon.Stop, _
          MessageBoxDefaultButton.Button1, GetMessageBoxOptions)
            Return Nothing
        End If
        Dim workConnection As SqlConnection
        Dim workCommand As SqlCommand
        Dim workDataReader As SqlDataReader

        ' Cleared first, as in ExecuteTheDamnQuery, so an error left by an earlier query is not
        ' taken for this one's.
        GlobalSqlException = Nothing

        Try
            ' Unlike in ExecuteTheDamnQuery, the connection string is used as given, without
            ' FixAppConnectionName.
            workConnection = New SqlConnection(connectionString)
            Try
                workCommand = New SqlCommand(queryString, workConnection)
                workCommand.CommandTimeout = iGlobalTimeOut
                workConnection.Open()
                workDataReader = _
               workCommand.ExecuteReader(CommandBehavior.CloseConnection)
                ' Copy gives workSet a separate DataSet holding the same tables and rows as the
                ' converted one.
                workSet = convertDataReaderToDataSet(workDataReader).Copy()
                workDataReader.Close()
            Finally
                If Not workConnection Is Nothing Then
                    workConnection.Dispose()
                End If
            End Try
            Return workSet
        Catch threadAbortException As System.Threading.ThreadAbortException
            ' ResetAbort cancels the pending abort so the thread keeps running. The function then
            ' ends and returns Nothing.
            System.Threading.Thread.ResetAbort()

        Catch expE As System.Data.SqlClient.SqlException
            GlobalSqlException = expE

            ErrCode = 198

            ' Error numbers map to ErrCode, message boxes and logging exactly as in
            ' ExecuteTheDamnQuery.
            Select Case expE.Number
                Case 170
                    MessageBox.Show(expE.Message, "Script Error 170", MessageBoxButtons.OK, MessageBoxIcon.Stop, MessageBoxDefaultButton.Button1, GetMessageBoxOptions)
                    ErrCode = 170
                    mxErrorHandler.ErrHandler(expE, System.Reflection.MethodBase.GetCurrentMethod.Name)
                    Return Nothing

                Case 911
                    MessageBox.Show(expE.Message, "Script Error 911", MessageBoxButtons.OK, MessageBoxIcon.Stop, MessageBoxDefaultButton.Button1, GetMessageBoxOptions)
                    ErrCode = 170
                    mxErrorHandler.ErrHandler(expE, System.Reflection.MethodBase.GetCurrentMethod.Name)
                    Return Nothing

                Case 233
                    ErrCode = 233
                    mxErrorHandler.ErrHandler(expE, System.Reflection.MethodBase.GetCurrentMethod.Name)
                    Return Nothing

                Case 446
                    If Not err446 Then
                        mxErrorHandler.ErrHandler(expE, System.Reflection.MethodBase.GetCurrentMethod.Name)
                        err446 = True
                    End If
                    Return Nothing

                Case 15009
                    mxErrorHandler.ErrHandler(expE, System.Reflection.MethodBase.GetCurrentMethod.Name)
                    Return Nothing

                Case 18456
                    ErrCode = 170
                    mxErrorHandler.ErrHandler(expE, System.Reflection.MethodBase.GetCurrentMethod.Name)
                    Return Nothing

                Case 53

                    mxErrorHandler.ErrHandler(expE, System.Reflection.MethodBase.GetCurrentMethod.Name)
                    Return Nothing

                Case 17142
                    mxErrorHandler.ErrHandler(expE, System.Reflection.MethodBase.GetCurrentMethod.Name)
                Case Else
                    ErrCode = 170

                    mxErrorHandler.ErrHandler(expE, System.Reflection.MethodBase.GetCurrentMethod.Name)
                    Return Nothing
            End Select

        Catch exe1 As InvalidOperationException
            mxErrorHandler.ErrHandler(exe1, System.Reflection.MethodBase.GetCurrentMethod.Name)
            Return Nothing

        Catch ex As Exception
            mxErrorHandler.ErrHandler(ex, System.Reflection.MethodBase.GetCurrentMethod.Name)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Builds one DataTable per result set: columns come from GetSchemaTable with each column's
    ''' name and type, then rows are copied by ordinal. A result with no schema becomes a one-column
    ''' RowsAffected table holding reader.RecordsAffected. The Do ... Loop While form runs the body
    ''' before NextResult is called, so the first result set is always read.
    ''' </summary>
    Private Function convertDataReaderToDataSet( _
        ByVal reader As SqlDataReader) As DataSet

        If reader Is Nothing Then
            Return Nothing
        End If
        Dim workSet As New DataSet
        Dim valueName As String
        Dim workColumn As DataColumn
        Dim tableRow As DataRow
        Dim schemaRow As DataRow
        Dim workTable As DataTable
        Dim schemaTable As DataTable

        Do
            ' Read the schema for each result set.  
            schemaTable = reader.GetSchemaTable

            workTable = New DataTable

            If Not schemaTable Is Nothing Then

                For RowCount As Integer = 0 To schemaTable.Rows.Count - 1

                    schemaRow = schemaTable.Rows(RowCount)

                    valueName = _
                    DirectCast(schemaRow("ColumnName"), String)
                    workColumn = New DataColumn(valueName, _
                                (CType(schemaRow("DataType"), Type)))
                    ' Two result columns with the same name make Columns.Add throw
                    ' DuplicateNameException, which ReadData's general handler turns into Nothing.
                    workTable.Columns.Add(workColumn)
                Next

                workSet.Tables.Add(workTable)

                Do While reader.Read()
                    tableRow = workTable.NewRow

                    For colCount As Integer = 0 To reader.FieldCount - 1

                        ' The columns were added in schema-row order, so reader ordinal colCount
                        ' lines up with table column colCount.
                        tableRow(colCount) = reader.GetValue(colCount)
                    Next
                    workTable.Rows.Add(tableRow)
                Loop
            Else

                ' Accounts for stored procedure returns
                workColumn = New DataColumn("RowsAffected")

                workTable.Columns.Add(workColumn)

                workSet.Tables.Add(workTable)

                tableRow = workTable.NewRow

                tableRow(0) = reader.RecordsAffected

                workTable.Rows.Add(tableRow)

            End If
        Loop While reader.NextResult()

        Return workSet
    End Function

    ''' <summary>
    ''' Right-to-left UI cultures get RightAlign and RtlReading so message boxes read correctly;
    ''' other cultures get no options. The result is also kept in localizedOptions.
    ''' </summary>
    Friend Function GetMessageBoxOptions() As MessageBoxOptions
        If System.Globalization.CultureInfo.CurrentUICulture.TextInfo.IsRightToLeft = True Then
            localizedOptions = (MessageBoxOptions.RightAlign Or _
                            MessageBoxOptions.RtlReading)
        Else
            localizedOptions = CType(0, MessageBoxOptions)
        End If
        Return localizedOptions
    End Function

    ''' <summary>
    ''' Hands a path to the shell. The path is lower-cased and its spaces become %20 before
    ''' Process.Start, so C:\My Report.html becomes c:\my%20report.html.
    ''' </summary>
    Friend Sub ProcessOpen(ByVal SavePath As String)
        Try
            If String.Compare(SavePath, "", StringComparison.OrdinalIgnoreCase) = 0 Then
                MessageBox.Show("ProcessOpen: File path is empty", "Param Error", MessageBoxButtons.OK, MessageBoxIcon.Stop, MessageBoxDefaultButton.Button1, GetMessageBoxOptions)
                Return
            End If
            If File.Exists(SavePath) Then
                File.Delete(SavePath)
            End If
            SavePath = SavePath.ToLowerInvariant
            SavePath = Regex.Replace(SavePath, " ", "%20")
            If Not SavePath Is Nothing Then
                Process.Start(SavePath)
            End If
        Catch ex1 As System.IO.FileNotFoundException
            mxErrorHandler.ErrHandler(ex1, System.Reflection.MethodBase.GetCurrentMethod.Name)
        Catch ex2 As System.IO.IOException
            mxErrorHandler.ErrHandler(ex2, System.Reflection.MethodBase.GetCurrentMethod.Name)
        Catch ex3 As System.ComponentModel.Win32Exception
            ' No program opens the file (no browser on the machine); the report stays in tempbin.
            mxErrorHandler.ErrHandler(ex3, System.Reflection.MethodBase.GetCurrentMethod.Name)
        End Try
    End Sub

    ''' <summary>
    ''' Scales a positive value to about two leading digits. Values from 1 to 100 are just rounded.
    ''' Above 100, the value is divided by 1 followed by (length of its invariant text - 2) zeros.
    ''' So 150 (length 3) gives 150 / 10 = 15, 5000 gives 5000 / 100 = 50, and 12345 gives 12345 /
    ''' 1000 = 12.
    ''' </summary>
    Friend Function FixVal(ByVal new_value As Double) As Integer

        Dim holderString, holderString2 As String
        Dim appendNumber As String
        Dim holderNumeric As Double
        Dim lngth As Integer
        Try
            holderString = String.Empty
            holderNumeric = 0
            ' A value strictly between 0 and 1 matches no Case, so the function ends and returns
            ' 0.
            Select Case new_value
                Case Is <= 0
                    Return 0
                Case 1 To 100
                    ' Round and CInt both use banker's rounding, so 12.5 becomes 12.
                    Return CInt(Round(new_value, 0))
                Case Is > 100
                    holderString2 = new_value.ToString(System.Globalization.CultureInfo.InvariantCulture)
                    ' The decimal point counts in the length. For example, 100.5 has length 5, so
                    ' it is divided by 1000 and gives 0.
                    lngth = holderString2.Length - 2
                    If lngth > 2 Then
                        appendNumber = New String("0"c, lngth)
                        holderString = "1" & appendNumber
                        holderNumeric = new_value / CLng(holderString)
                        ' A quotient of 101 or more falls back to dividing the value by 10.
                        If holderNumeric < 101 Then
                            Return CInt(Round(holderNumeric, 0))
                        Else
                            holderNumeric = new_value / 10
                            Return CInt(holderNumeric)
                        End If
                    ElseIf lngth = 2 Then
                        holderNumeric = new_value / 100 '10^2
                        Return CInt(holderNumeric)
                    ElseIf lngth = 1 Then
                        holderNumeric = new_value / 10
                        Return CInt(holderNumeric)
                    ElseIf lngth = 0 Then
                        Return 0
                    End If
            End Select
        Catch ex As System.DivideByZeroException
            mxErrorHandler.ErrHandler(ex, System.Reflection.MethodBase.GetCurrentMethod.Name)
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' Reads the major version from a name such as "mytempserver_new (SQL-9.00.3239)": it takes the
    ''' text between the first dash after the last "(" and the next dot, here "9", so a dash or dot
    ''' in the name itself does not count. Returns 0 for Nothing, for a dash or dot at position 0,
    ''' and for text that is not a positive number. Non-numeric text makes CInt throw, since And
    ''' evaluates both sides, and the general handler then returns 0.
    ''' </summary>
    Friend Function GetVersion(ByVal Server As String) As Integer
        'Assume \r and \n already removed
        Dim iDash, iDot As Integer
        Dim holderString As String
        Dim numericVal As Integer
        Try
            'Get version for 2000 servers
            'mytempserver_new (SQL-9.00.3239) NOTE 9 for 2005, 7 for SQL2000
            If Server Is Nothing Then
                Return 0
            End If
            numericVal = 0

            ' With no "(", LastIndexOf gives -1, so the search starts at 0 and the first dash
            ' anywhere is used.
            iDash = Server.IndexOf("-", Math.Max(0, Server.LastIndexOf("(")), StringComparison.OrdinalIgnoreCase)

            If iDash = 0 Then
                Return 0
            End If

            ' When no dash is found, iDash is -1, so the version text runs from the start up to
            ' the first dot; "9.00" gives 9. With no dot, Substring gets a negative length and
            ' throws, and the general handler returns 0.
            iDot = Server.IndexOf(".", Math.Max(0, iDash), StringComparison.OrdinalIgnoreCase)

            If iDot = 0 Then
                Return 0
            End If

            holderString = Server.Substring(iDash + 1, iDot - iDash - 1)

            If IsNumeric(holderString) And CInt(holderString) > 0 Then
                numericVal = CInt(holderString)
            End If
            Return numericVal
        Catch ex As System.DivideByZeroException
            mxErrorHandler.ErrHandler(ex, System.Reflection.MethodBase.GetCurrentMethod.Name)
            Return 0
        Catch ex1 As System.IndexOutOfRangeException
            mxErrorHandler.ErrHandler(ex1, System.Reflection.MethodBase.GetCurrentMethod.Name)
            ' Nothing converts to 0 for an Integer result.
            Return Nothing
        Catch ex3 As Exception
            mxErrorHandler.ErrHandler(ex3, System.Reflection.MethodBase.GetCurrentMethod.Name)
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' Returns the server name before the first "(", trimmed, so "srv01 (SQL-9.00.3239)" gives
    ''' "srv01". Without a "(", or with "(" at position 0, the result is empty. If a second "("
    ''' follows the first, iParen moves past it and that "(" stays in the result. Empty input is
    ''' logged and gives "".
    ''' </summary>
    Friend Function StripVersion(ByVal Server As String) As String
        'Get version for 2000 servers
        'mytempserver_new (SQL-9.00.3239) NOTE 9 for 2005, 7 for SQL2000
        Try
            If String.IsNullOrEmpty(Server) Then
                mxErrorHandler.WriteToErrorLog("StripVersion.Server is nothing")
                Return ""
            End If
            Dim retVal As String = ""

            Dim iParen As Integer
            Dim subStr As String
            iParen = Server.IndexOf("(", StringComparison.OrdinalIgnoreCase)
            subStr = Server.Substring(iParen + 1, 1)
            If String.Compare(subStr, "(", StringComparison.OrdinalIgnoreCase) = 0 Then
                iParen += 1
            End If

            If iParen > 0 Then
                retVal = Server.Substring(0, iParen) ' returns only server name
            End If
            Return retVal.Trim
        Catch ex As IndexOutOfRangeException
            mxErrorHandler.ErrHandler(ex, System.Reflection.MethodBase.GetCurrentMethod.Name)
        End Try
    End Function

    ''' <summary>
    ''' Runs sTooltipSQLVer through ReadData and returns the first column of the last row as text.
    ''' "200" means the query raised a SqlException, and "" means empty input or no DataSet.
    ''' </summary>
    Friend Function RetrieveSQLVersion(ByVal sConnectionString As String) As String
        If sConnectionString Is Nothing OrElse sConnectionString.Length = 0 Then
            Return ""
        End If
        Dim ds As DataSet
        Try
            Dim rowsCount As String = String.Empty
            Dim r As DataRow
            ds = New DataSet("ver")
            ds.Locale = Globalization.CultureInfo.InvariantCulture

            ' ReadData both replaces ds through ByRef and returns it. The assignment keeps the
            ' returned value, which is Nothing on failure.
            ds = ReadData("ver", sTooltipSQLVer, _
                        sConnectionString, ds, "", "")

            ' Cleared right after it is read, so the error does not linger for other code.
            If Not GlobalSqlException Is Nothing Then
                GlobalSqlException = Nothing
                Return "200"
            End If

            If ds Is Nothing Then
                If Not ds Is Nothing Then
                    ds.Dispose()
                    ds = Nothing
                End If
                Return ""
            End If

            ' Each row overwrites rowsCount, so only the last row's value is returned.
            For Each r In ds.Tables(0).Rows
                rowsCount = r.Item(0).ToString
            Next

            Return rowsCount
        Catch ex As NullReferenceException
            mxErrorHandler.ErrHandler(ex, System.Reflection.MethodBase.GetCurrentMethod.Name)
            Return String.Empty

        Finally
            ' Runs on every path, disposing ds after its value has been copied into a string.
            If Not ds Is Nothing Then
                ds.Dispose()
                ds = Nothing
            End If
        End Try
    End Function

    ''' <summary>
    ''' Runs sSQLVersionScript and returns the first column of the last row as an Integer. It
    ''' returns -200 for a SqlException and -1 for any other exception, such as text CInt cannot
    ''' convert. It returns 0 for no rows, no DataSet, or a missing connection string or script,
    ''' since Nothing is 0 for an Integer.
    ''' </summary>
    Friend Function GetSQLVersion(ByVal sConnectionString As String) As Integer
        If String.IsNullOrEmpty(sConnectionString) Then
            mxErrorHandler.WriteToErrorLog("GetSQLVersion.sConnectionString is nothing")
            Return Nothing
        End If
        If String.IsNullOrEmpty(sSQLVersionScript) Then
            mxErrorHandler.WriteToErrorLog("GetSQLVersion.sSQLVersionScript is nothing")
            Return Nothing
        End If

        Dim ds As DataSet = New DataSet
        ds.Locale = Globalization.CultureInfo.InvariantCulture

        Try
            Dim rowsCount As String = String.Empty
            Dim drv As DataRow
            ds = ReadData("checkSQLversion", sSQLVersionScript, _
                          sConnectionString, ds, "", "")

            If Not GlobalSqlException Is Nothing Then
                GlobalSqlException = Nothing
                Return -200
            End If

            If Not ds Is Nothing Then
                For Each drv In ds.Tables(0).Rows
                    rowsCount = drv.Item(0).ToString
                Next
                If rowsCount.Length > 0 Then
                    ' For example, a value of "9" returns 9.
                    Return CInt(rowsCount)
                Else
                    Return 0
                End If
            Else
                Return 0
            End If

        Catch ex As ArgumentException
            mxErrorHandler.ErrHandler(ex, System.Reflection.MethodBase.GetCurrentMethod.Name)
            Return -1

        Catch ex1 As NullReferenceException
            mxErrorHandler.ErrHandler(ex1, System.Reflection.MethodBase.GetCurrentMethod.Name)
            Return -1

        Catch ex2 As AccessViolationException
            mxErrorHandler.ErrHandler(ex2, System.Reflection.MethodBase.GetCurrentMethod.Name)
            Return -1

        Catch ex3 As Exception
            mxErrorHandler.ErrHandler(ex3, System.Reflection.MethodBase.GetCurrentMethod.Name)
            Return -1

        Finally
            If Not ds Is Nothing Then
                ds.Dispose()
                ds = Nothing
            End If
        End Try
    End Function 'GetSQLVersion

    ''' <summary>
    ''' Builds command text from KillSPID.sql by replacing every "?" with the spid, so 53 turns each
    ''' "?" into "53". The script is read from disk on each call. A spid of 0 or less returns a
    ''' fixed SELECT instead.
    ''' </summary>
    Friend Function KillSPID(ByVal spid As Integer) As String

        If spid <= 0 Then
            Return "Select 'Input param is null'"
        End If

        Dim sItem As String = spid.ToString(System.Globalization.CultureInfo.InvariantCulture)
        Dim sKillSPID As String = ReadSQLScript("KillSPID.sql", "srv")

        ' The pattern \? matches a literal question mark, since ? alone is a regex quantifier.
        sKillSPID = Regex.Replace(sKillSPID, "\?", sItem)

        Return sKillSPID
    End Function

    ''' <summary>
    ''' Makes the Application Name in a connection string match AppConnName as last read by
    ''' ReadRegSetParams. Parts are split on ";", and scanning stops at the first part with no "="
    ''' after position 0, such as the empty part after a trailing ";". A string without an
    ''' Application Name comes back unchanged.
    ''' </summary>
    Friend Function FixAppConnectionName(ByVal connStr As String) As String
        If String.IsNullOrEmpty(connStr) Then
            mxErrorHandler.WriteToErrorLog("FixAppConnectionName.connStr is nothing")
            Return ""
        End If

        Dim regOptions As RegexOptions = RegexOptions.ExplicitCapture Or RegexOptions.IgnorePatternWhitespace

        Dim appName As String = ""
        Dim idx As Integer = 0
        Dim connStringResult As String = connStr
        Dim workerStr As String = String.Empty
        For Each connPart As String In Regex.Split(connStr, ";")
            idx = connPart.IndexOf("=")
            If idx <= 0 Then
                Exit For
            End If
            ' Mid is 1-based, so Mid(part, 1, idx) takes the idx characters before "=". The key
            ' must match "Application Name" exactly apart from case, with no surrounding spaces.
            workerStr = Mid(connPart, 1, idx)
            If String.IsNullOrEmpty(workerStr) Then
                mxErrorHandler.WriteToErrorLog("FixAppConnectionName.WorkerStr is nothing")
            End If
            If (String.Compare(workerStr, "Application Name", StringComparison.OrdinalIgnoreCase) = 0) Then
                ' Takes the value after "=": for "Application Name=Foo", idx is 16, so Mid(part,
                ' 18, 4) gives "Foo".
                appName = Mid(connPart, CInt(idx + 2), connPart.Length - idx)

                If String.Compare(appName, AppConnName, StringComparison.OrdinalIgnoreCase) <> 0 Then
                    ' Regex.Escape makes the old name literal. Every occurrence anywhere in
                    ' connStr is replaced, not only the value part.
                    connStringResult = Regex.Replace(connStr, Regex.Escape(appName), AppConnName, regOptions)
                    Exit For
                End If
            End If
            workerStr = ""
        Next
        Return connStringResult
    End Function

    ''' <summary>
    ''' Stores the value as text under the options key, where ReadNeverShowDialogRegVal reads it
    ''' back.
    ''' </summary>
    Friend Sub SaveNeverShowDialogRegVal(ByVal val As Integer)
        Try
            My.Computer.Registry.SetValue( _
          "HKEY_LOCAL_MACHINE\Software\AlveDex\SQL SPY 6\options", "neverShow", val.ToString)
        Catch ex As Exception
            mxErrorHandler.ErrHandler(ex, System.Reflection.MethodBase.GetCurrentMethod.Name)
        End Try

    End Sub

    ''' <summary>
    ''' Returns the stored integer, or 0 when the value is absent (default "0") or empty. Text CInt
    ''' cannot convert is logged, and the function ends returning 0.
    ''' </summary>
    Friend Function ReadNeverShowDialogRegVal() As Integer
        Try
            Dim sresult As String = CStr(My.Computer.Registry.GetValue( _
            "HKEY_LOCAL_MACHINE\Software\AlveDex\SQL SPY 6\options", "neverShow", _
            "0"))

            If String.IsNullOrEmpty(sresult) Then
                Return Nothing
            End If
            Return CInt(sresult)
        Catch ex As Exception
            mxErrorHandler.ErrHandler(ex, System.Reflection.MethodBase.GetCurrentMethod.Name)
        End Try
    End Function

    Sub ForceGarbageCollection()
        System.GC.Collect()
        System.GC.WaitForPendingFinalizers()
        ' The second Collect reclaims objects whose finalizers ran during
        ' WaitForPendingFinalizers.
        System.GC.Collect()
    End Sub

    ''' <summary>
    ''' Visual Basic array bounds are inclusive, so this holds 151 entries, indexes 0 to 150.
    ''' </summary>
    Friend cColorArray(150) As Color

    ''' <summary>
    ''' Runs script through ExecuteTheDamnQuery and turns the first column of the first row into a
    ''' small Integer with FixVal, so a result of 12345 gives 12. DBNull, empty text, no DataSet or
    ''' no tables give 0. Errors are logged and also give 0.
    ''' </summary>
    Friend Function GlobalGetFinalValue(ByVal sConnectionString As String, ByVal GUID As String, _
                            ByVal script As String, ByVal title As String) As Integer

        Dim ds As DataSet = New DataSet
        Dim Result As Integer = 0
        Dim strResult As String = ""

        Try
            ds = ExecuteTheDamnQuery("GetFinalValue", script.ToString, sConnectionString, New DataSet, title, GUID.ToString)

            If Not ds Is Nothing Then
                If Not ds.Tables Is Nothing Then
                    If ds.Tables.Count > 0 Then

                        ' When there are tables but no rows, Rows(0) throws and the general
                        ' handler returns 0.
                        If IsDBNull(ds.Tables(0).Rows(0)(0)) OrElse ds.Tables(0).Rows(0)(0) Is Nothing Then
                            Return Nothing
                        End If

                        strResult = CStr(ds.Tables(0).Rows(0)(0))
                        If IsDBNull(strResult) OrElse strResult Is Nothing OrElse strResult.Length = 0 Then
                            Return Nothing
                        End If

                        ' For example, "5000" gives FixVal(5000) = 50.
                        Dim iResult As Integer = FixVal(CDbl(strResult))

                        strResult = iResult.ToString(System.Globalization.CultureInfo.InvariantCulture)

                        If Not strResult Is Nothing And strResult.Length > 0 And IsNumeric(strResult) Then
                            Dim ires As Integer
                            If (Not Integer.TryParse(strResult, ires)) Then
                                Return Nothing
                            Else
                                Result = CInt(strResult)
                            End If

                        Else
                            Return Nothing
                        End If
                    End If
                End If
            End If

            If Not ds Is Nothing Then
                ds.Dispose()
            End If
            Return Result

        Catch expE As System.Data.SqlClient.SqlException
            ' Logs the exception and clears GlobalSqlException before returning 0.
            GlobalSqlException = expE
            If Not GlobalSqlException Is Nothing Then
                mxErrorHandler.ErrHandler(expE, System.Reflection.MethodBase.GetCurrentMethod.Name)
                GlobalSqlException = Nothing
                Return Nothing
            Else
                Return Nothing
            End If

        Catch ex As Exception
            mxErrorHandler.ErrHandler(ex, System.Reflection.MethodBase.GetCurrentMethod.Name)
            Return Nothing
        End Try
    End Function

End Module
