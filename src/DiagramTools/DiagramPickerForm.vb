' Lets the user pick one or several diagrams from a tree of model packages and returns their ids
' as text. Populate must run first: it rebuilds the tree and records whether checkboxes are used.
' Package nodes carry Tag -1 and diagram nodes carry their DiagramId. The tree events use that Tag
' to keep the OK button and check marks in step, and OK reads the selected node or every checked
' diagram into SelectedValue.
Namespace DiagramTools
Friend Class DiagramPickerForm

    Private _diagramId As String
    Private _IsMultipleSelection As Boolean

    Public Sub New()

        ' Cet appel est requis par le concepteur.
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Resets SelectedValue to empty, so a form closed without OK reports nothing; checkboxes are
    ''' switched on only in multiple mode.
    ''' </summary>
    Public Sub Populate(ByVal diagramKinds As String, ByVal excludedDiagramId As Integer, ByVal isMultipleSelection As Boolean)
        _IsMultipleSelection = isMultipleSelection
        TreeViewDiagram.Nodes.Clear()

        For Each p As PackageHandle In PackageHandle.EnumerateModels()
            AddPackageNode(p, Nothing, diagramKinds, excludedDiagramId)
        Next

        SelectedValue = ""
        If _IsMultipleSelection Then
            TreeViewDiagram.CheckBoxes = True
        End If
    End Sub

    ''' <summary>
    ''' Adds the package under myparent, or at the root when myparent is Nothing, and recurses into
    ''' subpackages before listing diagrams, so subpackages come first under each package.
    ''' </summary>
    Private Sub AddPackageNode(ByRef p As PackageHandle, ByRef myparent As TreeNode, ByVal diagramKinds As String, ByVal excludedDiagramId As Integer)
        Dim t As TreeNode
        Dim d As MellanexDiagram

        t = New TreeNode(p.PackageName)
        ' Tag -1 marks a package node; the check, select and click handlers use it to tell
        ' packages from diagrams.
        t.Tag = -1
        t.ImageIndex = 0

        If (myparent Is Nothing) Then
            TreeViewDiagram.Nodes.Add(t)
        Else
            myparent.Nodes.Add(t)
        End If

        For Each sp As PackageHandle In p.EnumerateSubPackages()
            AddPackageNode(sp, t, diagramKinds, excludedDiagramId)
        Next

        For Each d In p.EnumerateDiagrams()
            If Not d.IsMellanexDiagram() Then Continue For
            If d.DiagramId = excludedDiagramId Then Continue For

            ' A diagram is listed only when its kind occurs within diagramKinds.
            If Not diagramKinds.Contains(d.DiagramKind) Then
                ' Contains is a substring test, so with diagramKinds "SRSD;ABC" kinds SRSD and ABC
                ' pass, and so does any kind found inside that text.
                Continue For
            End If

            Dim mytn As New TreeNode(d.Name)
            mytn.Tag = d.DiagramId
            If d.DiagramKind = "SRSD" Then
                mytn.ImageIndex = 2
            Else
                mytn.ImageIndex = 1
            End If

            mytn.SelectedImageIndex = mytn.ImageIndex
            t.Nodes.Add(mytn)
        Next


    End Sub

    Private Sub RetrieveDiagram(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OkButton.Click
        If Not _IsMultipleSelection Then ' simple 
            ' With no node selected the value stays empty.
            SelectedValue = CStr(Me.TreeViewDiagram.SelectedNode?.Tag)
        Else ' multiple
            ' The ids of checked diagram nodes are gathered from the whole tree, and commas in the
            ' joined text become semicolons.
            SelectedValue = GetCheckedDiagramIds(TreeViewDiagram.Nodes).Replace(",", ";")
        End If

        Me.Close()
    End Sub

    ''' <summary>
    ''' Walks the tree depth first, adding each checked diagram's Tag and then the result for its
    ''' children.
    ''' </summary>
    Private Function GetCheckedDiagramIds(ByVal tnc As TreeNodeCollection) As String
        Dim stb As New IdSet
        Dim t As TreeNode

        For Each t In tnc
            If t.Checked And t.Tag <> -1 Then
                stb.Add(CStr(t.Tag))
            End If
            stb.Add(GetCheckedDiagramIds(t.Nodes))
        Next

        Return stb.ToString
    End Function

    Private Sub DiagramCanceled(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CancelButton.Click
        SelectedValue = ""
        Me.Close()
    End Sub

    ''' <summary>
    ''' In multiple mode any check change enables OK, and checking a package node cascades to all
    ''' its descendants.
    ''' </summary>
    Private Sub DiagramChecked(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles TreeViewDiagram.AfterCheck
        If Not _IsMultipleSelection Then Return

        Me.OkButton.Enabled = True
        Dim t As TreeNode = e.Node

        ' package id is -1
        If t.Tag <> -1 Then Exit Sub

        CheckNode(t, t.Checked)
    End Sub

    Private Sub CheckNode(ByVal parent As TreeNode, ByVal Checked As Boolean)
        Dim t As TreeNode

        For Each t In parent.Nodes

            t.Checked = Checked
            CheckNode(t, Checked)
        Next

    End Sub

    ''' <summary>
    ''' In single mode OK is enabled for a diagram node and disabled again for a package node.
    ''' </summary>
    Private Sub DiagramSelected(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles TreeViewDiagram.AfterSelect
        If _IsMultipleSelection Then Return
        Me.OkButton.Enabled = True
        Dim t As TreeNode = e.Node

        ' package id is -1
        If t.Tag <> -1 Then Exit Sub

        Me.OkButton.Enabled = False

    End Sub

    ''' <summary>
    ''' In multiple mode, clicking the label of a diagram node toggles its checkbox.
    ''' </summary>
    Private Sub NodeClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeNodeMouseClickEventArgs) Handles TreeViewDiagram.NodeMouseClick
        If _IsMultipleSelection Then
            Dim hi As TreeViewHitTestInfo = TreeViewDiagram.HitTest(e.Location)

            If hi.Location = TreeViewHitTestLocations.Label And e.Node.Tag <> -1 Then
                e.Node.Checked = Not e.Node.Checked
                Me.OkButton.Enabled = True
            End If
        End If
    End Sub

    Public Property SelectedValue() As String
        Get
            Return Me._diagramId
        End Get
        Set(ByVal Value As String)
            Me._diagramId = Value
        End Set
    End Property

End Class
End Namespace
