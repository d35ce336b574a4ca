' Adds two helpers to the main form: a shared check that a SQL Server connection string parses and
' names its required parts, and a menu item that brings a docked window forward.
Imports System.Drawing.Printing
Imports System.Windows.Forms
Imports System
Imports System.Deployment.Application
Imports System.Reflection
Imports System.Data.SqlClient
Imports ComponentFactory.Krypton.Toolkit
Imports System.Runtime.Serialization.Formatters.Binary
Imports TD.SandDock


Partial Public Class frmMain
  Inherits System.Windows.Forms.Form

  ''' <summary>
  ''' Any parse error or missing part throws, and the Catch turns that into False, so callers only
  ''' get a Boolean. E.g. "Data Source=x;Initial Catalog=y" fails for a missing User ID.
  ''' </summary>
  Public Shared Function IsValidSQLConnectionString (ByVal cn As String) As Boolean
    Dim result As Boolean = True
    Dim sb As New SqlConnectionStringBuilder
    Try
      sb.ConnectionString = cn
      ' With integrated security the Windows login supplies the identity, so only server and
      ' database are required.
      If sb.IntegratedSecurity Then
        If String.IsNullOrEmpty(sb.DataSource) Then Throw New ApplicationException("Data Source missing")
        If String.IsNullOrEmpty(sb.InitialCatalog) Then Throw New ApplicationException("Initial Catalog missing")
      Else
        If String.IsNullOrEmpty(sb.DataSource) Then Throw New ApplicationException("Data Source missing")
        If String.IsNullOrEmpty(sb.InitialCatalog) Then Throw New ApplicationException("Initial Catalog missing")
        If String.IsNullOrEmpty(sb.UserID) Then Throw New ApplicationException("User ID missing")
        If String.IsNullOrEmpty(sb.Password) Then Throw New ApplicationException("Password missing")
      End If
    Catch ex As Exception
      result = False
    Finally
      sb.Clear()
      sb = Nothing
    End Try
    Return (result)
  End Function

  Private Class ActiveFileMenuItem
    Inherits MenuItem


    ' Member variables
    Private window As DockControl

    ' Methods
    Public Sub New(ByVal window As DockControl)
      ' The caption is the window's text at construction time.
      MyBase.New(window.Text)
      Me.window = window
    End Sub 'New

    ''' <summary>
    ''' Base handling isn't called, so attached Click handlers don't run.
    ''' </summary>
    Protected Overrides Sub OnClick(ByVal e As EventArgs)
      Me.window.Activate()
    End Sub 'OnClick
  End Class 'ActiveFileMenuItem

End Class
