''' <summary>
''' Searches a node's children depth first for one whose text before its first "(" matches a name,
''' ignoring case; for "Orders (3)" the compared part is "Orders". Children with no "(" after the
''' first character are not compared but are searched recursively as groups.
''' </summary>
Module TreeSupport

    Friend Function NodeNameExists(ByVal GroupNode As zNode, ByVal name As String) As Boolean
        If GroupNode.Nodes.Count <= 0 Then Return False
        If GroupNode Is Nothing Then Return False
        If name Is Nothing Then Return False

        Dim nodeText As String = ""
        Dim pos As Integer = 0

        For Each n As zNode In GroupNode.Nodes
            nodeText = n.Text.Trim
            pos = nodeText.IndexOf("(", StringComparison.OrdinalIgnoreCase)
            If pos > 0 Then
                nodeText = n.Text.Substring(0, pos).Trim
                If String.Equals(nodeText, name, StringComparison.OrdinalIgnoreCase) Then
                    Return True
                End If
            Else
                If NodeNameExists(n, name) Then
                    Return True
                End If
            End If
        Next

        Return False
    End Function

End Module
