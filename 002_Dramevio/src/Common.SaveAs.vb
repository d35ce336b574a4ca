Imports Microsoft.VisualBasic
Imports System
Imports System.IO
Imports System.Data
Imports System.Data.SqlClient
Imports System.Text
Imports System.Diagnostics
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports System.Data.OleDb
Imports System.Math
Imports System.Reflection
Imports System.Xml

''' <summary>
''' Builds export text from a grid's DataTable or DataSet and writes it to a file the user
''' picks. A message box reports the saved path.
''' </summary>
Module SaveAsSupport

    ''' <summary>
    ''' Convert passed data table to a string value with specified delimiter
    ''' </summary>
    ''' <param name="dt">Data Source Must Be Passed In</param>
    ''' <param name="del">Delimiter To Use To Seperate Values</param>
    ''' <returns>String Value</returns>
    ''' <remarks></remarks>
    Friend Function TableToDelimitedString(ByVal dt As DataTable, ByVal del As String) As String
        Try
            If dt Is Nothing Then Return String.Empty
            Dim strResults As String = String.Empty
            Dim strHDR As String = String.Empty
            Dim sbHDR As New StringBuilder
            Dim iColumnCount As Integer = 0
            Dim sbDATA As New StringBuilder
            ' Works on a copy, so rows changed through the grid while DoEvents pumps messages
            ' cannot disturb the loops below.
            Dim dtCopy As DataTable = dt.Copy()
            Dim iFirstColumn As Integer = 0
            For Each clsColumn As DataColumn In dtCopy.Columns
                ' With a comma, every header and value is wrapped in double quotes (a quote in a
                ' value is doubled); other delimiters write them raw. A column named Source, in any
                ' letter case, is left out either way.
                If del.Equals(",") Then
                    If iFirstColumn = 1 Then
                        sbHDR.Append(("""" + clsColumn.ColumnName + """" & del))
                    Else
                        If String.Compare(clsColumn.ColumnName, "Source", StringComparison.OrdinalIgnoreCase) = 0 = False Then
                            sbHDR.Append(("""" + clsColumn.ColumnName + """" & del))
                        End If
                    End If
                Else
                    If iFirstColumn = 1 Then
                        sbHDR.Append((clsColumn.ColumnName + del))
                    Else
                        If String.Compare(clsColumn.ColumnName, "Source", StringComparison.OrdinalIgnoreCase) = 0 = False Then
                            sbHDR.Append((clsColumn.ColumnName + del))
                        End If
                    End If
                End If
            Next
            ' Cuts the last character to drop the trailing delimiter, so the delimiter is
            ' expected to be one character. Columns A and B with a comma give "A","B", which
            ' becomes "A","B" followed by a line break.
            strHDR = Mid(sbHDR.ToString(), 1, sbHDR.Length - 1) & vbCrLf
            ' The header builder is emptied and reused to collect the data rows.
            sbHDR.Length = 0
            For Each clsRows As DataRow In dtCopy.Rows
                iColumnCount = 0
                'For each cell in the column
                For Each clsColumn As DataColumn In dtCopy.Columns
                    If del.Equals(",") Then
                        If iFirstColumn = 1 Then
                            sbDATA.Append(("""" + clsRows(clsColumn).ToString().Replace("""", """""") + """" & del))
                        Else
                            If String.Compare(clsColumn.ColumnName, "Source", StringComparison.OrdinalIgnoreCase) = 0 = False Then
                                sbDATA.Append(("""" + clsRows(clsColumn).ToString().Replace("""", """""") + """" & del))
                            End If
                        End If
                    Else
                        If iFirstColumn = 1 Then
                            sbDATA.Append((clsRows(clsColumn).ToString() & del))
                        Else
                            If String.Compare(clsColumn.ColumnName, "Source", StringComparison.OrdinalIgnoreCase) = 0 = False Then
                                sbDATA.Append((clsRows(clsColumn).ToString() & del))
                            End If
                        End If
                    End If
                    iColumnCount += 1
                    ' Lets the form process messages for every cell so the window stays
                    ' responsive on large tables. Event handlers can run in the middle of the
                    ' export.
                    My.Application.DoEvents()
                Next
                ' Same trailing delimiter cut as the header, giving one line per row.
                sbHDR.Append(Mid(sbDATA.ToString(), 1, sbDATA.Length - 1) & vbCrLf)
                sbDATA.Length = 0
            Next

            sbHDR.Append(vbNewLine)
            strResults = strHDR & sbHDR.ToString()
            sbHDR = Nothing
            sbDATA = Nothing

            'Clear out the copy of the datatable 
            dtCopy.Rows.Clear()
            dtCopy = Nothing
            Return strResults
        Catch em1 As OutOfMemoryException
            ' The exception text is returned in place of the data, so callers write it to the
            ' file as if it were the export.
            Return em1.ToString()
        Catch ex As Exception
            Return (If(ex.InnerException, ex).ToString())
        End Try
    End Function

    ''' <summary>
    ''' Quick Save as function to immediately save column aligned format text file with the most recent
    ''' folder information.  
    ''' </summary>
    ''' <param name="dg">Datagridview To Save</param>
    ''' <returns>Name Of The Saved File</returns>
    ''' <remarks> </remarks>
    Friend Function TXTQuickSave(ByVal dg As DataGridView) As String
        ' Nothing is asked or written without a bound grid. An empty string tells the caller
        ' no file was saved.
        If dg Is Nothing OrElse dg.DataSource Is Nothing Then
            Return String.Empty
        End If
        Try
            If dg.DataSource IsNot Nothing Then
                Dim strFileName As String = String.Empty
                Common.SetWordWrapOff()
                Dim fdlg As SaveFileDialog = New SaveFileDialog()
                With fdlg
                    .Filter = "txt files (*.txt)|*.txt|All files (*.*)|*.*"
                    .FilterIndex = 1
                    ' Puts the working directory back after the dialog, so a later relative
                    ' path is not resolved from the chosen folder.
                    .RestoreDirectory = True
                    .OverwritePrompt = True
                End With
                If fdlg.ShowDialog() = DialogResult.OK Then
                    strFileName = fdlg.FileName
                Else
                    Return String.Empty
                End If
                ' False overwrites the chosen file. The dialog has already asked before
                ' overwriting.
                My.Computer.FileSystem.WriteAllText(strFileName, DGVToColumnAligned(dg), False)
                If Err.Number = 0 Then
                    MessageBox.Show("Data has been saved to: " & strFileName, "Save Data As", MessageBoxButtons.OK, MessageBoxIcon.Information)
                End If
                Return strFileName
            Else
                Return String.Empty
            End If
        Catch em1 As NullReferenceException
            'Just Exit out 
            Return String.Empty
        Catch ex As Exception
            mxErrorHandler.ErrHandler(ex, System.Reflection.MethodBase.GetCurrentMethod().Name)
            Return String.Empty
        End Try
    End Function



    ''' <summary>
    ''' Purpose: Save the results from the active SQL grid
    ''' to an XML file.
    ''' Parameter Notes: dg is the grid control
    ''' that is displayed in the child form that is merged
    ''' in the MadForm that is currently active.
    ''' </summary>
    ''' <remarks></remarks>
    Friend Sub SaveResultsToXML(ByVal dg As DataGridView)
        Dim SaveAsDialog As SaveFileDialog
        Dim fi As FileInfo
        Dim strFilePath As String
        Dim strFileName As String

        Try
            'If active object is not passed exit the method
            If dg Is Nothing Then Exit Sub
            ' DataSource must be a DataTable. Any other type fails the casts below and goes to
            ' the general handler.
            If dg.DataSource IsNot Nothing Then

                'If dg is found, tryto save the results from the 
                'result grid of the acitve SQL window.

                SaveAsDialog = New SaveFileDialog
                SaveAsDialog.DefaultExt = ".xml"
                SaveAsDialog.Filter = Common.STR_QueryResultsFileXmlxml

                If SaveAsDialog.ShowDialog = DialogResult.OK Then
                    If SaveAsDialog.FileName.Length > 0 Then

                        fi = New FileInfo(SaveAsDialog.FileName)
                        strFilePath = fi.Directory.FullName
                        ' Drops the last four characters to remove ".xml", so "data.xml"
                        ' yields "data". The schema file is built from that base name plus the
                        ' schema suffix, in the same folder.
                        strFileName = Left(fi.Name, fi.Name.Length - 4)

                        If Not fi Is Nothing Then fi = Nothing
                        If Not SaveAsDialog Is Nothing Then SaveAsDialog.Dispose()


                        'Write the schema file 
                        CType(dg.DataSource, DataTable).WriteXmlSchema(strFilePath & "\" & strFileName & Common.STR__SchemaXSD, True)
                        'Write the Xml data file 
                        CType(dg.DataSource, DataTable).WriteXml(SaveAsDialog.FileName, True)

                        If Err.Number = 0 Then
                            MessageBox.Show("File Saved To:" & SaveAsDialog.FileName, "Success", MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1, Common.GetMessageBoxOptions())
                        End If
                    End If
                End If
            End If   'end null check 

        Catch em1 As NullReferenceException
        Catch ex As Exception
            mxErrorHandler.ErrHandler(ex, System.Reflection.MethodBase.GetCurrentMethod().Name)
        End Try
    End Sub

#Region " Local supporting functions "

    ''' <summary>
    ''' Function is used to return the length of the column to save out to a text file 
    ''' </summary>
    ''' <param name="dt">DataTable Column</param>
    ''' <param name="colNum">Column Number In DataTable</param>
    ''' <returns>Integer Value</returns>
    ''' <remarks> </remarks>
    Friend Function GetColumnMaxWidth(ByVal dt As DataTable, ByVal colNum As Integer) As Integer
        ' No rows gives 0, so such a column is only as wide as its name plus padding.
        If dt Is Nothing OrElse dt.Rows.Count = 0 Then Return 0
        Try
            Dim iMaxLen As Integer = 0
            For Each drow As DataRow In dt.Rows
                ' Width is the longest ToString text in the column, and DBNull counts as zero.
                ' Values "7" and "1234" give 4. Column names are not counted here.
                If iMaxLen < (drow(colNum).ToString.Length) Then
                    iMaxLen = drow(colNum).ToString.Length
                End If
            Next
            Return iMaxLen
        Catch ex As Exception
            mxErrorHandler.ErrHandler(ex, System.Reflection.MethodBase.GetCurrentMethod().Name)
            Return 0
        End Try
    End Function

#End Region

#Region " ******* HERE BE DRAGONS ****** "

    Friend Sub SaveDataGridData(ByVal strData As String, ByVal strFileName As String)
        Try
            My.Computer.FileSystem.WriteAllText(strFileName, strData, False)
        Catch
            ' Caught only to set Err.Number, so the Finally block shows no success message; the
            ' failure goes on to the caller.
            Throw
        Finally
            If Err.Number = 0 Then
                MessageBox.Show("Data has been saved to: " & strFileName, "Save Data As", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
        End Try
    End Sub


    Friend Sub CreateTextFile(ByVal dg As DataGridView)
        If dg Is Nothing OrElse dg.DataSource Is Nothing Then
            Exit Sub
        End If

        Try
            ' Display a save dialog box to get the file name
            Dim fdlg As SaveFileDialog = New SaveFileDialog()
            fdlg.InitialDirectory = ""
            ' The file filter follows the shared delimiter: a comma offers .csv, a tab offers
            ' .tsv, anything else offers .txt.
            If Common.sDelimiter.Equals(",") Then
                fdlg.Filter = "CSV (Comma delimited) (*.csv)|*.csv| All files (*.*)|*.*"
            ElseIf Common.sDelimiter.Equals(vbTab) Then
                fdlg.Filter = "TSV (Tab seperated) (*.tsv)|*.tsv| All files (*.*)|*.*"
            Else
                fdlg.Filter = "Text Files (*.txt)|*.txt| All files (*.*)|*.*"
            End If
            fdlg.RestoreDirectory = True
            fdlg.Title = "Export Data to a Delimited File"
            fdlg.OverwritePrompt = True
            Common.SetWordWrapOff()
            Dim res = fdlg.ShowDialog

            Dim sb As New StringBuilder()
            ' A cancelled dialog writes nothing.
            If res = DialogResult.OK Then
                Dim dt As DataTable = Nothing
                If dg.DataSource IsNot Nothing Then
                    ' This is an exact type match, so a class derived from DataSet or
                    ' DataTable matches neither branch and nothing is written.
                    If dg.DataSource.GetType() Is GetType(DataSet) Then
                        'Dataset 
                        Dim ds As DataSet = CType(dg.DataSource, DataSet)
                        ' All tables go into one file, each followed by blank lines.
                        If ds.Tables.Count > 0 Then
                            'Loop through each table 
                            For Each dtTable As DataTable In ds.Tables
                                'Call the function to convert the table to a string 
                                sb.Append(TableToDelimitedString(dtTable, Common.sDelimiter))
                                'Add a few lines between tables 
                                sb.Append(vbNewLine + vbNewLine)
                            Next
                            If sb.Length > 0 Then
                                SaveDataGridData(sb.ToString(), fdlg.FileName)
                            End If
                        End If
                    ElseIf dg.DataSource.GetType() Is GetType(DataTable) Then
                        dt = CType(dg.DataSource, DataTable)
                    End If
                    ' dt is set only in the DataTable branch, so a DataSet is not written
                    ' twice.
                    If dt IsNot Nothing Then
                        SaveDataGridData(TableToDelimitedString(dt, Common.sDelimiter), fdlg.FileName)
                    End If
                End If
            End If
            sb.Length = 0
            sb = Nothing

        Catch em1 As NullReferenceException
            'Exit out as no data was passed 
        Catch ex As Exception
            'General error 
            mxErrorHandler.ErrHandler(ex, System.Reflection.MethodBase.GetCurrentMethod().Name)
            MessageBox.Show(ex.Message, "Save Data As", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Function is used to save out the data in a column aligned form.  Similar to SSMS save results to text file 
    ''' </summary>
    ''' <param name="dg">Datagridview With Datasource </param>
    ''' <returns>String Value</returns>
    ''' <remarks></remarks>
    Friend Function DGVToColumnAligned(ByVal dg As DataGridView) As String
        If dg Is Nothing OrElse dg.DataSource Is Nothing Then
            Return Nothing
        End If
        Dim strResults As String = String.Empty
        Dim strHeader As String = String.Empty
        Dim sbHDR As New StringBuilder
        Dim iColWidth As Integer = 0
        Dim nCellLen As Integer = 0
        Dim nPadLen As Integer = 0
        Dim sbData As New StringBuilder
        ' The cast sits outside the Try, so a source that is not a DataTable throws to the
        ' caller rather than to the handlers below.
        Dim dt As DataTable = CType(dg.DataSource, DataTable).Copy()
        Try
            For Each Column As DataColumn In dt.Columns
                iColWidth = GetColumnMaxWidth(dt, Column.Ordinal)
                ' Every column is name length plus widest value plus one. For name "Id" and
                ' widest value 4, the header is "Id" and five spaces, and the separator is six
                ' dashes and a space. Value "12" is padded by 7 - 2 = 5 spaces, so all three
                ' are 7 wide.
                sbHDR.Append(Column.ColumnName & Space(iColWidth + 1))
            Next
            ' Trim drops the last column's padding on the header line only.
            strHeader = sbHDR.ToString.Trim & vbCrLf
            sbHDR.Length = 0
            'Seperator 
            For Each Column As DataColumn In dt.Columns
                sbHDR.Append(StrDup(Column.ColumnName.Length, "-") & StrDup(GetColumnMaxWidth(dt, Column.Ordinal), "-") & Space(1))
            Next
            strHeader = strHeader & sbHDR.ToString
            sbHDR.Length = 0
            ' Starts the body with a line break so the separator line, which has none, ends
            ' before the first row.
            sbHDR.AppendLine()
            For Each drow As DataRow In dt.Rows
                For Each column As DataColumn In dt.Columns

                    nCellLen = drow(column).ToString.Length
                    ' Each call rescans every row of the table.
                    iColWidth = GetColumnMaxWidth(dt, column.Ordinal) + 1
                    nPadLen = (column.ColumnName.Length + iColWidth) - (nCellLen)
                    If nPadLen < 0 Then nPadLen = 0
                    sbData.Append(drow(column).ToString & Space(nPadLen))
                    My.Application.DoEvents()
                Next column
                sbHDR.AppendLine(sbData.ToString())
                sbData.Length = 0
            Next drow
            sbHDR.Append(vbNewLine)
            strResults = strHeader & sbHDR.ToString
            sbHDR = Nothing
            sbData = Nothing
            Return strResults
        Catch em1 As OutOfMemoryException
            mxErrorHandler.ErrHandler(em1, System.Reflection.MethodBase.GetCurrentMethod().Name)
            ' This text replaces the export and is written to the file by the caller.
            Return "Resultset Is To Large To Process For Text Display"
        Catch ex As Exception
            mxErrorHandler.ErrHandler(ex, System.Reflection.MethodBase.GetCurrentMethod().Name)
            Return (If(ex.InnerException, ex).ToString())
        Finally
            ' Disposes the copy on every path, including the error returns.
            If dt IsNot Nothing Then
                dt.Dispose()
                dt = Nothing
            End If
        End Try
    End Function

#End Region

End Module
