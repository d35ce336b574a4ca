''' <summary>
''' Base class of the monitor tabs: a SandDock tabbed document that also carries the server, the
''' connection string and the refresh rate (seconds) that frmMain saves with the layout.
''' </summary>
Public Class TheTabDoc
    Inherits TD.SandDock.TabbedDocument

    Public Sub New()
        MyBase.New()
    End Sub

    Public Property TheConnectionStr As String
    Public Property ServerName As String
    Public Property RefreshRate As Integer
End Class
