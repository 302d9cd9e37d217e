Imports YasForms.Forms
Imports YasForms.UserControls

''' <summary>
''' The side panel's subnet tree and the property grid of the element menu.
''' </summary>
Public Class NetTreeTests

    <Fact>
    Public Sub NetTreeViewShowsTheSubnetsAndCallsTheSelector()
        Dim doc As PNMLDocument = SmallNet()
        doc.Name = "top"
        ' Each PNMLPage is created inside a net and carries a net of its own. inner lives in
        ' page.net, giving the three levels top, sub and inner.
        Dim page As New PNMLPage(New Point(200, 50), New Size(30, 30), doc) With {.Name = "sub"}
        Dim inner As New PNMLPage(New Point(50, 50), New Size(30, 30), page.net) With {.Name = "inner"}
        Dim selected As New List(Of String)

        Using host As New Form(), tree As New NetTreeView()
            host.Controls.Add(tree)
            host.Show()
            tree.SetNetSelector(AddressOf selected.Add)
            tree.MayModifyNet = False
            ' SetNet gets the subnet, yet the tree's single root is the top net, so the whole
            ' hierarchy is shown from the top.
            tree.SetNet(page.net)

            Dim tv As TreeView = Child(Of TreeView)(tree, "tvNet")
            Dim root As TreeNode = tv.Nodes.Cast(Of TreeNode)().Single()
            Assert.Equal("top", root.Text)
            Dim subNode As TreeNode = root.Nodes.Cast(Of TreeNode)().Single()
            Assert.Equal("sub", subNode.Text)
            ' The node of the net passed to SetNet is expected in red.
            Assert.Equal(Color.Red, subNode.ForeColor)
            Assert.Equal("inner", subNode.Nodes(0).Text)

            tv.SelectedNode = subNode.Nodes(0)
            ' Selecting a node makes the tree call the selector once, with that node's net Id.
            Assert.Equal({inner.net.Id}, selected)
        End Using
    End Sub

    <Fact>
    Public Sub PropertyEditorFormShowsAnElementOrANet()
        Dim doc As PNMLDocument = SmallNet()
        Dim p1 As PNMLPlace = doc.place.L().Single(Function(p) p.Name = "p1")
        Using form As New PropertyEditorForm()
            form.SelectedObject = p1
            ' The title joins the element's kind with its ToString.
            Assert.Equal("Edit place " & p1.ToString() & " ...", form.Text)
            Assert.Same(p1, Child(Of PropertyGrid)(form, "pg").SelectedObject)

            form.SelectedObject = doc
            ' A whole net can be shown too; only the round trip through SelectedObject is checked.
            Assert.Same(doc, form.SelectedObject)
        End Using
    End Sub
End Class
