Imports System.IO
Imports System.Text.RegularExpressions

''' <summary>
''' Feature information page of a monitor tab. The HTML file is shown as plain text (its tags turned
''' into line breaks and list marks), since no HTML engine may be present.
''' </summary>
Public Class frmInfo
    Inherits Form

    Private txtPage As TextBox
    Private WithEvents btnClose As Button

    Public Sub New(ByVal htmlPath As String)
        InitializeComponent()
        Try
            Dim html As String = File.ReadAllText(htmlPath)
            ' Only the first title element is used, and it is HTML-decoded. Without one, the
            ' caption stays "Information".
            Dim title As Match = Regex.Match(html, "<title[^>]*>(.*?)</title>", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
            If title.Success Then Text = Net.WebUtility.HtmlDecode(title.Groups(1).Value.Trim())
            txtPage.Text = HtmlToText(html)
        Catch ex As IOException
            txtPage.Text = "The information page could not be read:" & vbCrLf & htmlPath & vbCrLf & ex.Message
        Catch ex As UnauthorizedAccessException
            txtPage.Text = "The information page could not be read:" & vbCrLf & htmlPath & vbCrLf & ex.Message
        End Try
        ' Puts the caret at the start with nothing selected.
        txtPage.Select(0, 0)
    End Sub

    Friend Shared Function HtmlToText(ByVal html As String) As String
        Const opts As RegexOptions = RegexOptions.IgnoreCase Or RegexOptions.Singleline
        ' Drops head, script and style blocks with their contents, and comments. \1 makes the
        ' closing tag match the opening one.
        Dim t As String = Regex.Replace(html, "<(head|script|style)\b.*?</\1\s*>|<!--.*?-->", "", opts)
        ' Collapses all whitespace, including the source's line breaks, before tags add their own
        ' breaks.
        t = Regex.Replace(t, "\s+", " ")
        t = Regex.Replace(t, "<br\b[^>]*>|</?(tr|div)\b[^>]*>", vbLf, opts)
        t = Regex.Replace(t, "</?(p|h[1-6]|ul|ol|table|pre|blockquote)\b[^>]*>", vbLf & vbLf, opts)
        t = Regex.Replace(t, "<li\b[^>]*>", vbLf & "  - ", opts)
        ' Ends each table cell with three spaces, so cells of one row stay apart on a single line.
        t = Regex.Replace(t, "</t[dh]\s*>", "   ", opts)
        ' Tags are removed before entities are decoded, so &lt;b&gt; stays visible as the text
        ' <b>.
        t = Net.WebUtility.HtmlDecode(Regex.Replace(t, "<[^>]*>", ""))
        Dim lines As New List(Of String)
        For Each line As String In t.Split(ControlChars.Lf)
            line = line.Trim()
            ' Trim removed the indent that list items got, so it is put back here.
            If line.StartsWith("- ") Then line = "  " & line
            ' Blank lines are kept only after a non-blank line. Leading blanks are dropped and
            ' each run of blanks becomes one. For example, </p><p> gives four breaks, which leave
            ' one blank line.
            If line.Length > 0 OrElse (lines.Count > 0 AndAlso lines(lines.Count - 1).Length > 0) Then lines.Add(line)
        Next
        ' TrimEnd drops a trailing blank line that the loop may have kept.
        Return String.Join(vbCrLf, lines.ToArray()).TrimEnd()
    End Function

    Private Sub InitializeComponent()
        txtPage = New TextBox
        btnClose = New Button
        SuspendLayout()
        txtPage.Multiline = True
        txtPage.ReadOnly = True
        txtPage.BackColor = SystemColors.Window
        txtPage.ScrollBars = ScrollBars.Vertical
        txtPage.WordWrap = True
        txtPage.Location = New Point(8, 8)
        txtPage.Size = New Size(584, 410)
        txtPage.Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right
        txtPage.TabIndex = 1
        btnClose.Text = "Close"
        btnClose.DialogResult = DialogResult.Cancel
        btnClose.Location = New Point(512, 426)
        btnClose.Size = New Size(80, 26)
        btnClose.Anchor = AnchorStyles.Bottom Or AnchorStyles.Right
        btnClose.TabIndex = 0
        ClientSize = New Size(600, 460)
        Controls.Add(txtPage)
        Controls.Add(btnClose)
        AcceptButton = btnClose
        CancelButton = btnClose
        MinimizeBox = False
        ShowInTaskbar = False
        StartPosition = FormStartPosition.CenterParent
        Text = "Information"
        ResumeLayout(False)
    End Sub

    Private Sub btnClose_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnClose.Click
        Close()
    End Sub
End Class
