Imports System.Data.SqlClient

''' <summary>
''' The kill item of the user-connection grid's context menu. UserConnTab sets the connection
''' string, its scan timer and its pause button just before it shows the menu; the click kills
''' every SPID in Common.arrSelectedRows with the command Common.KillSPID builds.
''' </summary>
Public Class TerminateSPID
    Public Shared WithEvents mnuKill As New MenuItem("Kill selected connection(s)")
    Public Shared TheTimer As System.Windows.Forms.Timer
    Public Shared TheButton As ToolStripButton
    Private Shared sConnectionString As String

    Public Shared WriteOnly Property SetConnectionString As String
        Set(ByVal value As String)
            sConnectionString = value
        End Set
    End Property

    Private Shared Sub mnuKill_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnuKill.Click
        Dim spids As New List(Of Integer), spid As Integer
        For Each v As Object In arrSelectedRows
            If v IsNot Nothing AndAlso Integer.TryParse(v.ToString(), spid) AndAlso spid > 0 Then spids.Add(spid)
        Next
        If spids.Count = 0 Then Return
        Dim list As String = String.Join(", ", spids.ConvertAll(Function(s) s.ToString()).ToArray())
        If MessageBox.Show("Kill connection(s) " & list & "?", "Kill connection", MessageBoxButtons.YesNo, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button2, GetMessageBoxOptions()) <> DialogResult.Yes Then Return

        ' The scan is held while killing; a timer the running scan had stopped is restarted by it.
        Dim timerWasOn As Boolean = TheTimer IsNot Nothing AndAlso TheTimer.Enabled
        If TheTimer IsNot Nothing Then TheTimer.Stop()
        If TheButton IsNot Nothing Then TheButton.Enabled = False
        Dim failed As New System.Text.StringBuilder
        Try
            Using conn As New SqlConnection(sConnectionString)
                conn.Open()
                For Each spid In spids
                    Try
                        Using cmd As New SqlCommand(KillSPID(spid), conn)
                            cmd.CommandTimeout = iGlobalTimeOut
                            cmd.ExecuteNonQuery()
                        End Using
                    Catch sqlEx As SqlException
                        failed.AppendLine("SPID " & spid & ": " & GetSQLError(sqlEx))
                    End Try
                Next
            End Using
        Catch ex As Exception
            failed.AppendLine(ex.Message)
            ErrHandler(ex, Reflection.MethodBase.GetCurrentMethod().Name)
        Finally
            If TheButton IsNot Nothing Then TheButton.Enabled = True
            If timerWasOn Then TheTimer.Start()
        End Try
        If failed.Length > 0 Then MessageBox.Show(failed.ToString(), "Kill connection", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1, GetMessageBoxOptions())
    End Sub
End Class
