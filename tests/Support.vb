' What the program's tests share: the SQL Server stand-in that tests/run.sh starts, and answering
' the dialogs and message boxes a job opens, as a user would.
Friend Module Support

    Friend ReadOnly SqlServer As String = "127.0.0.1," & If(Environment.GetEnvironmentVariable("SQL_STANDIN_PORT"), "1433")
    Friend Const SqlLogin As String = "sa"
    Friend Const SqlPassword As String = "Stand1n!"

    ''' <summary>Texts of the message boxes answered since the last Answer call.</summary>
    Friend ReadOnly Messages As New List(Of String)

    ''' <summary>
    ''' From now on, answers every message box with result, and runs fill on each form of type T
    ''' that opens (once each). Stops with StopAnswering.
    ''' </summary>
    Friend Sub Answer(Of T As Form)(result As DialogResult, Optional fill As Action(Of T) = Nothing)
        StopAnswering()
        Messages.Clear()
        Dim done As New List(Of Form)
        answering = New Timer With {.Interval = 40}
        AddHandler answering.Tick,
            Sub()
                For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
                    If Not f.Visible OrElse done.Contains(f) Then Continue For
                    If f.GetType().FullName.EndsWith("MessageBoxForm") Then
                        done.Add(f)
                        Messages.Add(CStr(f.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(f)))
                        f.DialogResult = result
                    ElseIf TypeOf f Is T AndAlso fill IsNot Nothing Then
                        done.Add(f)
                        fill(CType(f, T))
                    End If
                Next
            End Sub
        answering.Start()
    End Sub

    Private answering As Timer

    Friend Sub StopAnswering()
        If answering IsNot Nothing Then answering.Dispose()
        answering = Nothing
    End Sub

    ''' <summary>Lets the form's timers, workers and queued calls run for the given time.</summary>
    Friend Sub Pump(milliseconds As Integer)
        Dim until = DateTime.Now.AddMilliseconds(milliseconds)
        Do While DateTime.Now < until
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        Loop
    End Sub

    ''' <summary>Opens the main window as the program does, the first-run dialog answered.</summary>
    Friend Function OpenMain() As Dramevio.frmMain
        Answer(Of Dramevio.Dialog2)(DialogResult.OK, Sub(d) d.Close())
        Dim main As New Dramevio.frmMain
        main.Show()
        Pump(500)
        Return main
    End Function

    ''' <summary>Closes every tab with File, Close All Tabs, then the main window.</summary>
    Friend Sub CloseMain(main As Dramevio.frmMain)
        Invoke(main, "CloseAllTabsToolStripMenuItem_Click", main, EventArgs.Empty)
        main.Close()
    End Sub

    ''' <summary>Calls a handler or method of the program that is not visible from here.</summary>
    Friend Function Invoke(target As Object, name As String, ParamArray args() As Object) As Object
        Dim m = target.GetType().GetMethod(name, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Public Or Reflection.BindingFlags.Instance Or Reflection.BindingFlags.Static)
        Return m.Invoke(If(m.IsStatic, Nothing, target), args)
    End Function
End Module
