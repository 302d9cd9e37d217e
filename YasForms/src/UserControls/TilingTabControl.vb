' Arranges tab pages in tiled panes that can be split and merged again. Each leaf pane is a
' TilingTabControl holding one docked TabControl. Split moves the pages before the selected one
' into a new pane and docks it beside the rest with a Splitter, so panes nest as a tree. The
' selected page is stored at the root pane and kept current by handlers that each pane hooks onto
' its TabControls and pages. Add, MoveByOne, Delete and SelectedIndex act on the pane holding that
' page, and MoveByOne and Delete collapse a pane whose TabControl became empty.
Imports System.ComponentModel
Imports System.Windows.Forms

Namespace UserControls
    ''' <summary>
    ''' Works only for TabControls, not for TabPages within one TabControl
    ''' </summary>
    ''' <remarks></remarks>
    Partial Public Class TilingTabControl
        Inherits System.Windows.Forms.UserControl

        ''' <summary>
        ''' Used only through selectedTab, and only on the root pane; nested panes pass the
        ''' selection up to their parent pane.
        ''' </summary>
        Private _lastTabPageSelected As TabPage = Nothing

        Public Sub New()
            MyBase.New()

            'Dieser Aufruf ist für den Windows Form-Designer erforderlich.
            InitializeComponent()

            addInitiaTabControl()

            'Initialisierungen nach dem InitializeComponent()-Aufruf hinzufügen

        End Sub

        ''' <summary>
        ''' Add uses this tab page for plain controls; it keeps its caption and the wrapped
        ''' control's Text equal in both directions. Each handler writes only when the texts differ,
        ''' so a change on one side is copied once and is not echoed back.
        ''' </summary>
        Private Class TabPageWIthTextOf
            Inherits TabPage
            Private _ctrl As Windows.Forms.Control
            Public Sub New(ByVal ctrl As Windows.Forms.Control)
                _ctrl = ctrl
                Me.Text = ctrl.Text
                AddHandler Me.TextChanged, AddressOf setControlText
                AddHandler ctrl.TextChanged, AddressOf setTabPageText
            End Sub

            Private Sub setTabPageText(ByVal sender As Object, ByVal e As EventArgs)
                ' This handler is only attached to the wrapped control's TextChanged, so the
                ' sender is that control.
                Dim c As Windows.Forms.Control = sender
                If c.Text <> Me.Text Then
                    Me.Text = c.Text
                End If
            End Sub

            Private Sub setControlText(ByVal sender As Object, ByVal e As EventArgs)
                Dim c As Windows.Forms.Control = _ctrl
                If c.Text <> Me.Text Then
                    c.Text = Me.Text
                End If
            End Sub
        End Class


        ''' <summary>
        ''' Add a tabcontrol in order to be able to add tab pages
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub addInitiaTabControl()
            ' activeTabControl reads a leaf pane's TabControl as Controls(0), so a pane needs this
            ' child before Add can place pages in it.
            Dim tc As New TabControl
            Me.Controls.Add(tc)
            tc.Dock = DockStyle.Fill
        End Sub

        ''' <summary>
        ''' Create a container that will hold this tabcontrol and allow for "tiling"
        ''' </summary>
        ''' <param name="tc"></param>
        ''' <remarks></remarks>
        Private Sub New(ByVal tc As TabControl)
            MyBase.New()

            'Dieser Aufruf ist für den Windows Form-Designer erforderlich.
            InitializeComponent()

            ' Removing the TabControl from its old pane fires that pane's ControlRemoved, which
            ' unhooks its handlers; adding it here fires this pane's ControlAdded, which hooks
            ' them for this pane.
            Dim oldparent As Control = tc.Parent
            If oldparent IsNot Nothing Then
                oldparent.Controls.Remove(tc)
            End If
            Me.Controls.Add(tc)
            tc.Dock = DockStyle.Fill

            'Initialisierungen nach dem InitializeComponent()-Aufruf hinzufügen

        End Sub


        ''' <summary>
        ''' Get/set the selected tabpage
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private Property selectedTab() As TabPage
            Get
                ' Walks up through the parent panes, so every pane in a tree reports the selection
                ' stored at the outermost one. A pane whose parent is not a TilingTabControl
                ' counts as the root.
                If Me.Parent Is Nothing OrElse Not TypeOf Me.Parent Is TilingTabControl Then
                    Return _lastTabPageSelected
                Else
                    Return CType(Me.Parent, TilingTabControl).selectedTab
                End If
            End Get
            Set(ByVal value As TabPage)
                ' Also makes the page the shown tab of its own TabControl; a page without a parent
                ' is only recorded.
                If value IsNot Nothing AndAlso value.Parent IsNot Nothing Then
                    CType(value.Parent, TabControl).SelectedTab = value
                End If
                If Me.Parent Is Nothing OrElse Not TypeOf Me.Parent Is TilingTabControl Then
                    _lastTabPageSelected = value
                Else
                    CType(Me.Parent, TilingTabControl).selectedTab = value
                End If
            End Set
        End Property

        Private ReadOnly Property activeTabControl() As TabControl
            Get
                ' Uses the pane holding the selected page (page, then its TabControl, then the
                ' pane). With no selection it uses the first leaf reached by descending in
                ' collection order.
                Dim tp As TabPage = selectedTab
                Dim ttc As TilingTabControl
                If tp Is Nothing Then
                    ttc = getNextTTCLeafIn(Me, True)
                Else
                    ttc = tp.Parent.Parent
                End If
                ' This expects a leaf pane, whose first child is its TabControl.
                Return CType(ttc.Controls(0), TabControl)
            End Get
        End Property

        ''' <summary>
        ''' At each level it descends into the first (forward) or last nested pane in the Controls
        ''' collection. It returns the pane that has no nested pane, or ttc itself when it has none.
        ''' </summary>
        Private Shared Function getNextTTCLeafIn(ByVal ttc As TilingTabControl, ByVal forward As Boolean) As TilingTabControl
            Dim _controls As Control.ControlCollection = ttc.Controls
            If forward Then
                For Each c As Control In _controls
                    If TypeOf c Is TilingTabControl Then
                        Return getNextTTCLeafIn(c, forward)
                    End If
                Next
            Else
                For i As Integer = _controls.Count - 1 To 0 Step -1
                    Dim c As Control = _controls(i)
                    If TypeOf c Is TilingTabControl Then
                        Return getNextTTCLeafIn(c, forward)
                    End If
                Next
            End If
            Return ttc
        End Function

        ''' <summary>
        ''' Finds the nearest sibling pane after (forward) or before ttc in the parent's collection,
        ''' skipping splitters, and returns that pane's leaf. With searchUp it retries from the
        ''' parent pane, and it returns Nothing at the top of the tree. For example, with the parent
        ''' holding [newPane, splitter, old], going backward from old skips the splitter and returns
        ''' newPane's last leaf.
        ''' </summary>
        Private Shared Function getNextTTCLeafPast(ByVal ttc As TilingTabControl, ByVal forward As Boolean, ByVal searchUp As Boolean) As TilingTabControl
            If ttc.Parent Is Nothing Then
                Return Nothing
            End If
            Dim _controls As Control.ControlCollection = ttc.Parent.Controls
            If forward Then
                For i As Integer = _controls.IndexOf(ttc) + 1 To (ttc.Parent.Controls.Count - 1)
                    Dim c As Control = _controls(i)
                    If TypeOf c Is TilingTabControl Then
                        Return getNextTTCLeafIn(c, forward)
                    End If
                Next
            Else
                For i As Integer = _controls.IndexOf(ttc) - 1 To 0 Step -1
                    Dim c As Control = _controls(i)
                    If TypeOf c Is TilingTabControl Then
                        Return getNextTTCLeafIn(c, forward)
                    End If
                Next
            End If
            If searchUp AndAlso TypeOf ttc.Parent Is TilingTabControl Then
                Return getNextTTCLeafPast(ttc.Parent, forward, searchUp)
            End If
            Return Nothing
        End Function


        ''' <summary>
        ''' Collapses this pane when it holds only an empty TabControl. The parent pane takes over
        ''' the children of the sibling pane beside it, and this pane, the splitter and that sibling
        ''' are disposed. For example, a parent holding [A, splitter, B] with B empty ends up
        ''' holding A's children directly.
        ''' </summary>
        Private Sub deleteIfEmptyChild()
            Dim p As Control
            p = Me.Parent
            If p Is Nothing Then
                Return
            End If
            If Not TypeOf p Is TilingTabControl Then
                Return
            End If
            ' More than one child means this pane is split, so it is not an empty leaf.
            If Controls.Count > 1 Then
                Return
            End If
            For Each ctrl As Control In Controls
                If Not TypeOf ctrl Is TabControl Then
                    Return
                End If
                If CType(ctrl, TabControl).TabPages.Count > 0 Then
                    Return
                End If
            Next
            ' This is the sibling pane under the same parent; its contents will replace the
            ' parent's.
            Dim grandparent As TilingTabControl = Nothing
            Dim pcontrols As Control.ControlCollection = p.Controls
            For Each c As Control In pcontrols
                If c IsNot Me AndAlso TypeOf c Is TilingTabControl Then
                    grandparent = c
                    Exit For
                End If
            Next

            If grandparent Is Nothing Then
                Exit Sub
            End If

            ' Takes a snapshot of the parent's children so they can still be disposed after Clear
            ' has emptied the collection.
            Dim tab_controls(pcontrols.Count - 1) As Control
            pcontrols.CopyTo(tab_controls, 0)
            pcontrols.Clear()
            ' Takes a snapshot because each Add below moves a control out of the sibling's
            ' collection while it is being read. Adding in the same order keeps the sibling's
            ' docking layout.
            Dim new_controls(grandparent.Controls.Count - 1) As Control
            grandparent.Controls.CopyTo(new_controls, 0)
            For Each c As Control In new_controls
                pcontrols.Add(c)
            Next
            ' The sibling is empty by now, so this disposes only this pane, the splitter and the
            ' emptied sibling.
            For Each c As Control In tab_controls
                c.Dispose()
            Next
        End Sub

        ''' <summary>
        ''' Split the current page
        ''' </summary>
        ''' <param name="horizontally"></param>
        ''' <remarks></remarks>
        Public Sub Split(ByVal horizontally As Boolean)
            Dim _selectedTab As TabPage = selectedTab
            If _selectedTab Is Nothing Then
                Exit Sub
            End If

            Dim tp As TabControl
            Dim ttc As TilingTabControl
            ' If the page's parent is not a TabControl inside a pane, the conversion throws and
            ' Split returns without changes.
            Try
                tp = _selectedTab.Parent
                ttc = tp.Parent
            Catch ex As Exception
                Return
            End Try

            If ttc Is Nothing Then
                Return
            End If
            ' Index 0 means no pages precede the selection, so the new pane would get no pages.
            If tp.TabPages.IndexOf(_selectedTab) = 0 Then
                Exit Sub 'nichts zu splitten, da ist nur ein TabPage
            End If

            Dim newDock As DockStyle
            If horizontally Then
                newDock = DockStyle.Top
            Else
                newDock = DockStyle.Left
            End If


            Dim newTC As New TabControl
            Dim i As Integer
            ' Always takes index 0 because each move shifts the remaining pages down. For example,
            ' pages [A, B, C, D] with C selected move A and then B into newTC, leaving [C, D] in
            ' tp.
            For i = 0 To tp.TabPages.IndexOf(_selectedTab) - 1
                newTC.TabPages.Add(tp.TabPages(0))
            Next
            ' The earlier pages get their own pane, docked left or top, while tp is rehoused in a
            ' new pane that fills the rest.
            Dim old As New TilingTabControl(newTC)
            old.Dock = newDock

            Dim splitter As New Splitter
            splitter.Dock = newDock

            Dim newPane As New TilingTabControl(tp)
            newPane.Dock = DockStyle.Fill
            ' Added in this order so that the filling pane is laid out last and takes only the
            ' space the docked pane and splitter leave; ttc now holds these three controls instead
            ' of tp.
            ttc.Controls.Add(newPane)
            ttc.Controls.Add(splitter)
            ttc.Controls.Add(old)

            ' Set again after the moves, so the page is the shown tab of its TabControl and is
            ' recorded at the root.
            selectedTab = _selectedTab

            ' The docked pane starts at half the size, using integer division; a width of 601
            ' gives 300.
            If newDock = DockStyle.Left Then
                old.Width = ttc.Width \ 2
            Else
                old.Height = ttc.Height \ 2
            End If
        End Sub

        Public Sub MoveByOne(ByVal forward As Boolean)
            Dim _selectedTab As TabPage = selectedTab
            If _selectedTab Is Nothing Then
                Return
            End If

            Dim parentPane As TilingTabControl
            Try
                parentPane = _selectedTab.Parent.Parent
            Catch ex As Exception
                Return
            End Try

            If parentPane Is Nothing Then
                Return
            End If

            ' A forward move searches backward in collection order, because Split adds the pane of
            ' earlier pages after the filling pane.
            Dim nextPane As TilingTabControl = getNextTTCLeafPast(parentPane, Not forward, True)
            If nextPane Is Nothing Then
                Return
            End If
            For Each c As Control In nextPane.Controls
                If TypeOf c Is TabControl Then
                    Dim tc As TabControl = CType(c, TabControl)
                    ' Moving forward puts the page first in the target, with the existing pages
                    ' taken out and re-added after it. Moving backward appends it at the end.
                    If forward Then
                        Dim arr(tc.TabPages.Count - 1) As TabPage
                        For i As Integer = 0 To (tc.TabPages.Count - 1)
                            arr(i) = tc.TabPages(i)
                        Next
                        tc.TabPages.Clear()
                        tc.TabPages.Add(_selectedTab)
                        tc.TabPages.AddRange(arr)
                    Else
                        tc.TabPages.Add(_selectedTab)
                    End If
                End If
            Next

            ' The source pane may now be empty, and in that case it is collapsed into its parent.
            parentPane.deleteIfEmptyChild()
            ' Restored last because the Clear and Add calls above fire ControlRemoved and
            ' ControlAdded, which clear the selection or set it to each re-added page in turn.
            selectedTab = _selectedTab
        End Sub

        Public Overridable Overloads Sub Add(ByVal ctrl As Control)
            If activeTabControl Is Nothing Then
                Exit Sub
            End If
            Dim newPage As TabPage

            ' A TabPage is added as it is; any other control is docked inside a new page whose
            ' caption follows the control's Text.
            If TypeOf ctrl Is TabPage Then
                newPage = ctrl
            Else
                newPage = New TabPageWIthTextOf(ctrl)
                newPage.Controls.Add(ctrl)
                ctrl.Dock = DockStyle.Fill
            End If

            activeTabControl.TabPages.Add(newPage)
        End Sub

        Private Sub bindText(ByVal c1 As Control, ByVal c2 As Control)

        End Sub

        Public Sub Delete()
            Dim _selectedTab As TabPage = selectedTab
            If _selectedTab Is Nothing Then
                Return
            End If
            Dim parentTC As Control = _selectedTab.Parent
            If parentTC Is Nothing Then
                Return
            End If
            ' Removing the page fires the TabControl's ControlRemoved, which clears the stored
            ' selection if this page was selected.
            parentTC.Controls.Remove(_selectedTab)
            _selectedTab.Dispose()
            ' The pane that held the page is collapsed if its TabControl is now empty.
            Dim oldPane As Control = parentTC.Parent
            If TypeOf oldPane Is TilingTabControl Then
                CType(oldPane, TilingTabControl).deleteIfEmptyChild()
            End If
        End Sub

        ''' <summary>
        ''' This is the index within the active pane's TabControl only, not across panes.
        ''' </summary>
        Public Property SelectedIndex() As Integer
            Get
                Return activeTabControl.SelectedIndex
            End Get
            Set(ByVal value As Integer)
                activeTabControl.SelectedIndex = value
            End Set
        End Property

        ''' <summary>
        ''' Each TabControl placed in a pane gets handlers on itself and on each page it already
        ''' holds, so the selection follows clicks and tab changes.
        ''' </summary>
        Private Sub TilingTabControl_ControlAdded(ByVal sender As Object, ByVal e As System.Windows.Forms.ControlEventArgs) Handles Me.ControlAdded
            If TypeOf e.Control Is TabControl Then
                AddHandler DirectCast(e.Control, TabControl).ControlRemoved, AddressOf TabControl_ControlRemoved
                AddHandler DirectCast(e.Control, TabControl).ControlAdded, AddressOf TabControl_ControlAdded
                For Each page As TabPage In DirectCast(e.Control, TabControl).TabPages
                    hookPage(DirectCast(e.Control, TabControl), page)
                Next
            End If
        End Sub

        ''' <summary>
        ''' Removes those handlers when a TabControl leaves this pane, for example when Split or
        ''' deleteIfEmptyChild moves it to another pane.
        ''' </summary>
        Private Sub TilingTabControl_ControlRemoved(ByVal sender As Object, ByVal e As System.Windows.Forms.ControlEventArgs) Handles Me.ControlRemoved
            If TypeOf e.Control Is TabControl Then
                Dim tc As TabControl = DirectCast(e.Control, TabControl)
                RemoveHandler tc.ControlRemoved, AddressOf TabControl_ControlRemoved
                RemoveHandler tc.ControlAdded, AddressOf TabControl_ControlAdded
                RemoveHandler tc.Click, AddressOf TabControl_GotFocus
                RemoveHandler tc.SelectedIndexChanged, AddressOf TabControl_GotFocus
                For Each page As TabPage In tc.TabPages
                    RemoveHandler page.VisibleChanged, AddressOf TabPage_Selected
                    RemoveHandler page.Click, AddressOf TabPage_Selected
                Next
            End If
        End Sub

        ''' <summary>
        ''' Each handler is removed before it is added, so hooking the same TabControl once per page
        ''' still leaves one subscription each.
        ''' </summary>
        Private Sub hookPage(ByVal tc As TabControl, ByVal page As Control)
            RemoveHandler page.VisibleChanged, AddressOf TabPage_Selected
            RemoveHandler page.Click, AddressOf TabPage_Selected
            RemoveHandler tc.Click, AddressOf TabControl_GotFocus
            RemoveHandler tc.SelectedIndexChanged, AddressOf TabControl_GotFocus
            AddHandler page.VisibleChanged, AddressOf TabPage_Selected
            AddHandler page.Click, AddressOf TabPage_Selected
            AddHandler tc.Click, AddressOf TabControl_GotFocus
            AddHandler tc.SelectedIndexChanged, AddressOf TabControl_GotFocus
        End Sub

        Private Sub TabControl_ControlRemoved(ByVal sender As Object, ByVal e As System.Windows.Forms.ControlEventArgs)
            If selectedTab Is e.Control Then
                selectedTab = Nothing
            End If
            RemoveHandler e.Control.VisibleChanged, AddressOf TabPage_Selected
            RemoveHandler e.Control.Click, AddressOf TabPage_Selected
        End Sub

        Private Sub TabControl_ControlAdded(ByVal sender As Object, ByVal e As System.Windows.Forms.ControlEventArgs)

            If Not TypeOf sender Is TabControl Then
                Exit Sub
            End If

            ' A page added to a hooked TabControl, for example by Add or MoveByOne, becomes the
            ' selection.
            selectedTab = CType(e.Control, TabPage)

            hookPage(CType(sender, TabControl), e.Control)
        End Sub

        Private Sub TabPage_Selected(ByVal sender As Object, ByVal e As System.EventArgs)
            If Not TypeOf sender Is TabPage Then
                Exit Sub
            End If
            Dim t As TabPage = CType(sender, TabPage)
            ' Skips pages that are disposing and takes only a visible page, the shown tab, so
            ' pages hidden by a tab change do not overwrite the selection.
            If Not t.Disposing AndAlso Not t.IsDisposed Then
                If t.Visible Then
                    selectedTab = t
                End If
            End If
        End Sub

        ''' <summary>
        ''' Attached to both Click and SelectedIndexChanged; it records the TabControl's current
        ''' page when there is one.
        ''' </summary>
        Private Sub TabControl_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs)
            If Not TypeOf sender Is TabControl Then
                Exit Sub
            End If
            Dim parent As TabControl = sender
            If parent.SelectedTab Is Nothing Then
                Return
            End If
            TabPage_Selected(parent.SelectedTab, e)
        End Sub

    End Class
End Namespace
