Imports ComponentFactory.Krypton.Toolkit
Imports Dramevio

' Jobs 12, 13, 15 and the theme part of 16: Preferences, the theme combo (saved on exit, back at start),
' About and Help -> Visit web site; then the rules they rest on.
Public Class PreferencesTests
    Implements IDisposable

    ''' <summary>The program's options key (under HKLM), found where the program itself writes: the
    ''' test registry is a fresh folder that holds nothing else.</summary>
    Private Shared ReadOnly OptionsPath As String = FindOptionsPath()
    ''' <summary>
    ''' Registry.GetValue and SetValue take a full key name that begins with the root hive, whereas
    ''' the LocalMachine.OpenSubKey and DeleteSubKeyTree calls take a path relative to HKLM, so the
    ''' two forms are kept side by side.
    ''' </summary>
    Private Shared ReadOnly Key As String = "HKEY_LOCAL_MACHINE\" & OptionsPath

    ''' <summary>
    ''' Runs once, as the initialiser of a shared field. It scans every Software\vendor\product pair
    ''' for an "options" subkey that holds a neverShow value. Single throws if no pair or more than
    ''' one pair matches, so the search depends on the test registry holding only this program's
    ''' keys.
    ''' </summary>
    Private Shared Function FindOptionsPath() As String
        ' The query below looks for a neverShow value, so the program is first made to write one
        ' through its own code.
        Common.SaveNeverShowDialogRegVal(0)
        Dim sw = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("Software")
        ' The null-conditional ?. skips product keys that have no options subkey, instead of
        ' throwing on them.
        Return (From v In sw.GetSubKeyNames(), p In sw.OpenSubKey(v).GetSubKeyNames()
                Let k = "Software\" & v & "\" & p & "\options"
                Where Microsoft.Win32.Registry.LocalMachine.OpenSubKey(k)?.GetValue("neverShow") IsNot Nothing Select k).Single()
    End Function
    ''' <summary>
    ''' The server list file; Dispose deletes it so that a list saved on exit in one test does not
    ''' carry into the next.
    ''' </summary>
    Private ReadOnly listPath As String = Common.SrvConfigPath

    Public Sub New()
        ' Each test starts with no stored options, and the shared settings are re-read so they
        ' hold the defaults.
        ClearOptions()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Support.StopAnswering()
        ClearOptions()
        File.Delete(listPath)
    End Sub

    ''' <summary>Removes every stored option and re-reads them, so the program is back at its defaults.</summary>
    Friend Shared Sub ClearOptions()
        ' False means a missing key is not an error, so ClearOptions can run twice in a row, as it
        ' does in the constructor and in Dispose, with nothing written between.
        Microsoft.Win32.Registry.LocalMachine.DeleteSubKeyTree(OptionsPath, False)
        Common.ReadRegSetParams()
    End Sub

    ''' <summary>
    ''' Gives Nothing when the value is absent; the tests use Assert.Null on it to show that a value
    ''' was never written.
    ''' </summary>
    Private Shared Function Opt(name As String) As Object
        Return Microsoft.Win32.Registry.GetValue(Key, name, Nothing)
    End Function

    Friend Shared Sub SetOpt(name As String, value As Object)
        Microsoft.Win32.Registry.SetValue(Key, name, value)
    End Sub

    <Fact>
    Public Sub PreferencesAreWrittenAndANewTabUsesTheRateAndName()
        Using main = Support.OpenMain()
            Support.Answer(Of frmReg)(DialogResult.OK,
                Sub(f)
                    f.txtServer.Text = Support.SqlServer : f.txtUID.Text = Support.SqlLogin : f.txtPassword.Text = Support.SqlPassword
                    f.btnSave.PerformClick()
                End Sub)
            ' The handler is called by name; the frmReg answer registered above fills in the
            ' dialog and saves it when the dialog opens.
            Support.Invoke(main, "KryptonContextMenuItem2_Click", main, EventArgs.Empty)
            Dim server = CType(main.XTree.Nodes(0).Nodes(0), zNode)
            Dim defaultName = Common.AppConnName
            Assert.Contains("Application Name=" & defaultName & ";", server.ConnectionString)

            Dim shown As String = Nothing, picked As String = Nothing
            Support.Answer(Of frmPreferences)(DialogResult.OK,
                Sub(f)
                    ' Records what the dialog shows before anything is changed. The assertion
                    ' below expects timeout 10, the default name and CPU rate 5.
                    shown = f.txtTimeout.Text & "|" & f.txtAppConnName.Text & "|" & f.txtCPU.Text
                    ' The picture box replaces the application name with a generated one. The
                    ' assertion below expects two lower-case words joined by one space.
                    Support.Invoke(f, "PictureBox1_Click", f, EventArgs.Empty)
                    picked = f.txtAppConnName.Text
                    f.txtCPU.Text = "7"
                    f.txtTimeout.Text = "20"
                    f.btnClose.PerformClick()
                End Sub)
            Support.Invoke(main, "PreferncesToolStripMenuItem_Click", main, EventArgs.Empty)
            Assert.Equal("10|" & defaultName & "|5", shown)
            Assert.Matches("^[a-z]+ [a-z]+$", picked)
            ' The registry keeps the type that was written: CPU comes back as the text "7" but
            ' GlobalTimeOut as the number 20, so one assertion compares with a String and the
            ' other with an Integer.
            Assert.Equal("7", Opt("CPU"))
            Assert.Equal(20, Opt("GlobalTimeOut"))
            Assert.Equal(picked, Opt("AppConnName"))
            ' The shared settings are updated as soon as the dialog closes, so new connections
            ' pick up the name without a restart.
            Assert.Equal(picked, Common.AppConnName)
            Assert.Equal(20, Common.iGlobalTimeOut)

            ' The first child of the server is Live Monitoring; double-clicking its CPU Monitor
            ' entry opens exactly one CPUGraph tab.
            main.XTree.SelectedNode = server.Nodes(0).Nodes.Cast(Of TreeNode).First(Function(n) n.Text = "CPU Monitor")
            Support.Invoke(main, "XTree_DoubleClick", main.XTree, EventArgs.Empty)
            Dim tab = main.SandDockManager1.Documents.OfType(Of CPUGraph).Single()
            Assert.Equal(7, tab.ToolStripNum1.Value)
            ' A rate of 7 seconds becomes a timer interval of 7 × 1000 = 7000 ms.
            Assert.Equal(7000, tab.Timer1.Interval)
            Assert.Contains("Application Name=" & picked & ";", tab.TheConnectionStr)
            Support.CloseMain(main)
        End Using
    End Sub

    <Fact>
    Public Sub EachThemeRecoloursAndTheChosenOneIsBackAfterRestart()
        Dim colours As New List(Of Color)
        Using main = Support.OpenMain()
            ' With no layout value stored, the combo starts on this entry.
            Assert.Equal("Professional - System", main.ToolStripComboBox1.Text)
            ' The cast of i to PaletteMode in the assertion shows that combo entries 0 to 7 map to
            ' PaletteMode values 0 to 7, in order.
            For i = 0 To 7
                main.ToolStripComboBox1.SelectedIndex = i
                Assert.Equal(CType(i, PaletteMode), CType(main.KryptonManager1.GlobalPalette, KryptonPalette).BasePaletteMode)
                ' The menu strip and the tabs' tool strips draw with the shared renderer the palette sets.
                colours.Add(CType(ToolStripManager.Renderer, ToolStripProfessionalRenderer).ColorTable.ToolStripGradientBegin)
            Next
            ' Eight distinct gradient colours show that every theme changed the shared renderer,
            ' not just the palette mode.
            Assert.Equal(8, colours.Distinct().Count())
            ' Index 2 is the entry checked in the registry below; closing the form stores the
            ' combo text under "layout".
            main.ToolStripComboBox1.SelectedIndex = 2
            main.Close()
        End Using
        Assert.Equal("Office 2007 - Blue", Opt("layout"))
        ' A second start reads "layout" back and restores both the combo text and the base
        ' palette.
        Using main = Support.OpenMain()
            Assert.Equal("Office 2007 - Blue", main.ToolStripComboBox1.Text)
            Assert.Equal(PaletteMode.Office2007Blue, CType(main.KryptonManager1.GlobalPalette, KryptonPalette).BasePaletteMode)
            main.ToolStripComboBox1.SelectedIndex = 4
            main.Close()
        End Using
    End Sub

    ''' <summary>Under Mono, Help.ShowHelp hands the address to the program named by MONO_HELP_VIEWER.</summary>
    <Fact>
    Public Sub AboutOpensAndClosesAndVisitWebSiteHandsTheAddressOn()
        ' The temp file becomes a shell script that writes its first argument into got, so the
        ' test can read which address was handed on.
        Dim viewer = Path.GetTempFileName(), got = viewer & ".url"
        File.WriteAllText(viewer, "#!/bin/sh" & vbLf & "echo ""$1"" > """ & got & """" & vbLf)
        Dim old = Environment.GetEnvironmentVariable("MONO_HELP_VIEWER")
        Try
            ' The viewer must be executable to run; WaitForExit makes sure chmod has finished
            ' before the address is sent.
            Process.Start("chmod", "+x " & viewer).WaitForExit()
            Environment.SetEnvironmentVariable("MONO_HELP_VIEWER", viewer)
            Using main = Support.OpenMain()
                Dim about As AboutBox = Nothing
                Support.Answer(Of AboutBox)(DialogResult.OK,
                    Sub(a)
                        about = a
                        ' The accept button closes the box; after the handler returns, the box is
                        ' expected to be disposed.
                        a.AcceptButton.PerformClick()
                    End Sub)
                Support.Invoke(main, "mnuAbout_Click", main, EventArgs.Empty)
                Assert.NotNull(about)
                Assert.True(about.IsDisposed)

                ' Any message box is answered with OK and recorded, so the empty Messages check
                ' below shows that no error dialog appeared.
                Support.Answer(Of Form)(DialogResult.OK)
                Support.Invoke(main, "mnuVisitFensaRel_Click", main, EventArgs.Empty)
                ' The script runs in another process, so the loop keeps pumping, for up to 50
                ' rounds of Support.Pump(100), until the file exists and is not empty.
                For n = 1 To 50
                    If File.Exists(got) AndAlso New FileInfo(got).Length > 0 Then Exit For
                    Support.Pump(100)
                Next
                Assert.Empty(Support.Messages)
                ' Trim removes the newline that echo appends.
                Assert.Equal("http://www.dbinspector.example", File.ReadAllText(got).Trim())
                main.Close()
            End Using
        Finally
            Environment.SetEnvironmentVariable("MONO_HELP_VIEWER", old)
            ' File.Delete does not throw when the file is absent, so cleanup also works if the
            ' script never ran.
            File.Delete(viewer) : File.Delete(got)
        End Try
    End Sub

    ' ---- the rules the jobs rest on ----

    <Fact>
    Public Sub BadValuesAreRefusedAndCloseStopsAtTheFirst()
        ' This answers the one message box that the bad close below raises.
        Support.Answer(Of Form)(DialogResult.OK)
        Using f As New frmPreferences
            f.Show()
            ' CheckValue is given a throwaway TextBox, so only the text decides the result; the
            ' override box on the form still changes the allowed floor.
            Dim ok = Function(text As String) CBool(Support.Invoke(f, "CheckValue", New TextBox With {.Text = text}))
            ' With override off, empty text, non-numbers and values below 4 are refused, while 4
            ' and 120 pass.
            Assert.Equal({False, False, False, False, False, True, True}, {"", "x", "0", "-4", "3", "4", "120"}.Select(ok))
            f.chkAllowOverRide.Checked = True
            ' With override on, the floor drops to 1, so "0" is refused and "1" passes.
            Assert.Equal({False, False, False, True}, {"", "x", "0", "1"}.Select(ok))

            f.txtAM.Text = "2"
            f.chkAllowOverRide.Checked = False
            f.txtAppConnName.Text = "night owl"
            ' AM is 2, which is below the floor of 4 once override is off. Close shows the
            ' Activity Monitor message and leaves the form open.
            f.btnClose.PerformClick()
            Assert.Equal({"Activity Monitor Value is incorrect!"}, Support.Messages)
            Assert.True(f.Visible)
            ' The name is stored, but neither AM nor CPU is, so the close stops at the first bad
            ' value without storing those.
            Assert.Equal("night owl", Opt("AppConnName"))
            Assert.Null(Opt("AM"))
            Assert.Null(Opt("CPU"))

            ' This removes what the failed close wrote, so the next check starts with nothing
            ' stored.
            ClearOptions()
            f.txtAM.Text = "6"
            ' With AM now valid at 6, the empty timeout alone keeps the form open, and neither
            ' GlobalTimeOut nor AM is stored.
            f.txtTimeout.Text = ""
            f.btnClose.PerformClick()
            Assert.True(f.Visible)
            Assert.Null(Opt("GlobalTimeOut"))
            Assert.Null(Opt("AM"))
            f.Close()
        End Using
    End Sub

    <Fact>
    Public Sub RefreshRateIsPerMonitorOrTheGlobalDefault()
        ' Each monitor code gets its own rate, stored as text.
        For Each p In "AM=6 BG=7 CPU=8 UC=9 DA=11".Split(" "c)
            SetOpt(p.Split("="c)(0), p.Split("="c)(1))
        Next
        SetOpt("MasterRefreshRate", "15")
        SetOpt("GlobalDefault", "0")
        ' With GlobalDefault 0, each code gets its own value. A lower-case "am" still finds AM,
        ' and an unknown code falls back to 5.
        Assert.Equal({6, 7, 8, 9, 11, 5}, {"am", "BG", "CPU", "UC", "DA", "XX"}.Select(Function(f) Common.GetRefreshRate(f)))
        SetOpt("GlobalDefault", "1")
        ' With GlobalDefault 1, every code, known or not, gets MasterRefreshRate, which is 15
        ' here.
        Assert.Equal({15, 15, 15}, {"AM", "CPU", "XX"}.Select(Function(f) Common.GetRefreshRate(f)))
        ClearOptions()
        ' With no options stored, the rate falls back to 5.
        Assert.Equal(5, Common.GetRefreshRate("CPU"))
    End Sub

    <Fact>
    Public Sub MissingOrBadOptionsFallBackToTheirDefaults()
        ' This is read after the constructor's ClearOptions, so it is the built-in default name.
        Dim defaultName = Common.AppConnName
        Assert.NotEmpty(defaultName)
        Assert.Equal(10, Common.iGlobalTimeOut)
        Assert.Equal(3, Common.OverrideRefreshVal)
        Assert.Equal({"5", "5", "5", "5", "5", "5"}, {Common.MasterRefreshRate, Common.GlobalAM, Common.GlobalCPU, Common.GlobalBG, Common.GlobalDA, Common.GlobalUC})
        ' "soon" is not a number, so the timeout falls back to 10, while the override value and
        ' the name are taken as written.
        SetOpt("GlobalTimeOut", "soon")
        SetOpt("RefreshValOverRide", "1")
        SetOpt("AppConnName", "night owl")
        ' The shared fields change only when the registry is read again.
        Common.ReadRegSetParams()
        Assert.Equal(10, Common.iGlobalTimeOut)
        Assert.Equal(1, Common.OverrideRefreshVal)
        Assert.Equal("night owl", Common.AppConnName)
    End Sub

    <Fact>
    Public Sub AppNameIsReplacedInConnectionStrings()
        ' FixAppConnectionName takes the replacement from this shared value.
        Common.AppConnName = "night owl (2)"
        Dim conn = "User ID=sa;Application Name=Live Monitor 6 Edition;Data Source=x"
        Assert.Equal("User ID=sa;Application Name=night owl (2);Data Source=x", Common.FixAppConnectionName(conn))
        ' The old value up to the next semicolon is replaced whatever it holds, including
        ' characters such as . and +.
        Assert.Equal("User ID=sa;Application Name=night owl (2);Data Source=x", Common.FixAppConnectionName("User ID=sa;Application Name=a.b+c;Data Source=x"))
        ' A name at the end of the string, with no semicolon after it, that differs from
        ' AppConnName only in case comes back unchanged.
        Assert.Equal("Data Source=x;Application Name=NIGHT OWL (2)", Common.FixAppConnectionName("Data Source=x;Application Name=NIGHT OWL (2)"))
        ' Without an Application Name part, and on empty input, the string is returned as it is.
        Assert.Equal("Data Source=x", Common.FixAppConnectionName("Data Source=x"))
        Assert.Equal("", Common.FixAppConnectionName(""))
    End Sub
End Class
