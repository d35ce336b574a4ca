Partial Public Class TreeViewDataAccess
    Partial Public Structure TreeViewData
        ''' <summary>Takes the whole tree (zNodes) for saving; TreeNodeData.ToTreeNode is the inverse.</summary>
        Public Sub New(ByVal treeview As TreeView)
            ' Only the top-level collection is passed; FromNodes recurses into the children of
            ' each node.
            Nodes = FromNodes(treeview.Nodes)
        End Sub

        Private Shared Function FromNodes(ByVal treeNodes As TreeNodeCollection) As TreeNodeData()
            ' Sized Count - 1, so an empty collection gives a zero-length array rather than
            ' Nothing. This also ends the recursion at leaf nodes.
            Dim result(treeNodes.Count - 1) As TreeNodeData
            For i As Integer = 0 To treeNodes.Count - 1
                Dim n As TreeNode = treeNodes(i)
                ' TreeNodeData is a structure, so its fields are set in place on the array
                ' element.
                result(i).Text = n.Text
                result(i).ImageIndex = n.ImageIndex
                result(i).SelectedImageIndex = n.SelectedImageIndex
                result(i).Checked = n.Checked
                result(i).Expanded = n.IsExpanded
                result(i).Tag = n.Tag
                ' Nodes that are plain TreeNodes keep the structure's defaults for version,
                ' connection string and server.
                Dim z As zNode = TryCast(n, zNode)
                If z IsNot Nothing Then
                    result(i).MajorVersion = z.MajorVersion
                    result(i).ConnectionString = z.ConnectionString
                    result(i).SQLServer = z.SQLServer
                End If
                result(i).Nodes = FromNodes(n.Nodes)
            Next
            Return result
        End Function
    End Structure
End Class
