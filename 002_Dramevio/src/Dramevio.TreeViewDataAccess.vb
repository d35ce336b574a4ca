' Turns a TreeView into an XML string and back through XmlSerializer, using serializable
' structures that mirror the tree. TreeNodeData carries each node's display state, MajorVersion,
' ConnectionString, SQLServer and its children, and ToTreeNode rebuilds them recursively as zNode
' objects. Saving wraps the tree in TreeViewData and serializes it. Loading deserializes a
' TreeViewData and appends its nodes to the given tree.
Option Explicit On

Imports System
Imports System.IO
Imports System.Windows.Forms
Imports System.Xml.Serialization

Partial Public Class TreeViewDataAccess
    <Serializable()> _
    Partial Public Structure TreeViewData
        Public Nodes As TreeNodeData()

        Public Sub PopulateTree(ByVal treeview As TreeView)
            ' An absent or empty node list leaves the tree untouched and skips the BeginUpdate and
            ' EndUpdate pair.
            If Nodes Is Nothing OrElse Nodes.Length = 0 Then Return
            ' BeginUpdate and EndUpdate hold off repainting while the roots are added. Existing
            ' nodes are kept, so loading the same string twice shows every root twice.
            treeview.BeginUpdate()
            Dim i As Integer = 0
            For i = 0 To Nodes.Length - 1
                treeview.Nodes.Add(Nodes(i).ToTreeNode())
            Next
            treeview.EndUpdate()
        End Sub
    End Structure   'TreeViewData

    <Serializable()> _
    Public Structure TreeNodeData
        Dim Text As String
        Dim ImageIndex As Integer
        Dim SelectedImageIndex As Integer
        Dim Checked As Boolean
        Dim Expanded As Boolean
        Dim Tag As Object
        Dim MajorVersion As Integer
        Dim ConnectionString As String
        Dim SQLServer As String
        Dim Nodes As TreeNodeData()

        Public Function ToTreeNode() As zNode
            Dim newNode As New zNode()
            newNode.Text = Text
            newNode.ImageIndex = ImageIndex
            newNode.SelectedImageIndex = SelectedImageIndex
            newNode.Checked = Checked
            newNode.Tag = Tag
            newNode.MajorVersion = MajorVersion
            newNode.ConnectionString = ConnectionString
            newNode.SQLServer = SQLServer
            If Expanded Then newNode.Expand()

            Dim i As Integer
            If Nodes Is Nothing OrElse Nodes.Length = 0 Then Return newNode
            For i = 0 To Nodes.Length - 1
                ' Children are converted depth first, so a whole subtree is built before its
                ' parent is attached to anything.
                newNode.Nodes.Add(Nodes(i).ToTreeNode())
            Next

            Return newNode
        End Function
    End Structure   'TreeNodeData

    Public Shared Function SaveToHashTableTreeViewData(ByVal cTreeView As TreeView) As String
        Dim serializer As New XmlSerializer(GetType(TreeViewDataAccess.TreeViewData))

        Dim writer As New StringWriter(System.Globalization.CultureInfo.InvariantCulture)
        Dim ss As String

        serializer.Serialize(writer, New TreeViewDataAccess.TreeViewData(cTreeView))
        ss = writer.ToString()
        serializer = Nothing
        writer.Flush()
        writer.Close()
        writer = Nothing
        Return ss
    End Function

    Public Shared Sub LoadFromHashTableTreeViewData(ByVal treeView As TreeView, ByVal str As String)
        Dim serializer As New XmlSerializer(GetType(TreeViewDataAccess.TreeViewData))
        If serializer Is Nothing Then Return

        Dim reader As New StringReader(str)
        Try
            ' Deserialization finishes before any node is added. If the text is malformed or has
            ' the wrong root, the exception comes before the tree changes, the empty Catch
            ' discards it, and the method returns normally.
            Dim newTree As TreeViewData = CType(serializer.Deserialize(reader), TreeViewData)
            newTree.PopulateTree(treeView)
        Catch ex As Exception
        Finally
            reader.Close()
            reader = Nothing
        End Try
    End Sub
End Class   'TreeViewDataAccess
