' Turns a DataTable into a standalone HTML page, writes it to a file under the application's
' tempbin folder, and can open it afterwards. SaveDataGridContentsToHTMLNew checks its inputs and
' asks SavedHtmlReportNew for the page text. SavedHtmlReportNew resets the module-level
' StringBuilder, writes the head with one of several embedded stylesheets, then calls
' SavedHtmlTableNew, which appends the table markup to that same builder. The page text is
' complete only once SavedHtmlTableNew has returned and SavedHtmlReportNew reads the builder. Bad
' inputs are reported by message box, and FileLoadException and IOException are passed to
' mxErrorHandler.
Imports System.Drawing.Printing
Imports System.IO
Imports System.Text
Imports System.Windows.Forms
Imports System.Text.RegularExpressions

Module SaveDataGridToHTML
    ''' <summary>
    ''' A single buffer shared by the report and table builders that keeps its contents between
    ''' calls, so every report must begin by clearing it.
    ''' </summary>
    Private sBuilder As New System.Text.StringBuilder

    ''' <summary>
    ''' Empties the shared buffer so text from an earlier report does not end up at the start of the
    ''' next one.
    ''' </summary>
    Private Sub ClearStringBuilder()
        If sBuilder.Length > 0 Then sBuilder.Remove(0, sBuilder.Length)
    End Sub


    ''' <summary>
    ''' Writes the HTML report for dt to sAppPath\tempbin\fn and opens it when Show is true. iStyle
    ''' picks the stylesheet: 1 to 3 each have their own, and 0 or any other value gets the default
    ''' sheet. FileMode.Create means an existing file of that name is overwritten, never appended
    ''' to.
    ''' </summary>
    Friend Sub SaveDataGridContentsToHTMLNew(ByVal dt As DataTable, ByVal fn As String, ByVal reportname As String, ByVal Show As Boolean, ByVal iStyle As Short)

        ' In VB a string compares equal to vbNullString when it is Nothing or empty, so the name
        ' checks reject both. Each failed check shows a message naming this method and returns
        ' before any file is touched.
        If dt Is Nothing Then MessageBox.Show("Input Param is Null " & System.Reflection.MethodBase.GetCurrentMethod.Name, "Null Value", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1, GetMessageBoxOptions()) : Exit Sub
        If fn = vbNullString Then MessageBox.Show("Input Param is Null " & System.Reflection.MethodBase.GetCurrentMethod.Name, "Null Value", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1, GetMessageBoxOptions()) : Exit Sub
        If reportname = vbNullString Then MessageBox.Show("Input Param is Null " & System.Reflection.MethodBase.GetCurrentMethod.Name, "Null Value", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1, GetMessageBoxOptions()) : Exit Sub

        Dim fs As FileStream = Nothing
        Dim w As StreamWriter = Nothing
        Try

            ' Colons are stripped because Windows file names cannot contain them, so "Report
            ' 10:30.html" becomes "Report 1030.html".
            fn = Regex.Replace(fn, ":", "")

            ' The tempbin folder must already exist; if it does not, the
            ' DirectoryNotFoundException is an IOException and is handled below.
            fs = New FileStream(sAppPath & "\tempbin\" & fn, FileMode.Create)
            w = New StreamWriter(fs)

            w.AutoFlush = True

            ' The whole page is built in memory and written in one call. If SavedHtmlReportNew
            ' catches an IOException it returns an empty string, which leaves an empty file.
            w.Write(SavedHtmlReportNew(reportname, dt, iStyle))

            ' Closing here, before the file is opened, flushes the content and releases the handle
            ' for whatever program ProcessOpen starts.
            If w IsNot Nothing Then w.Close()
            If fs IsNot Nothing Then fs.Close()

            If Show Then
                ProcessOpen("file:///" & sAppPath & "\tempbin\" & fn)
            End If

        Catch ex As FileLoadException
            ' Only FileLoadException and IOException are handled here; any other exception reaches
            ' the caller after the Finally block has run.
            mxErrorHandler.ErrHandler(ex, System.Reflection.MethodBase.GetCurrentMethod.Name)

        Catch ex As IOException
            mxErrorHandler.ErrHandler(ex, System.Reflection.MethodBase.GetCurrentMethod.Name)

        Finally
            ' Closing again after the Close calls above does nothing; after an error it frees the file.
            If w IsNot Nothing Then w.Close()
            If fs IsNot Nothing Then fs.Close()
        End Try

    End Sub

    ''' <summary>
    ''' Builds the complete page in the shared builder and returns it. The head holds the sort
    ''' script reference, the chosen stylesheet and the title. The body holds the report name as a
    ''' heading followed by the table from SavedHtmlTableNew.
    ''' </summary>
    Private Function SavedHtmlReportNew(ByVal rptname As String, ByVal dt As DataTable, ByVal iStyle As Short) As String

        Try
            ClearStringBuilder()

            sBuilder.Append("<!DOCTYPE HTML PUBLIC -//W3C//DTD HTML 4.01 Transitional//EN > ")
            sBuilder.Append("<html>")
            sBuilder.Append("<head>")
            ' The table written by SavedHtmlTableNew carries class 'sortable' for this external
            ' script, so column sorting depends on the page being able to load it.
            sBuilder.Append("<script src='http://www.tablescripts.example/sorttable.js'></script>")
            ' Case 0 and Case Else append the same stylesheet, so a value such as 7 or -1 renders
            ' exactly like style 0.
            Select Case iStyle
                Case 0
                    sBuilder.Append("<style>#itsthetable{background:#F0F0F0 url(back01.gif) no-repeat}table{margin:0;padding:0;font:normal 0.9em tahoma,arial,sans-serif;line-height:1.4em;border-collapse:collapse;border:4px solid #ADBBCA;color:#4F6480;background:#F0F0F0}table caption{margin:0;height:32px;padding:0;color:#4F6480;line-height:2em;text-align:left;font:bold 150% georgia,serif;text-transform:uppercase;letter-spacing:0.14em}thead{color:#fff;background:#5E7796}thead tr th{padding:4px 8px 4px 8px}thead th{border:4px solid #ADBBCA}tfoot{background:#fff}tfoot tr td,tfoot tr th,tbody tr td{padding:4px}tbody tr:hover{background:#fff}tbody tr{border:4px solid #ADBBCA}tbody th{padding:8px;border:4px solid #ADBBCA}tbody td{background:#E9ECEE}tbody tr.odd{background:#C4CFDB}tbody tr.odd td{background:#F0F0F0;color:#4F6480}tbody tr.odd:hover{background:#fff}tbody tr th a:link{font:bold 0.9em tahoma,arial,sans-serif;color:#5E7796;text-decoration:underline}tbody tr th a:visited{font:bold 0.9em tahoma,arial,sans-serif;color:#5E7796;text-decoration:none}tbody tr th a:hover{font:bold 0.9em tahoma,arial,sans-serif;color:#5E7796;text-decoration:none}tbody tr th a:active{font:bold 0.9em tahoma,arial,sans-serif;color:#5E7796;text-decoration:line-through}tbody tr th a:visited:after{content:'\00A0\221A'}tbody td a:link{font:normal 0.9em tahoma,arial,sans-serif;color:#808000;text-decoration:underline}tbody td a:visited{font:normal 0.9em tahoma,arial,sans-serif;color:#808000;text-decoration:none}tbody td a:hover{font:normal 0.9em tahoma,arial,sans-serif;color:#808000;text-decoration:none}tbody td a:active{font:normal 0.9em tahoma,arial,sans-serif;color:#808000;text-decoration:underline}tbody td a:visited:after{content:'\00A0\221A';color:#808000;text-decoration:none}tbody td+td+td+td a{background:transparent url(downloadcss244.gif) no-repeat scroll 0 50%;display:block;height:24px;width:24px;overflow:hidden;text-decoration:none;text-indent:-5000px;border:none}tbody td+td+td+td a:hover{background:transparent url(downloadcss2441.gif) no-repeat scroll 0 50%;display:block;height:24px;width:24px;overflow:hidden;text-decoration:none;text-indent:-5000px;border:none}</style>")
                Case 1
                    ' Style 1 fixes the table width at 650px and draws its caption, headers and
                    ' rows from image files named by relative URLs, so those images are looked up
                    ' next to the written page.
                    sBuilder.Append("<style>table{width:650px;border-collapse:collapse;border:1px solid #FFCA5E}caption{font:1.8em/1.8em Arial,Helvetica,sans-serif;text-align:left;text-indent:10px;background:url(bg_caption.jpg) right top;height:45px;color:#FA0}thead th{background:url(bg_th.jpg) no-repeat right;height:47px;color:#FFF;font-size:0.8em;font-weight:bold;padding:0px 7px;margin:20px 0px 0px;text-align:left;border-right:1px solid #FCF1D4}tbody tr{background:url(bg_td1.jpg) repeat-x top}tbody tr.odd{background:#FFF8E8 url(bg_td2.jpg) repeat-x}tbody th,td{font-size:0.8em;line-height:1.4em;font-family:Arial,Helvetica,sans-serif;color:#777;padding:10px 7px;border-top:1px solid #FFCA5E;border-right:1px solid #DDD;text-align:left}a{color:#777;font-weight:bold;text-decoration:underline}a:hover{color:#F8A704;text-decoration:underline}tfoot th{background:url(bg_total.jpg) repeat-x bottom;color:#FFF;height:30px}tfoot td{background:url(bg_total.jpg) repeat-x bottom;color:#FFF;height:30px}</style>")

                Case 2
                    ' Style 2 uses colors and borders only, with no images.
                    sBuilder.Append("<style>table{  border-collapse:collapse;  border:2px solid #996;  font:normal 80%/140% verdana,arial,helvetica,sans-serif; color:#333; background:#fffff0}caption{ padding:0 .4em .4em; text-align:left; font-size:1em; font-weight:bold; text-transform:uppercase; color:#333; background:transparent}td,th{ border:1px solid #cc9; padding:.3em}thead th,tfoot th{ border:1px solid #cc9; text-align:left; font-size:1em; font-weight:bold; color:#444; background:#dbd9c0}tbody td a{ background:transparent; color:#72724c; text-decoration:none; border-bottom:1px dotted #cc9}tbody td a:hover{ background:transparent; color:#666; border-bottom:1px dotted #72724c}tbody th a{ background:transparent; color:#72724c; text-decoration:none; font-weight:bold; border-bottom:1px dotted #cc9}tbody th a:hover{ background:transparent; color:#666; border-bottom:1px dotted #72724c}tbody th,tbody td{ vertical-align:top; text-align:left}tfoot td{ border:1px solid #996}.odd{ color:#333; background:#f7f5dc}tbody tr:hover{ color:#333; background:#fff}tbody tr:hover th,tbody tr.odd:hover th{ color:#333; background:#ddd59b}</style>")
                Case 3
                    ' Style 3 loads its bullet and link icons from absolute web addresses, so they
                    ' appear only when the viewer can reach them.
                    sBuilder.Append("<style>table{border-collapse:collapse;font-family:'Trebuchet MS','Lucida Sans Unicode',verdana,lucida,helvetica,sans-serif;font-size:0.8em;margin:0;padding:0}caption{font-size:1.4em;font-stretch:condensed;font-weight:bold;padding-bottom:5px;text-align:left;text-transform:uppercase}th,td{border-bottom:1px solid #666;border-top:1px solid #666;padding:0.6em;vertical-align:4px}th{text-align:left;text-transform:uppercase}thead th,tfoot th,tfoot td{background-color:#cc9;font-size:1.1em}tbody th{background:url(http://www.clacksweb.org.uk/images/bullet_vacancy.gif) no-repeat 6px 0.8em;padding-left:24px}tbody th,td{background-color:#eee}tbody tr:hover td,tbody tr:hover th{background-color:#E5E5CB}tr.odd td,tr.odd th{background-color:#ddd}tbody a{color:#333}tbody a:visited{color:#999}tbody a:hover{color:#33c}tbody a:active{color:#33c}tbody td+td+td+td a{background:url(http://www.clacksweb.org.uk/images/external.gif) no-repeat right 0.4em;padding-right:12px}tfoot th{text-align:right}tfoot th:after{content:':'}</style>")
                Case Else
                    sBuilder.Append("<style>#itsthetable{background:#F0F0F0 url(back01.gif) no-repeat}table{margin:0;padding:0;font:normal 0.9em tahoma,arial,sans-serif;line-height:1.4em;border-collapse:collapse;border:4px solid #ADBBCA;color:#4F6480;background:#F0F0F0}table caption{margin:0;height:32px;padding:0;color:#4F6480;line-height:2em;text-align:left;font:bold 150% georgia,serif;text-transform:uppercase;letter-spacing:0.14em}thead{color:#fff;background:#5E7796}thead tr th{padding:4px 8px 4px 8px}thead th{border:4px solid #ADBBCA}tfoot{background:#fff}tfoot tr td,tfoot tr th,tbody tr td{padding:4px}tbody tr:hover{background:#fff}tbody tr{border:4px solid #ADBBCA}tbody th{padding:8px;border:4px solid #ADBBCA}tbody td{background:#E9ECEE}tbody tr.odd{background:#C4CFDB}tbody tr.odd td{background:#F0F0F0;color:#4F6480}tbody tr.odd:hover{background:#fff}tbody tr th a:link{font:bold 0.9em tahoma,arial,sans-serif;color:#5E7796;text-decoration:underline}tbody tr th a:visited{font:bold 0.9em tahoma,arial,sans-serif;color:#5E7796;text-decoration:none}tbody tr th a:hover{font:bold 0.9em tahoma,arial,sans-serif;color:#5E7796;text-decoration:none}tbody tr th a:active{font:bold 0.9em tahoma,arial,sans-serif;color:#5E7796;text-decoration:line-through}tbody tr th a:visited:after{content:'\00A0\221A'}tbody td a:link{font:normal 0.9em tahoma,arial,sans-serif;color:#808000;text-decoration:underline}tbody td a:visited{font:normal 0.9em tahoma,arial,sans-serif;color:#808000;text-decoration:none}tbody td a:hover{font:normal 0.9em tahoma,arial,sans-serif;color:#808000;text-decoration:none}tbody td a:active{font:normal 0.9em tahoma,arial,sans-serif;color:#808000;text-decoration:underline}tbody td a:visited:after{content:'\00A0\221A';color:#808000;text-decoration:none}tbody td+td+td+td a{background:transparent url(downloadcss244.gif) no-repeat scroll 0 50%;display:block;height:24px;width:24px;overflow:hidden;text-decoration:none;text-indent:-5000px;border:none}tbody td+td+td+td a:hover{background:transparent url(downloadcss2441.gif) no-repeat scroll 0 50%;display:block;height:24px;width:24px;overflow:hidden;text-decoration:none;text-indent:-5000px;border:none}</style>")

            End Select

            ' The report name is HTML-encoded in both the title and the heading, so a name such as
            ' "A & B" shows as text rather than markup.
            sBuilder.Append("<title>" & System.Net.WebUtility.HtmlEncode(rptname) & "</title>")
            sBuilder.Append("<meta http-equiv=Content-Type content=text/html> ")

            sBuilder.Append("</head>")
            sBuilder.Append("<body>")
            sBuilder.Append("<p><font face=Arial, Helvetica, sans-serif><strong><font size=3>" & System.Net.WebUtility.HtmlEncode(rptname) & "</font></strong><br>")
            sBuilder.Append("</font></font></p>")
            ' The return value is not used. SavedHtmlTableNew appends straight into sBuilder, and
            ' that is what places the table between the heading and </body>.
            SavedHtmlTableNew(dt)
            sBuilder.Append("</body>")
            sBuilder.Append("</html>")

            Return sBuilder.ToString()

        Catch ex As IOException
            mxErrorHandler.ErrHandler(ex, System.Reflection.MethodBase.GetCurrentMethod.Name)
            ' On an IOException the caller receives an empty string and writes it as an empty
            ' file.
            Return String.Empty
        End Try

    End Function


    ''' <summary>
    ''' Appends a table to the shared builder: one row of column headings, then one row per data
    ''' row, with every cell written as a &lt;td&gt;. It returns the whole builder text so far, not
    ''' just the table.
    ''' </summary>
    Private Function SavedHtmlTableNew(ByVal dt As DataTable) As String

        dt.Locale = New System.Globalization.CultureInfo("en-US", False)

        Dim dr As DataRow = Nothing
        Dim col As DataColumn = Nothing

        Try

            sBuilder.Append("<table class='sortable' width=80%>")

            ' This loop runs at most once, using the first row only as a trigger to write the
            ' heading row. A table with no rows therefore gets an empty table with no heading row.
            For Each dr In dt.Rows
                sBuilder.Append("<tr>")
                For Each col In dt.Columns
                    ' DataColumn.ToString yields the column's Expression if one is set, otherwise
                    ' its ColumnName, and that text is HTML-encoded as the heading.
                    sBuilder.Append("<td>" & System.Net.WebUtility.HtmlEncode(col.ToString) & "</td>")
                Next
                sBuilder.Append("</tr>")
                Exit For
            Next

            Dim sVal As String = String.Empty

            'loop thru the rows - >
            For Each dr In dt.Rows
                sBuilder.Append("<tr>")
                For Each col In dt.Columns
                    sVal = dr(col).ToString

                    ' An empty value, which includes DBNull because it converts to "", is shown as
                    ' "_". Every other value is HTML-encoded, for example "a<b" becomes "a&lt;b".
                    If sVal.Length = 0 Then
                        sVal = "_"
                    Else
                        sVal = System.Net.WebUtility.HtmlEncode(sVal)
                    End If

                    sBuilder.Append("<td>" & sVal & "</td>")
                Next
                sBuilder.Append("</tr>")
            Next

            sBuilder.Append("</table>")

            ' The DataTable passed in is disposed here, so the caller must not use it after the
            ' report has been built.
            If Not dt Is Nothing Then dt.Dispose()
            If Not dr Is Nothing Then dr = Nothing
            If Not col Is Nothing Then col.Dispose()

            Return sBuilder.ToString

        Catch ex As IOException
            mxErrorHandler.ErrHandler(ex, System.Reflection.MethodBase.GetCurrentMethod.Name)
            ' An empty string is returned on IOException, but the caller ignores this return value
            ' and keeps whatever was already appended.
            Return String.Empty
        End Try

    End Function


End Module
