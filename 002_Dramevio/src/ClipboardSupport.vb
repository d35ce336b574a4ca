Option Explicit On
Option Strict On

Imports System.Data.SqlClient
Imports System.Runtime.InteropServices
Imports System.Runtime.InteropServices.COMException
Imports System.Text


Module ClipboardSupport

#Region " Clipboard "

    ''' <summary>
    ''' Builds delimited text from the grid's data source: one block per table for a DataSet, a
    ''' single block for a DataTable. Any error is logged and gives an empty string.
    ''' </summary>
    Friend Function GridToClipboardDelimiter(ByVal dg As DataGridView, sDel As String) As String

        Try
            'a table within a dataset
            Dim dt As DataTable = Nothing

            'quick 'n' dirty way to see if there's anything in the grid
            If dg Is Nothing Then

                'no data
                GridToClipboardDelimiter = String.Empty

                'done here
                Exit Function

            End If

            Dim oSB As New StringBuilder

            If Not dg.DataSource Is Nothing Then

                ' The type check is exact, so a class derived from DataSet or DataTable matches
                ' neither branch.
                If dg.DataSource.GetType Is GetType(DataSet) Then

                    Dim ds As DataSet
                    'convert the data source to a dataset
                    ds = CType(dg.DataSource, DataSet)

                    'does it have tables?
                    If ds.Tables.Count > 0 Then

                        'loop thru the tables
                        Dim table As DataTable
                        For Each table In ds.Tables

                            'add to the string builder
                            oSB.Append(SaveAsSupport.TableToDelimitedString(table, sDel))
                            ' Two line breaks leave a blank line between table blocks, and also
                            ' after the last one.
                            oSB.Append(vbCrLf)
                            oSB.Append(vbCrLf)

                        Next

                        'set to string
                        GridToClipboardDelimiter = oSB.ToString

                        'done here
                        Exit Function

                    End If

                Else

                    ' Only a DataTable is handled here, so a source of any other type produces no
                    ' text.
                    If dg.DataSource.GetType Is GetType(DataTable) Then dt = CType(dg.DataSource, DataTable)

                    If Not dt Is Nothing Then

                        'passed all, so convert the data grid to string
                        GridToClipboardDelimiter = SaveAsSupport.TableToDelimitedString(dt, sDel)

                        'done
                        Exit Function

                    End If

                End If

            End If

            ' No table to copy gives empty text, which the clipboard accepts where Nothing fails.
            GridToClipboardDelimiter = String.Empty

            'clear object
            oSB.Length = 0
            oSB = Nothing

        Catch obex As NullReferenceException

            ' The error is logged under this method's name, and the caller gets empty text instead
            ' of an exception.
            mxErrorHandler.ErrHandler(obex, System.Reflection.MethodBase.GetCurrentMethod.Name)
            GridToClipboardDelimiter = ""

        Catch ex As Exception

            mxErrorHandler.ErrHandler(ex, System.Reflection.MethodBase.GetCurrentMethod.Name)
            GridToClipboardDelimiter = ""

        End Try

    End Function

    ''' <summary>
    ''' Copies the grid as column-aligned text and tells the user whether it worked.
    ''' </summary>
    Friend Sub CopyGridToClipboard(ByVal dg As DataGridView)

        'validate
        If dg Is Nothing Then Exit Sub

        Try

            'quick 'n' dirty way to see if there's anything in the grid
            If dg.DataSource Is Nothing Then Exit Sub

            'clear clipboard
            Clipboard.Clear()

            'save to clipboard as data object object!
            Clipboard.SetDataObject(SaveAsSupport.DGVToColumnAligned(dg))

            'tell the user the copy worked
            If Err.Number = 0 Then MsgBox(STR_ResultsCopiedToClipboard, MsgBoxStyle.Information, System.Reflection.MethodBase.GetCurrentMethod.Name)

        Catch ecx As ExternalException

            'if clipboard cannot be accessed
            MsgBox(STR_TheClipboardCouldNotBeAccessedPleaseTryAgain)

        End Try

    End Sub

    ''' <summary>
    ''' Copies the grid as delimited text, one block per table.
    ''' </summary>
    Friend Sub CopyGridToClipboardDelim(ByVal dg As DataGridView, del As String)

        'validate
        If dg Is Nothing OrElse del.Length = 0 Then Exit Sub

        Try

#Disable Warning BC42016
            'validate this character
            If del Is Nothing Then Exit Sub
#Enable Warning BC42016

            'clear clipboard
            Clipboard.Clear()

            'save to clipboard as data object object!
            Clipboard.SetDataObject(GridToClipboardDelimiter(dg, del))

            'tell the user the copy worked
            If Err.Number = 0 Then MsgBox(STR_ResultsCopiedToClipboard, MsgBoxStyle.Information, System.Reflection.MethodBase.GetCurrentMethod.Name)

        Catch ecx As ExternalException

            'if clipboard cannot be accessed
            MsgBox(STR_TheClipboardCouldNotBeAccessedPleaseTryAgain)

        End Try

    End Sub
#End Region

End Module
