' Stand-in for the Windows service manager of the monitored machines (System.ServiceProcess
' .ServiceController has no Unix implementation in Mono). Dramevio.vbproj compiles this file into
' the program only when the build is not on Windows; ServiceStatusChecker's `ServiceController`
' then binds to this class of the root namespace before the framework's.
' It answers from services.txt beside the program, kept by the user, one service per line:
'     machine|service display name|status        e.g.  DBHOST1|SQL Server (MSSQLSERVER)|Running
' status is a ServiceControllerStatus name (Running, Stopped, Paused, StartPending, ...). The file
' is read on every call. Like the real one: a machine with no lines cannot be reached
' (InvalidOperationException), an empty machine name or one with a backslash is invalid
' (ArgumentException), and asking the status of a service the machine lacks fails
' (InvalidOperationException).
Imports System.IO
Imports System.ServiceProcess

Public Class ServiceController
    Implements IDisposable

    Private ReadOnly machine As String
    Public ReadOnly Property DisplayName As String

    Public Sub New(ByVal displayName As String, ByVal machineName As String)
        CheckMachineName(machineName)
        If String.IsNullOrEmpty(displayName) Then Throw New ArgumentException("Invalid value '' for parameter 'name'.")
        Me.DisplayName = displayName
        machine = machineName
    End Sub

    Public ReadOnly Property Status As ServiceControllerStatus
        Get
            For Each f As String() In ReadMachine(machine)
                If String.Compare(f(1), DisplayName, StringComparison.OrdinalIgnoreCase) = 0 Then
                    Try
                        Return CType([Enum].Parse(GetType(ServiceControllerStatus), f(2).Replace(" ", ""), True), ServiceControllerStatus)
                    Catch ex As ArgumentException
                        Throw New InvalidOperationException("Unknown status '" & f(2) & "' of service " & DisplayName & " on computer '" & machine & "' in " & FilePath(), ex)
                    End Try
                End If
            Next
            Throw New InvalidOperationException("Service " & DisplayName & " was not found on computer '" & machine & "'.")
        End Get
    End Property

    Public Shared Function GetServices(ByVal machineName As String) As ServiceController()
        Dim result As New List(Of ServiceController)
        For Each f As String() In ReadMachine(machineName)
            result.Add(New ServiceController(f(1), machineName))
        Next
        Return result.ToArray()
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
    End Sub

    Private Shared Sub CheckMachineName(ByVal machineName As String)
        If machineName Is Nothing OrElse machineName.Trim().Length = 0 OrElse machineName.Contains("\") Then
            Throw New ArgumentException("MachineName value " & machineName & " is invalid.")
        End If
    End Sub

    Private Shared Function FilePath() As String
        Return Path.Combine(Path.GetDirectoryName(GetType(ServiceController).Assembly.Location), "services.txt")
    End Function

    ''' <summary>The machine's lines split into machine, display name, status.</summary>
    Private Shared Function ReadMachine(ByVal machineName As String) As List(Of String())
        CheckMachineName(machineName)
        Dim lines As New List(Of String())
        If File.Exists(FilePath()) Then
            For Each line As String In File.ReadAllLines(FilePath())
                Dim f As String() = line.Split("|"c)
                If f.Length = 3 AndAlso String.Compare(f(0).Trim(), machineName.Trim(), StringComparison.OrdinalIgnoreCase) = 0 Then
                    lines.Add(New String() {f(0).Trim(), f(1).Trim(), f(2).Trim()})
                End If
            Next
        End If
        If lines.Count = 0 Then
            Throw New InvalidOperationException("Cannot open Service Control Manager on computer '" & machineName & "'. This operation might require other privileges.")
        End If
        Return lines
    End Function
End Class
