' Lets the user pick diagrams from a tree of model packages, either one by selection or several by
' check boxes. ConstructTree must run first: it sets the mode, rebuilds the tree from
' Package.ModelRoots and clears PickedDiagramIDs. Package nodes carry the tag -1 and diagram nodes
' carry their diagram ID, and every handler tells them apart by that tag. OK turns the checked or
' selected diagrams into PickedDiagramIDs, while Cancel leaves it empty.
Namespace MELLANEX
Friend Class DiagramPicker
    Public Sub ConstructTree(ByVal diagramType As String, ByVal ignoreDiagramID As Integer, ByVal isMultiSelect As Boolean)
        _isMultiSelect = isMultiSelect
        TreeViewDiagram.Nodes.Clear()
        For Each pkg As Package In Package.ModelRoots
            Dim lastNode As TreeNode = Nothing
            AddTreeItem(pkg, lastNode, diagramType, ignoreDiagramID)
        Next
        Me.PickedDiagramIDs = ""

        If _isMultiSelect Then
            TreeViewDiagram.CheckBoxes = True
        End If
    End Sub
    ''' <summary>
    ''' Adds the package node, then its child packages, then its diagrams, so sub-packages are
    ''' listed above diagrams. A diagram is skipped when it is invalid, equals ignoreDiagramID, or
    ''' has a type not found as a substring of diagramType, so diagramType may name several types.
    ''' Packages are added even when nothing under them passes.
    ''' </summary>
    Private Sub AddTreeItem(ByRef package As Package, ByRef pos As TreeNode, ByVal diagramType As String,
                            ByVal ignoreDiagramID As Integer)
        Dim pkgnode As New TreeNode(package.Name)
        pkgnode.Tag = -1
        pkgnode.ImageIndex = 0
        If pos Is Nothing Then
            TreeViewDiagram.Nodes.Add(pkgnode)
        Else
            pos.Nodes.Add(pkgnode)
        End If
        For Each pkg As Package In package.Children
            AddTreeItem(pkg, pkgnode, diagramType, ignoreDiagramID)
        Next
        For Each bd As Diagram In package.Diagrams
            If Not bd.IsValid Then
                Continue For
            End If

            If bd.ID = ignoreDiagramID Then
                Continue For
            End If
            If Not diagramType.Contains(bd.Type) Then
                Continue For
            End If

            Dim diagramnode As New TreeNode(bd.Name)
            diagramnode.Tag = bd.ID
            ' Image 0 marks packages, 2 marks SRSD diagrams and 1 marks every other diagram; the
            ' selected image matches the normal one.
            If bd.Type = "SRSD" Then
                diagramnode.ImageIndex = 2
            Else
                diagramnode.ImageIndex = 1
            End If
            diagramnode.SelectedImageIndex = diagramnode.ImageIndex
            pkgnode.Nodes.Add(diagramnode)
        Next
    End Sub

    Property PickedDiagramIDs() As String
    Private _isMultiSelect As Boolean

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        If Me._isMultiSelect Then
            ' Multi-select gathers checked diagram IDs from the whole tree, and commas in that
            ' text become semicolons. Single-select takes the selected node's tag, which
            ' AfterSelect keeps to a diagram ID by disabling OK on packages.
            Me.PickedDiagramIDs = GetCheckedNodeTag(TreeViewDiagram.Nodes).Replace(",", ";")
        Else
            Me.PickedDiagramIDs = CStr(TreeViewDiagram.SelectedNode.Tag)

        End If
        Me.Close()
    End Sub
    Private Function GetCheckedNodeTag(ByVal nodes As TreeNodeCollection) As String
        Dim ids As New IDList
        For Each node As TreeNode In nodes
            ' Package nodes are never added themselves, but their subtrees are always searched,
            ' whether they are checked or not.
            If node.Checked And node.Tag <> -1 Then
                ids.Add(node.Tag)
            End If
            ids.Add(GetCheckedNodeTag(node.Nodes))
        Next
        Return ids.ToString
    End Function
    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        Me.PickedDiagramIDs = ""
        Me.Close()
    End Sub

    Private Sub TreeViewDiagram_AfterCheck(ByVal sender As System.Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles TreeViewDiagram.AfterCheck
        If Not Me._isMultiSelect Then
            Return
        End If
        OK_Button.Enabled = True
        Dim tag As Object = e.Node.Tag
        If tag <> -1 Then
            Return
        End If
        ' Checking a package checks or clears every node under it; each change raises this handler
        ' again for that child.
        Me.UpdateChildStatus(e.Node, e.Node.Checked)
    End Sub

    Private Sub UpdateChildStatus(ByVal node As TreeNode, ByVal status As Boolean)
        For Each ch As TreeNode In node.Nodes
            ch.Checked = status
            UpdateChildStatus(ch, status)
        Next
    End Sub

    Private Sub TreeViewDiagram_AfterSelect(ByVal sender As System.Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles TreeViewDiagram.AfterSelect
        If Me._isMultiSelect Then
            Return
        End If
        OK_Button.Enabled = True
        Dim tag As Object = e.Node.Tag
        If tag <> -1 Then
            Return
        End If
        OK_Button.Enabled = False
    End Sub

    Private Sub TreeViewDiagram_NodeMouseClick(ByVal sender As Object, ByVal e As TreeNodeMouseClickEventArgs) Handles TreeViewDiagram.NodeMouseClick
        If Not Me._isMultiSelect Then
            Return
        End If

        ' In multi-select, a click on a diagram's label text toggles its check, not only a click
        ' on the box.
        Dim hitInfo As TreeViewHitTestInfo = TreeViewDiagram.HitTest(e.Location)
        If hitInfo.Location = TreeViewHitTestLocations.Label And
                e.Node.Tag <> -1 Then
            e.Node.Checked = Not e.Node.Checked
            OK_Button.Enabled = True

        End If
    End Sub
End Class
End Namespace
