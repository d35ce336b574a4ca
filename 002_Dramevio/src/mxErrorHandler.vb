Imports System.Data.SqlClient
Imports System.IO

''' <summary>
''' Error log of the program: appends to ErrorLog.txt in the program folder. Worker threads call
''' it too, so writes are serialised, and a failing write is ignored.
''' </summary>
Module mxErrorHandler
    Private ReadOnly logLock As New Object
    Private ReadOnly logPath As String = Path.Combine(Path.GetDirectoryName(Reflection.Assembly.GetExecutingAssembly().Location), "ErrorLog.txt")

    ''' <summary>ex may be Nothing (callers pass InnerException).</summary>
    Public Sub ErrHandler(ByVal ex As Exception, ByVal methodName As String)
        If ex Is Nothing Then
            WriteToErrorLog(methodName & ": error without exception details")
        Else
            WriteToErrorLog(methodName & ": " & ex.ToString())
        End If
    End Sub

    Public Sub WriteToErrorLog(ByVal message As String)
        Try
            SyncLock logLock
                File.AppendAllText(logPath, DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss", Globalization.CultureInfo.InvariantCulture) & " " & message & vbCrLf)
            End SyncLock
        Catch ioe As IOException
        Catch uae As UnauthorizedAccessException
        End Try
    End Sub

    ''' <summary>The server's messages of all errors in ex, or "" when ex is Nothing.</summary>
    Public Function GetSQLError(ByVal ex As SqlException) As String
        If ex Is Nothing Then Return String.Empty
        Dim msgs As New List(Of String)
        For Each er As SqlError In ex.Errors
            msgs.Add(er.Message)
        Next
        If msgs.Count = 0 Then msgs.Add(ex.Message)
        Return String.Join(" ", msgs.ToArray())
    End Function
End Module
