''' <summary>
''' Keeps which nodes of a TreeView are expanded across a rebuild of the tree. SaveTreeView puts
''' the ValuePath of every expanded node in the Session under the given key; RestoreTreeView
''' expands the nodes of the rebuilt tree whose ValuePath was saved.
''' </summary>
Public Class TreeViewState

    Public Sub SaveTreeView(ByVal treeView As TreeView, ByVal key As String)
        Dim expanded As New List(Of String)
        lp_SaveNodes(treeView.Nodes, expanded)
        HttpContext.Current.Session(key & "_TreeViewState") = expanded
    End Sub

    ''' <summary>
    ''' Does nothing when no state was saved under the key.
    ''' </summary>
    Public Sub RestoreTreeView(ByVal treeView As TreeView, ByVal key As String)
        Dim expanded As List(Of String) = TryCast(HttpContext.Current.Session(key & "_TreeViewState"), List(Of String))
        If expanded Is Nothing Then Exit Sub
        lp_RestoreNodes(treeView.Nodes, expanded)
    End Sub

    Private Sub lp_SaveNodes(ByVal nodes As TreeNodeCollection, ByVal expanded As List(Of String))
        For Each node As TreeNode In nodes
            If node.Expanded.HasValue AndAlso node.Expanded.Value Then
                expanded.Add(node.ValuePath)
            End If
            lp_SaveNodes(node.ChildNodes, expanded)
        Next
    End Sub

    ''' <summary>
    ''' A node expanded here is populated first when it populates on demand, so its children can be
    ''' restored in turn.
    ''' </summary>
    Private Sub lp_RestoreNodes(ByVal nodes As TreeNodeCollection, ByVal expanded As List(Of String))
        For Each node As TreeNode In nodes
            If expanded.Contains(node.ValuePath) Then
                node.Expand()
            End If
            lp_RestoreNodes(node.ChildNodes, expanded)
        Next
    End Sub

End Class
