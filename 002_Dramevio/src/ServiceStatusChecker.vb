' Collects, for every server key in htServersToMonitor, the services whose display name contains
' "SQL" or "sql", and stores each one's current status in a three-column DataTable. The
' constructor builds the table, LoadServices clears and refills it, and htServicesStatus exposes
' that same table to callers. Failures are caught and recorded in HasError and ErrorString, and
' LoadServices then returns Nothing or a partly filled table. Dispose clears and releases the
' table.
Imports System.ServiceProcess


Public Class ServiceStatusChecker
		Implements IDisposable
		''' <summary>
		''' Makes sure the table is released only on the first Dispose call.
		''' </summary>
		Dim disposedValue As Boolean 

		Private arrServices As ServiceController()
		Private _table As DataTable
		Private row As DataRow
		''' <summary>
		''' Set by LoadServices or GetServiceStatus on failure and reset at the start of each
		''' LoadServices call; ErrorString holds the matching message.
		''' </summary>
		Private blnError As Boolean

		Private _ErrorString As String

		Public ReadOnly Property HasError() As Boolean
				Get
						Return blnError
				End Get
		End Property

	 Public ReadOnly Property ErrorString() As String
			 Get
					 Return _ErrorString
			 End Get
	 End Property

		Public Property htServicesStatus() As DataTable
				Get
						Return _table
				End Get
				Set(ByVal value As DataTable)
						_table = value
				End Set
		End Property

		''' <summary>
		''' Returns the filled table on success, or Nothing when listing services throws. If one
		''' status lookup fails, the loops stop and the rows gathered so far are returned with
		''' HasError true.
		''' </summary>
		Public Function LoadServices() As DataTable
				_ErrorString = ""
				Dim sMachineOrServername As String = ""
				Try
						If Nothing IsNot _table Then
								_table.Clear()
						End If
						blnError = False
						
						If Not arrServices Is Nothing Then Array.Clear(arrServices, 0, 0)

						For Each entry As System.Collections.DictionaryEntry In htServersToMonitor
								sMachineOrServername = CStr(entry.Key)
								arrServices = ServiceController.GetServices(sMachineOrServername)
								
								If blnError Then Exit For

								For i As Integer = 0 To arrServices.Length - 1
										' The match is case-sensitive on two spellings, so a
										' service whose name contains only "Sql" is skipped.
										If arrServices(i).DisplayName.Contains("SQL") OrElse arrServices(i).DisplayName.Contains("sql") Then 
												row = _table.NewRow
										    
												row("Server") = sMachineOrServername
												row("Service") = arrServices(i).DisplayName
												' The status is read through a fresh controller
												' opened by display name. If that lookup fails,
												' blnError is set and the row is dropped by the
												' check below.
												row("Status") = (GetServiceStatus(arrServices(i).DisplayName, sMachineOrServername)).ToString()
										    
												If blnError Then Exit For
												_table.Rows.Add(row)
										 End If
								Next
								' The controllers returned by GetServices are disposed once their
								' server has been processed.
								For Each sc As ServiceController In arrServices : sc.Dispose() : Next
								Array.Clear(arrServices, 0, 0)
								If blnError Then Exit For
						Next
						Return _table
				Catch ex As InvalidOperationException
						blnError = True
						_ErrorString = ex.Message
						Return Nothing
				Catch ex As System.ComponentModel.Win32Exception
						blnError = True
						_ErrorString = ex.Message
						Return Nothing
				Catch ex As ArgumentException
						blnError = True
						' Any ArgumentException is reported as a bad machine name, naming the
						' server that was being processed.
						_ErrorString = "MachineName has invalid syntax:(" & sMachineOrServername & ")"
						Return Nothing
				Catch ex As Exception
						blnError = True
						_ErrorString = ex.Message
						Return Nothing
				End Try
		End Function

		''' <summary>
		''' Creates the string columns Server, Service and Status that LoadServices fills by name.
		''' </summary>
		Private Sub CreateTable()
				_table = New DataTable
				Dim col As DataColumn

				col = New DataColumn
				col.DataType = System.Type.GetType("System.String")
				col.ColumnName = "Server"
				_table.Columns.Add(col)

				col = New DataColumn
				col.DataType = System.Type.GetType("System.String")
				col.ColumnName = "Service"
				_table.Columns.Add(col)

				col = New DataColumn
				col.DataType = System.Type.GetType("System.String")
				col.ColumnName = "Status"
				_table.Columns.Add(col)
		End Sub

		''' <summary>
		''' If either caught exception occurs, the function ends without a Return and yields the
		''' enum's default value, so callers must check blnError rather than the result.
		''' </summary>
		Private Function GetServiceStatus(ByVal strServiceName As String, ByVal box As String) As ServiceControllerStatus
				Try
						Using controller As New ServiceController(strServiceName, box)
								Return controller.Status
						End Using
				Catch ex As System.ComponentModel.Win32Exception
						blnError = True
						_ErrorString = ex.Message
				Catch ex As ArgumentException
						blnError = True
						_ErrorString = ex.Message
				End Try
		End Function

	 ''' <summary>
	 ''' The table is cleared and disposed only when disposing is true, while the services array
	 ''' reference is dropped either way.
	 ''' </summary>
	 Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
			 If Not Me.disposedValue Then
					 If disposing Then
							 _table.Clear()
							 _table.Dispose()
							 _table = Nothing
					 End If

					 If Not arrServices Is Nothing Then
							 Array.Clear(arrServices, 0, 0)
							 arrServices = Nothing
					 End If

			 End If
			 Me.disposedValue = True
	 End Sub


	 Public Overloads Sub Dispose() Implements IDisposable.Dispose
			 ' Do not change this code. Put cleanup code in Dispose(disposing As 
			 ' Boolean) above.
			 Dispose(True)
			 GC.SuppressFinalize(Me)
	 End Sub

		Sub New()
				CreateTable()
		End Sub

End Class
