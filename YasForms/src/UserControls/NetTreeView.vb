' Shows a net document as a tree in which each node holds a net in its Tag and its children are
' the nets of that net's pages. SetNet rebuilds the tree from the document root and gives the
' given net a red, underlined look. Selecting a node moves that look, may open a label editor, and
' reports the node's net to the registered observer and selector callbacks. A finished label edit
' renames the tagged net and notifies the observer again. Dragging a node hands the converter's
' document to drag and drop, and any invalidation refreshes every label from the nets' current
' names.
Imports System.ComponentModel
Imports System.Windows.Forms

Imports PNML
Imports PNMLImaging

Namespace UserControls
Public Class NetTreeView
    Inherits UserControl

    Public Delegate Sub PNMLNetObserverDelegate(ByVal net As PNMLNet)

    ''' <summary>
    ''' Called with the selected net after a selection or a rename; until OnNetContentModified sets
    ''' it, nothing is notified.
    ''' </summary>
    Private _treeviewNetChangeObserver As PNMLNetObserverDelegate

    'reference to the treenode to stop editing when changing selection in treeview
    Private _nodeBeingEdited As TreeNode = Nothing

    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' The value goes to the group box caption as well as the base control, and reading it returns
    ''' the caption.
    ''' </summary>
    <Browsable(True)> _
    Public Overrides Property Text() As String
        Get
            Return gbTreeview.Text
        End Get
        Set(ByVal value As String)
            MyBase.Text = value
            gbTreeview.Text = value
        End Set
    End Property

    Public Sub OnNetContentModified(ByVal obs As PNMLNetObserverDelegate)
        _treeviewNetChangeObserver = obs
    End Sub

    Private _netSelector As PNMLUtilities.Command

    ''' <summary>
    ''' The selector is called with the id of the net whose node the user selects.
    ''' </summary>
    Public Sub SetNetSelector(ByVal netSelector As PNMLUtilities.Command)
        _netSelector = netSelector
    End Sub

    Private _documentConverter As PNML.Collections.PNMLConverter(Of IPNMLNet, PNMLDocument)

    ''' <summary>
    ''' A node dragged from the tree carries the document the converter makes of its net; without a
    ''' converter, or when it gives Nothing, nothing is dragged.
    ''' </summary>
    Public Sub SetDocumentConverter(ByVal converter As PNML.Collections.PNMLConverter(Of IPNMLNet, PNMLDocument))
        _documentConverter = converter
    End Sub

    Private Sub treeviewChanged()
        ' Fires only when the selected node's Tag is a PNMLNet; nodes with any other tag are
        ' passed over.
        If Me._treeviewNetChangeObserver IsNot Nothing AndAlso tvNet.SelectedNode IsNot Nothing AndAlso TypeOf (tvNet.SelectedNode.Tag) Is PNMLNet Then
            Me._treeviewNetChangeObserver(CType(tvNet.SelectedNode.Tag, PNMLNet))
        End If
    End Sub

    'set the treeview tree to black
    Private Sub makeAllTreeNodesBlack(ByVal treeNode As TreeNode)
        ' Clearing NodeFont makes the node fall back to the tree's font, which removes the
        ' underline.
        treeNode.ForeColor = Color.Black
        treeNode.NodeFont = Nothing
        For Each tnode As TreeNode In treeNode.Nodes
            makeAllTreeNodesBlack(tnode)
        Next
    End Sub

    ''' <summary>
    ''' Label editing in the tree also serves as permission to rename nets; when it is false,
    ''' selecting a node opens no editor.
    ''' </summary>
    Public Property MayModifyNet() As Boolean
        Get
            Return Me.tvNet.LabelEdit
        End Get
        Set(ByVal value As Boolean)
            Me.tvNet.LabelEdit = value
        End Set
    End Property

    ''' <summary>
    ''' Builds the subtree depth-first: one node for net, then one child for each page, built from
    ''' that page's net. A document with two pages, each holding one nested page, gives a root with
    ''' two children of one child each. The node whose net is currentNet, compared by reference,
    ''' gets the selection look.
    ''' </summary>
    Private Function recAddPages(ByVal net As IPNMLNet, ByVal currentNet As IPNMLNet) As TreeNode
        Dim currentTn As New TreeNode(PNMLImaging.Features.NameToDisplay(net))
        If currentTn.Text = "" Then
            currentTn.Text = "(unnamed)"
        End If
        currentTn.Tag = net
        If (net Is currentNet) Then
            currentTn.ForeColor = Color.Red
            currentTn.NodeFont = New Font(Me.Font, FontStyle.Underline)
        End If
        For Each pageNode As PNMLPage In net.page
            currentTn.Nodes.Add(recAddPages(pageNode.net, currentNet))
        Next
        Return currentTn
    End Function

    Private Sub stopEditingTreeNodeLabel()
        If _nodeBeingEdited IsNot Nothing AndAlso _nodeBeingEdited.IsEditing Then
            _nodeBeingEdited.EndEdit(False)
        End If
        _nodeBeingEdited = Nothing
    End Sub
    Public Sub SetNet(ByVal net As IPNMLNet)
        tvNet.Nodes.Clear()
        ' Starts from net.Document so the whole document is shown, not just the branch of net.
        tvNet.Nodes.Add(recAddPages(net.Document, net))
        tvNet.ExpandAll()
    End Sub

    Private Sub redrawTreeview()
        redrawSubtrees(tvNet.Nodes)
    End Sub

    ''' <summary>
    ''' Relabels existing nodes in place. If a Tag isn't a PNMLNet the cast throws, so that node
    ''' keeps its old text and its children are skipped.
    ''' </summary>
    Private Shared Sub redrawSubtrees(ByVal nodes As TreeNodeCollection)
        For Each node As TreeNode In nodes
            Try
                node.Text = PNMLImaging.Features.NameToDisplay(CType(node.Tag, PNMLNet))
                redrawSubtrees(node.Nodes)
            Catch ex As Exception
            End Try
            If node.Text = "" Then
                node.Text = "(unnamed)"
            End If
        Next
    End Sub

    Private Sub tvNet_AfterSelect(ByVal sender As System.Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles tvNet.AfterSelect
        ' Order matters: any pending edit is closed, all colours are reset, and the new node is
        ' marked. Editing starts only if renaming is allowed, and the callbacks run last.
        stopEditingTreeNodeLabel()
        For Each tnode As TreeNode In tvNet.Nodes
            makeAllTreeNodesBlack(tnode)
        Next
        e.Node.ForeColor = Color.Red
        e.Node.NodeFont = New Font(Me.tvNet.Font, FontStyle.Underline)
        'stop editing the old selected net's name if currently being edited
        If Not _nodeBeingEdited Is Nothing AndAlso _nodeBeingEdited.IsEditing Then
            _nodeBeingEdited.EndEdit(False)
        End If

        If Not _nodeBeingEdited Is Nothing AndAlso _nodeBeingEdited IsNot e.Node Then
            If _nodeBeingEdited.IsEditing Then
                _nodeBeingEdited.EndEdit(True)
            End If
            _nodeBeingEdited = Nothing
        End If

        If Me.tvNet.LabelEdit Then
            If Not e.Node.IsEditing Then
                _nodeBeingEdited = e.Node
                e.Node.BeginEdit()
            End If
        Else
            If e.Node.IsEditing Then
                e.Node.EndEdit(True)
                _nodeBeingEdited = Nothing
            End If
        End If

        treeviewChanged()
        If _netSelector IsNot Nothing AndAlso TypeOf (e.Node.Tag) Is IPNMLNet Then
            ' The selector receives the net's Id, not the net itself.
            _netSelector(CType(e.Node.Tag, IPNMLNet).Id)
        End If
    End Sub

    Private Sub tvNet_ItemDrag(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemDragEventArgs) Handles tvNet.ItemDrag
        If _documentConverter Is Nothing Then Exit Sub
        ' Expects the dragged item to be a TreeNode whose Tag is a net.
        Dim doc As PNMLDocument = _documentConverter(CType(CType(e.Item, TreeNode).Tag, IPNMLNet))
        If doc Is Nothing Then Exit Sub
        DoDragDrop(BririBex.CopyPaste.PNMLDataObject(doc), DragDropEffects.Copy)
    End Sub

    Private Sub tvNet_AfterLabelEdit(ByVal sender As System.Object, ByVal e As System.Windows.Forms.NodeLabelEditEventArgs) Handles tvNet.AfterLabelEdit
        Dim newLabel As String
        newLabel = e.Label
        ' Empty labels and the placeholder text are refused; e.Label is Nothing when the user
        ' leaves the editor without changing the text.
        If newLabel = Nothing OrElse newLabel = "" OrElse newLabel = "(unnamed)" Then
            e.CancelEdit = True
            Exit Sub
        End If

        _nodeBeingEdited = Nothing
        e.Node.EndEdit(False)

        Dim net As PNMLNet = CType(e.Node.Tag, PNMLNet)
        ' The net is written and the observer notified only when the name really changes.
        If net.Name <> e.Label Then
            net.Name = e.Label
            treeviewChanged()
        End If
    End Sub

    Private Sub tvNet_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles tvNet.Leave
        stopEditingTreeNodeLabel()
    End Sub

    ''' <summary>
    ''' Any invalidation relabels every node first, so renames made elsewhere show on the next
    ''' repaint.
    ''' </summary>
    Protected Overrides Sub OnInvalidated(ByVal e As System.Windows.Forms.InvalidateEventArgs)
        redrawTreeview()
        MyBase.OnInvalidated(e)
    End Sub
End Class
End Namespace
