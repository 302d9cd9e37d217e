' Implements the drawing canvas for a Petri-net editor and simulator. It converts between
' scrolled, zoomed screen pixels and net coordinates, paints the grid and the net, and turns
' mouse, keyboard and drag-and-drop gestures into edits. In edit mode a press selects, connects,
' or starts a node drag or a rubber band, and the move and release handlers finish those gestures;
' the dragging observable snaps the selection to the grid when a drag ends. In game mode clicks
' fire transitions through the shared game state. An xor with several candidate places keeps its
' pending choice in three fields until a place click resolves it. Hit testing reuses the painter
' built by the most recent paint, and selection, undo and game state all live on the parent form
' found at load.
Imports PNML
Imports PNML.Collections
Imports PNMLUtilities
Imports PNMLImaging
Imports Velvonix.Globals
Imports System.Drawing.Drawing2D

Namespace Velvonix
Partial Friend NotInheritable Class DesignSurface
    Inherits UserControl

    ''' <summary>
    ''' Tracks whether a mouse button is held, set by the press handler and cleared by the release
    ''' handler.
    ''' </summary>
    Dim mouseIsDown As Boolean

    ''' <summary>
    ''' True while a rubber-band selection is being drawn; the paint routine shades the band and the
    ''' release handler adds what it covers to the selection.
    ''' </summary>
    Dim selectionDragging As New BooleanObservable(False)
    ''' <summary>
    ''' True while selected nodes are being moved; an observer registered at initialisation snaps
    ''' the selection when the flag turns false after a real move.
    ''' </summary>
    Dim dragging As New BooleanObservable(False)
    ''' <summary>
    ''' Becomes true on the first mouse move of a drag or support-point move, which is also where
    ''' the single undo step for that gesture is recorded; a release without it counts as a click.
    ''' </summary>
    Dim draggingMoveNoticed As Boolean
    ''' <summary>
    ''' Net-coordinate position of the previous mouse event during a drag, so each move offsets the
    ''' selection only by the distance since the last one.
    ''' </summary>
    Dim draggingStartPoint As Point
    ''' <summary>
    ''' Extent of the drawable surface, passed through ConvertToPixels so its values are treated as
    ''' hundredths of an inch; drawGrid derives AutoScrollMinSize from it.
    ''' </summary>
    Dim surfaceBounds As Rectangle
    ''' <summary>
    ''' Screen resolution in dots per inch, refreshed from the Graphics object at the start of each
    ''' paint and used by the pixel conversion helpers.
    ''' </summary>
    Dim _HorizRes, _VertRes As Integer
    Dim showGrid As Boolean
    Dim gridColor As Color
    Dim gridLineWidth As Integer
    ''' <summary>
    ''' Scale factor between net coordinates and canvas pixels, written through the zoom property so
    ''' it stays within the min and max bounds.
    ''' </summary>
    Dim _zoom As Single
    Dim _minZoom, _maxZoom As Single
    ''' <summary>
    ''' Rubber-band corners in net coordinates; the start is fixed at the press and the present
    ''' point follows the mouse in any direction.
    ''' </summary>
    Dim _selectionStartPoint As Point
    Dim _selectionPresentPoint As Point
    Private _mainForm As MainForm
    ''' <summary>
    ''' Transition whose firing is waiting for the user to pick a place, or Nothing when no choice
    ''' is pending; NotDisambiguatingAXor clears it together with the candidate set and the saved
    ''' actor.
    ''' </summary>
    Private _xorBeingDisambiguated As PNMLTransition
    ''' <summary>
    ''' Places the user may click to settle the pending choice: the sufficiently marked preset while
    ''' consuming, or the postset while producing.
    ''' </summary>
    Private _placesToDisambiguateAmongst As IPNMLRefOrPlacesRO
    ''' <summary>
    ''' Actor picked when the pending xor was first clicked.
    ''' </summary>
    Private _xorActorToUse As IPNMLActor
    ''' <summary>
    ''' Index of the arc support point being dragged, or 0 when none; the press handler sets it only
    ''' for indices above 0, and the release handler resets it.
    ''' </summary>
    Private _supportPointSelected As Integer
    ''' <summary>
    ''' Canvas pixel position of the last right-click, converted back to net coordinates when a
    ''' support point is inserted or looked up.
    ''' </summary>
    Private _arcMenuPopupPoint As Point

    ''' <summary>
    ''' Painter rebuilt on every Petri-net paint. Besides drawing, its hit-test methods report which
    ''' element, segment or support point lies under a net-coordinate point, so those answers
    ''' reflect the net as it was last painted.
    ''' </summary>
    Private _petriNetPainter As visitEPNMLAndDrawPetrinet
    Private _umlActivityDiagramPainter As visitEPNMLAndDrawUMLActivityDiagram

    ''' <summary>
    ''' These control styles make the control paint itself in one double-buffered pass and repaint
    ''' on resize. Each initialisation also resets the shared grid size setting to 33 and hooks grid
    ''' snapping to the end of every drag.
    ''' </summary>
    Private Sub myInitialize()
        Me.SetStyle(ControlStyles.AllPaintingInWmPaint, True)
        Me.SetStyle(ControlStyles.DoubleBuffer, True)
        Me.SetStyle(ControlStyles.UserPaint, True)
        Me.SetStyle(ControlStyles.ResizeRedraw, True)
        GeneralSettings.gridSize.Value = 33
        dragging.AddObserver(AddressOf snapSelectionToGridWhenDraggingStopsIfRequired)
    End Sub

    ''' <summary>
    ''' Returns i when bool is true and e otherwise; unlike the If operator, both arguments are
    ''' evaluated before the call.
    ''' </summary>
    Private Shared ReadOnly Property iif(ByVal bool As Boolean, ByVal i As Integer, ByVal e As Integer) As Integer
        Get
            If bool Then
                Return i
            End If
            Return e
        End Get
    End Property

    ''' <summary>
    ''' Uses the grid size as the general step and passes 0 in place of the step for each element
    ''' category whose snapping setting is off. With a grid of 33 and only border snapping off, the
    ''' call is SnapToGrid(33, 33, 0, 33).
    ''' </summary>
    Private Sub snapToGrid(ByVal sel As IPNMLSelection)
        Dim g As Integer = GeneralSettings.gridSize.Value
        sel.SnapToGrid(g, iif(GeneralSettings.nodeCentersSnapToGrid.Value, g, 0), iif(GeneralSettings.nodeBordersSnapToGrid.Value, g, 0), iif(GeneralSettings.arcSupportPointsSnapToGrid.Value, g, 0))
    End Sub

    Private Sub snapSelectionToGrid()
        snapToGrid(SelectedObjects)
    End Sub

    ''' <summary>
    ''' Observer for the dragging flag. It does nothing while the flag is true; once the flag is
    ''' false, it snaps only if the drag actually moved something, so a plain click on a node leaves
    ''' the node where it was. The release handler relies on this by clearing the flag before it
    ''' resets draggingMoveNoticed.
    ''' </summary>
    Private Sub snapSelectionToGridWhenDraggingStopsIfRequired()
        If dragging.Value Then
        Else
            If Not draggingMoveNoticed Then
            Else
                snapSelectionToGrid()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Claiming every key as an input key makes arrow, Tab and similar keys reach the KeyDown
    ''' handler instead of being taken by the form for focus navigation.
    ''' </summary>
    Protected Overrides Function IsInputKey(ByVal keyData As Keys) As Boolean
        Return True
    End Function

    ''' <summary>
    ''' Normalises the two corners so the rectangle has a non-negative size whichever way the mouse
    ''' was dragged. Start (50,40) and present (20,70) give X 20, Y 40, width 30 and height 30.
    ''' </summary>
    Private ReadOnly Property selectionRectangle() As Rectangle
        Get
            Dim i As New Point(Math.Min(_selectionStartPoint.X, _selectionPresentPoint.X), Math.Min(_selectionStartPoint.Y, _selectionPresentPoint.Y))
            Dim a As New Point(Math.Max(_selectionStartPoint.X, _selectionPresentPoint.X), Math.Max(_selectionStartPoint.Y, _selectionPresentPoint.Y))
            Return New Rectangle(i.X, i.Y, a.X - i.X, a.Y - i.Y)
        End Get
    End Property

    Friend ReadOnly Property mainForm() As MainForm
        Get
            Return _mainForm
        End Get
    End Property

    ''' <summary>
    ''' Clears all three fields of a pending xor choice together; it is called after a firing
    ''' finishes, fails, or needs no further choice.
    ''' </summary>
    Friend Sub NotDisambiguatingAXor()
        _xorBeingDisambiguated = Nothing
        'Yellow boxes should not appear
        _placesToDisambiguateAmongst = New PNMLRefOrPlaces 'No place is selected in disambiguation, so all receive yellow boxes
        _xorActorToUse = Nothing
    End Sub

    Friend ReadOnly Property SelectedObjects() As IPNMLSelection
        Get
            Return mainForm.EditState.Selection
        End Get
    End Property

    ''' <summary>
    ''' Returns the first element the selection enumerates, or Nothing when the selection is empty;
    ''' callers check IsSingleton first when they need exactly one element.
    ''' </summary>
    Friend ReadOnly Property SelectedObject() As PNMLNetElement
        Get
            For Each it In SelectedObjects
                Return it
            Next
            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' Checks for pages before clearing, because afterwards the selection can no longer tell
    ''' whether the tree view needs refreshing.
    ''' </summary>
    Friend Sub ClearSelectedObjects()
        If SelectedObjects.IsEmpty Then Return
        Dim v As Boolean = False
        For Each it In SelectedObjects
            If TypeOf it Is PNMLPage Then
                v = True 'Pages will disappear from the treeview, because arcs to and from them will disappear with the recent update to the tree view because of the user's gesture
                Exit For
            End If
        Next
        mainForm.EditState.Selection.Clear()
        If v Then
            mainForm.UpdateTreeview()
        End If
        Invalidate()
    End Sub

    ''' <summary>
    ''' The undo step is recorded before any element is deleted. Each selected element deletes
    ''' itself, and then the selection is cleared.
    ''' </summary>
    Friend Sub DeleteSelectedObjects()
        If SelectedObjects.IsEmpty Then Return

        mainForm.ToUndo()

        For Each it In SelectedObjects
            it.Delete()
        Next
        ClearSelectedObjects()
    End Sub

    ''' <summary>
    ''' Collects pages into a separate list first, so the conversion loop can remove and add
    ''' selection entries without changing the collection it enumerates. Each page is swapped in the
    ''' selection for the transition it became.
    ''' </summary>
    Friend Sub ConvertSelectedPagesToTransitions()
        Dim pgs As New PNMLPages
        For Each it In SelectedObjects
            If TypeOf it Is PNMLPage Then pgs.Add(it)
        Next
        If pgs.IsEmpty Then Return

        mainForm.ToUndo()

        For Each pg In pgs
            SelectedObjects.Remove(pg)
            SelectedObjects.Add(pg.ConvertedToTransition())
        Next
        mainForm.RefreshView()
    End Sub

    ''' <summary>
    ''' Works like the page conversion, but only transitions that report CanBeConvertedToPage are
    ''' converted, and the new page's content is snapped to the grid. The undo step is recorded as
    ''' soon as any transition is selected, even if none of them converts.
    ''' </summary>
    Friend Sub ConvertSelectedTransitionsToPages()
        Dim pgs As New PNMLTransitions
        For Each it In SelectedObjects
            If TypeOf it Is PNMLTransition Then pgs.Add(it)
        Next
        If pgs.IsEmpty Then Return

        mainForm.ToUndo()

        For Each pg In pgs
            If pg.CanBeConvertedToPage Then
                SelectedObjects.Remove(pg)
                Dim ref As PNMLPage = pg.ConvertedToPage()
                snapToGrid(ref.net.ContentAsSelection)
                SelectedObjects.Add(ref)
            End If
        Next
        mainForm.RefreshView()
    End Sub

    ''' <summary>
    ''' Acts only when exactly one arc is selected. The right-click position is converted back to
    ''' net coordinates, and the painter finds the visible segment under it; -1 means no segment,
    ''' and then nothing is inserted. For segment 2 the new point goes in at index 3, right after
    ''' it, and is then snapped.
    ''' </summary>
    Friend Sub TryToAddSupportPoint()
        If Not SelectedObjects.IsSingleton Then Return
        If Not TypeOf SelectedObject Is PNMLArc Then Return

        Dim arc As PNMLArc = DirectCast(SelectedObject, PNMLArc)
        Dim pt As Point = canvasToPnml(_arcMenuPopupPoint)
        Dim b As Integer = _petriNetPainter.VisibleSegment(arc, pt)
        If b > -1 Then
            arc.SupportPoints.Insert(b + 1, pt)
            snapSelectionToGrid()
        End If
    End Sub

    ''' <summary>
    ''' Looks up the given arc's support point under the last right-click position, using the
    ''' painter's hit test.
    ''' </summary>
    Default Friend ReadOnly Property SupportPointSelected(ByVal arc As PNMLArc) As Integer
        Get
            Dim v As Point = canvasToPnml(_arcMenuPopupPoint)
            Return _petriNetPainter.VisibleSupportPoint(arc, v)
        End Get
    End Property

    ' User Interface Helper Functions and Properties

    Private Property zoom() As Single
        Get
            Return _zoom
        End Get
        Set(ByVal value As Single)
            ' Clamps into the range from _minZoom to _maxZoom; with bounds of 0.5 and 4, a request
            ' for 10 stores 4 and a request for 0.1 stores 0.5.
            _zoom = Math.Min(Math.Max(value, _minZoom), _maxZoom)
        End Set
    End Property

    ''' <summary>
    ''' Turns inches into pixels by multiplying by the resolution from the last paint; at 96 DPI,
    ''' 2.5 inches give 240 pixels.
    ''' </summary>
    Private Function ConvertToHPixels(ByVal value As Double) As Double
        Return value * _HorizRes
    End Function

    Private Function ConvertToVPixels(ByVal value As Double) As Double
        Return value * _VertRes
    End Function

    ''' <summary>
    ''' Treats rectangle values as hundredths of an inch: at 96 DPI a width of 1000 becomes 10
    ''' inches and then 960 pixels. The Double results are converted to Integer by the Rectangle
    ''' constructor.
    ''' </summary>
    Protected Function ConvertToPixels(ByVal rect As Rectangle) As Rectangle
        Return New Rectangle(ConvertToHPixels(rect.X / 100), _
                             ConvertToVPixels(rect.Y / 100), _
                             ConvertToHPixels(rect.Width / 100), _
                             ConvertToVPixels(rect.Height / 100))
    End Function

    ''' <summary>
    ''' Undoes scrolling and zoom. AutoScrollPosition is zero or negative when scrolled, so
    ''' subtracting it adds the scrolled distance: a click at (100,50) with scroll (-200,0) and zoom
    ''' 2 maps to (150,25). The division yields Double, which is rounded to Integer when the Point
    ''' is built.
    ''' </summary>
    Private Function canvasToPnml(ByVal pt As Point) As Point
        Return New Point((pt.X - Me.AutoScrollPosition.X) / zoom, (pt.Y - Me.AutoScrollPosition.Y) / zoom)
    End Function

    ''' <summary>
    ''' Inverse of canvasToPnml: it scales first and then shifts by the scroll offset, so (150,25)
    ''' at zoom 2 with scroll (-200,0) returns (100,50).
    ''' </summary>
    Private Function pnmlToCanvas(ByVal pt As Point) As Point
        Return New Point(CInt(pt.X * zoom) + Me.AutoScrollPosition.X, CInt(pt.Y * zoom) + Me.AutoScrollPosition.Y)
    End Function

    ''' <summary>
    ''' Sizes are only scaled, because scrolling moves positions, not extents.
    ''' </summary>
    Private Function canvasToPnml(ByVal sz As Size) As Size
        Return New Size(sz.Width / zoom, sz.Height / zoom)
    End Function

    Private Function pnmlToCanvas(ByVal sz As Size) As Size
        Return New Size(sz.Width * zoom, sz.Height * zoom)
    End Function

    Private Function canvasToPnml(ByVal rect As Rectangle) As Rectangle
        Return New Rectangle(canvasToPnml(rect.Location), canvasToPnml(rect.Size))
    End Function

    Private Function pnmlToCanvas(ByVal rect As Rectangle) As Rectangle
        Return New Rectangle(pnmlToCanvas(rect.Location), pnmlToCanvas(rect.Size))
    End Function

    ''' <summary>
    ''' Fills and rules the surface in canvas pixels before the zoom transform is applied, so it
    ''' scales the spacing itself: a grid of 33 at zoom 1.5 gives 49.5, which is stored as 50. It
    ''' also keeps AutoScrollMinSize equal to the zoomed surface, assigning it only when it changes.
    ''' That size sets the scroll range and the limits used by keptOnScreen and by arrow-key
    ''' nudging.
    ''' </summary>
    Private Sub drawGrid(ByVal g As Graphics)
        Dim incrX As Integer = GeneralSettings.gridSize.Value * zoom
        Dim incrY As Integer = GeneralSettings.gridSize.Value * zoom
        Const startX As Integer = 0
        Const startY As Integer = 0

        Dim bndsAtZoom As Rectangle = pnmlToCanvas(ConvertToPixels(surfaceBounds))

        If Not ((AutoScrollMinSize.Height = bndsAtZoom.Height AndAlso AutoScrollMinSize.Width = bndsAtZoom.Width)) Then AutoScrollMinSize = New Size(bndsAtZoom.Width, bndsAtZoom.Height)

        Using bg As New SolidBrush(BackColor)
            g.FillRectangle(bg, bndsAtZoom)
        End Using
        Dim p As New Pen(gridColor, gridLineWidth)
        Dim gridThickness As Integer = 1
        ' With gridAround set, the first line sits half a step from the edge instead of a full
        ' step; at a step of 50 that is 25 rather than 50.
        If GeneralSettings.gridAround.Value Then gridThickness = 2

        ' Skipped when zoom makes the step round to 0, because a For loop with Step 0 never
        ' advances.
        If (incrY > 0) Then
            For i As Integer = Math.Ceiling(incrY / gridThickness) To bndsAtZoom.Height Step incrY
                g.DrawLine(p, startX, i, bndsAtZoom.Width, i)
            Next i
        End If

        If (incrX > 0) Then
            For i As Integer = Math.Ceiling(incrX / gridThickness) To bndsAtZoom.Width Step incrX
                g.DrawLine(p, i, startY, i, bndsAtZoom.Height)
            Next i
        End If
        p.Dispose()
    End Sub

    ''' <summary>
    ''' Paints nothing while hidden. The resolution is read before drawGrid, which needs it. The
    ''' scroll translation is applied first so the grid and the net both move with scrolling, and
    ''' the zoom scale comes after the grid so the net is drawn in net coordinates. Without a parent
    ''' form the method returns after the grid.
    ''' </summary>
    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        If Not Me.Visible Then Return
        Try
            Dim g As Graphics = e.Graphics
            g.PageUnit = GraphicsUnit.Pixel

            g.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias

            _HorizRes = g.DpiX
            _VertRes = g.DpiY
            g.TranslateTransform(Me.AutoScrollPosition.X, Me.AutoScrollPosition.Y)
            If GeneralSettings.drawGrid.Value Then drawGrid(g)
            g.ScaleTransform(zoom, zoom)

            If mainForm Is Nothing Then Return

            Select Case mainForm.diagramType

                ' Petri nets are drawn by DrawObjects, which also rebuilds the hit-test painter;
                ' the rubber band is then shaded in translucent gray in net coordinates, matching
                ' selectionRectangle.
                Case Velvonix.MainForm.e_diagramType.petriNet
                    DrawObjects(g)
                    If selectionDragging.Value Then
                        Dim brush As New SolidBrush(Color.FromArgb(75, Color.Gray))
                        g.FillRectangle(brush, selectionRectangle)
                        brush.Dispose()
                    End If

                Case Velvonix.MainForm.e_diagramType.umlActivity
                    ' The UML painter is recreated on every paint and is used only for drawing,
                    ' never for hit testing.
                    _umlActivityDiagramPainter = New visitEPNMLAndDrawUMLActivityDiagram(g)
                    _umlActivityDiagramPainter.visitNet(mainForm.EditState.Net)

            End Select

        Catch ex As Exception

        End Try

    End Sub

    ' PNML

    Private Sub mouseDownAndEditMode(ByVal e As MouseEventArgs)
        ' Every edit-mode press repaints afterwards, including presses on which the worker returns
        ' early.
        _mouseDownAndEditMode(e)
        Invalidate()
    End Sub

    ''' <summary>
    ''' Handles one edit-mode press in net coordinates, in priority order. A left double-click opens
    ''' or enters what was hit, and a right click selects the hit element and shows the context
    ''' menu. A Ctrl-click on an unselected node connects the selection to it. Anything else updates
    ''' the selection and then starts a support-point move, a node drag or a rubber band.
    ''' </summary>
    Private Sub _mouseDownAndEditMode(ByVal e As MouseEventArgs)
        Dim mods As Keys = Control.ModifierKeys
        Dim modShift As Boolean = (mods And Keys.Shift) = Keys.Shift
        Dim modCtrl As Boolean = (mods And Keys.Control) = Keys.Control

        Dim pt As Point = canvasToPnml(New Point(e.X, e.Y))
        Dim obj As PNMLNetElement = _petriNetPainter.VisibleElement(mainForm.EditState, pt)

        If (e.Button = Windows.Forms.MouseButtons.Left) And (e.Clicks = 2) Then
            ' A double-click first clears the selection, so properties are shown for the one
            ' element hit, or for the net when nothing was hit.
            SelectedObjects.Clear()
            If obj Is Nothing Then
                mainForm.callPropertiesWindow()
            Else
                SelectedObjects.Add(obj)
                If TypeOf obj Is PNMLPage Then
                    mainForm.FocusOn(DirectCast(obj, PNMLPage).net) 'A double-click on a page enters that page
                ElseIf TypeOf obj Is PNMLReferencePlace Then
                    mainForm.FocusOn(DirectCast(obj, PNMLReferencePlace).Arc.container) 'A double click on a reference to a place in a subnet enters that subnet
                Else
                    mainForm.callPropertiesWindow()
                End If
            End If
        ElseIf (e.Button = MouseButtons.Right) Then
            ' The menu position subtracts the zoom-scaled scroll offset from the net-coordinate
            ' point; at zoom 1 with scroll (0,-120), the point (80,300) gives (80,180).
            Dim negativePt As New Point(pt.X - Math.Abs(CInt(Me.AutoScrollPosition.X * zoom)), pt.Y - Math.Abs(CInt(Me.AutoScrollPosition.Y * zoom)))
            ' The canvas point is stored for support-point insertion; the context menu gets negativePt.
            _arcMenuPopupPoint = New Point(e.X, e.Y) 'Used to insert new support point at the right place when arc is selected
            SelectedObjects.Clear()
            If Not (obj Is Nothing) Then SelectedObjects.Add(obj)
            Invalidate()
            mainForm.ShowContextMenu(negativePt)
        Else
            ' Every selected node that can connect to the clicked node is collected first. The
            ' undo step, the clearing and the new connections happen only if at least one node
            ' qualifies, and the selection ends up holding what each ConnectTo returned.
            If Not obj Is Nothing AndAlso TypeOf obj Is PNMLNode AndAlso modCtrl AndAlso Not SelectedObjects.Contains(obj) Then 'Alternative to Shift Meta Drag
                Dim targ As PNMLNode = DirectCast(obj, PNMLNode)
                Dim incs As New PNMLNodes
                For Each i In SelectedObjects
                    If TypeOf i Is PNMLNode Then
                        Dim n As PNMLNode = DirectCast(i, PNMLNode)
                        If n.CanConnectTo(targ) Then incs.Add(n)
                    End If
                Next
                If Not (incs.IsEmpty) Then
                    mainForm.ToUndo()
                    ClearSelectedObjects()
                    For Each n As PNMLNode In incs
                        SelectedObjects.Add(n.ConnectTo(targ))
                    Next
                    snapSelectionToGrid()
                End If
            Else
                ' Shift toggles the hit element in the selection and returns early on removal, so
                ' no drag starts. Without Shift, clicking an already selected element keeps the
                ' whole selection so a multi-element drag is possible; clicking any other element
                ' replaces the selection. Clicking empty space clears the selection unless Shift
                ' is held.
                If obj Is Nothing Then
                    If Not modShift Then SelectedObjects.Clear()
                Else
                    If modShift Then
                        If SelectedObjects.Contains(obj) Then
                            SelectedObjects.Remove(obj)
                            Return
                        End If
                        SelectedObjects.Add(obj)
                    Else
                        If Not SelectedObjects.Contains(obj) Then
                            SelectedObjects.Clear()
                            SelectedObjects.Add(obj)
                        End If
                    End If
                End If

                ' An arc is reselected alone unless Shift is held. A support point under the
                ' press, which the painter reports with an index above 0, starts a support-point
                ' move that the move and release handlers complete.
                If TypeOf obj Is PNMLArc Then

                    If Not modShift Then
                        SelectedObjects.Clear()
                        SelectedObjects.Add(obj)
                    End If
                    Dim sup As Integer = _petriNetPainter.VisibleSupportPoint(DirectCast(obj, PNMLArc), pt)
                    If sup > 0 Then
                        _supportPointSelected = sup
                        Return
                    End If

                ElseIf Not obj Is Nothing Then
                    ' Any other element under the press starts a node drag, and holding Ctrl
                    ' requests a copy.
                    If Not dragging.Value Then
                        startDragging(pt, modCtrl)
                    End If
                Else
                    ' On empty space any drag state is cleared. A left press then starts a rubber
                    ' band at the pressed point. Other buttons that reach this branch, such as the
                    ' middle one, clear the selection and show the context menu.
                    dragging.Value = False
                    If e.Button = Windows.Forms.MouseButtons.Left Then
                        selectionDragging.Value = True
                        _selectionStartPoint = pt
                        _selectionPresentPoint = _selectionStartPoint
                    Else
                        ClearSelectedObjects()
                        Dim negativePt As New Point(pt.X - Math.Abs(CInt(Me.AutoScrollPosition.X * zoom)), pt.Y - Math.Abs(CInt(Me.AutoScrollPosition.Y * zoom)))
                        mainForm.ShowContextMenu(negativePt)
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Hit-tests again and ignores anything but a node, so arcs never start a drag.
    ''' draggingMoveNoticed is reset so that the first move can record the undo step. In copy mode
    ''' the container copies the whole selection, and the bijection maps each original to its copy
    ''' so the selection can be replaced by the copies; elements without a copy drop out of the
    ''' selection.
    ''' </summary>
    Private Sub startDragging(ByVal mousePt As Point, ByVal copy As Boolean)
        Dim el As PNMLNetElement = _petriNetPainter.VisibleElement(mainForm.EditState, mousePt)
        If el Is Nothing Then Return
        If Not TypeOf el Is PNMLNode Then Return 'Only regular nodes are draggable
        Dim node As PNMLNode = DirectCast(el, PNMLNode)

        dragging.Value = True
        draggingMoveNoticed = False
        draggingStartPoint = mousePt

        If copy Then
            Dim bij As PNMLNetElementBijection = el.container.CopyFrom(SelectedObjects)
            Dim l As IPNMLNetElementEnumerable = SelectedObjects.Clone
            Dim z As PNMLNetElement
            Dim g As PNMLNetElement
            SelectedObjects.Clear()
            Dim pageCopied As Boolean = False
            For Each i In l
                z = bij.[Of](i)
                If Not z Is Nothing Then
                    SelectedObjects.Add(z)
                    If TypeOf i Is PNMLPage Then pageCopied = True
                End If
            Next
            ' A copied page adds an entry to the tree view, so the tree view is refreshed.
            If pageCopied Then mainForm.UpdateTreeview()
            g = bij.[Of](node)
            If Not g Is Nothing AndAlso TypeOf g Is PNMLNode Then
                node = DirectCast(g, PNMLNode)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Dispatches game-mode clicks. Pages are entered, and a reference place is entered unless it
    ''' is a candidate of a pending xor choice, in which case the click settles that choice. Other
    ''' clicks are ignored in automatic play. Transitions and places go to the actor-picking
    ''' overloads, and the form is then told about the new marking.
    ''' </summary>
    Private Sub elementSelectedAndGameMode(ByVal obj As PNMLNetElement)
        If obj Is Nothing Then Return
        If TypeOf obj Is PNMLPage Then
            mainForm.FocusOn(DirectCast(obj, PNMLPage).net)
        ElseIf TypeOf obj Is PNMLReferencePlace AndAlso (_xorBeingDisambiguated Is Nothing OrElse Not _placesToDisambiguateAmongst.Contains(DirectCast(obj, PNMLReferencePlace))) Then
            mainForm.FocusOn(DirectCast(obj, PNMLReferencePlace).Arc.container)
        Else
            If InterfaceModes.InAutogameMode Then Return
            Dim t As PNMLTransition = TryCast(obj, PNMLTransition)
            If Not t Is Nothing Then
                activateInManualGameModePickingAnActor(t)
                reflectNodeActivation()
            Else
                Dim r As PNMLRefOrPlace = TryCast(obj, PNMLRefOrPlace)
                If Not r Is Nothing Then
                    activateInManualGameModePickingAnActor(r)
                    reflectNodeActivation()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Passes the pending xor, which may be Nothing, to the form before repainting, so the form and
    ''' the canvas show the same state.
    ''' </summary>
    Private Sub reflectNodeActivation()
        mainForm.reflectNodeActivation(_xorBeingDisambiguated)
        Invalidate()
    End Sub

    ''' <summary>
    ''' Entry point for firing a transition on behalf of a role chosen outside this control.
    ''' </summary>
    Friend Sub activateTransitionFromRole(ByVal trans As PNMLTransition, ByVal role As PNMLRole)
        activateInManualGameModePickingAnActor(trans, role)
        reflectNodeActivation()
    End Sub

    ''' <summary>
    ''' Transitions that have no roles and are not emitters fire with no actor. Any other transition
    ''' needs some available actor, and without one the click is ignored.
    ''' </summary>
    Private Sub activateInManualGameModePickingAnActor(ByVal trans As PNMLTransition)
        If trans.PossibleRoles.IsEmpty AndAlso Not trans.IsEmitor Then
            activateInManualGameMode(trans, Nothing)
        Else
            Dim actor As IPNMLActor = mainForm.GameState.AnyAvailableActorFor(trans)
            If actor Is Nothing Then Return
            activateInManualGameMode(trans, actor)
        End If
    End Sub

    ''' <summary>
    ''' A Nothing role falls back to any available actor. A role the transition does not admit, or a
    ''' transition without roles, ends the call without firing.
    ''' </summary>
    Private Sub activateInManualGameModePickingAnActor(ByVal trans As PNMLTransition, ByVal role As PNMLRole)
        If trans.PossibleRoles.IsEmpty Then Return 'You cannot specify a role for a transition without roles!
        If role Is Nothing Then 'No role imposed, enabled transition for which mere existence of available actor is sufficient
            activateInManualGameModePickingAnActor(trans)
            Return
        ElseIf Not trans.PossibleRoles.Contains(role) Then 'If transition does not admit specified role don't waste time!
            Return
        End If
        Dim actor As IPNMLActor = mainForm.GameState.AnyAvailableActorFor(role)
        If actor Is Nothing Then Return
        activateInManualGameMode(trans, actor)
    End Sub

    ''' <summary>
    ''' Fires a transition in manual play in two phases, consumption and then production. Clicks are
    ''' ignored in automatic play, while the transition still waits to produce, when the actor is
    ''' busy, when a different xor awaits a choice, or when the transition cannot consume. An xor
    ''' whose tokens lie in several places is not consumed yet; its candidate places are recorded
    ''' for the user to choose from. Otherwise tokens are consumed as an AND, and production follows
    ''' when the game state allows it.
    ''' </summary>
    Private Sub activateInManualGameMode(ByVal trans As PNMLTransition, ByVal actor As IPNMLActor)

        If InterfaceModes.InAutogameMode Then Return

        ' A transition that can already produce is left alone here; its pending production is
        ' completed through place clicks, which the place overload handles.
        If (mainForm.GameState.canProduceAsAnd(trans)) Then
            Return
        End If

        If actor IsNot Nothing AndAlso Not mainForm.GameState.transitionMarking.ActorIsAvailable(actor) Then Return

        If _xorBeingDisambiguated IsNot Nothing AndAlso _xorBeingDisambiguated.id <> trans.id Then
            'There is an xor to disambiguate and this is not the one! Ignore click on this transition
            Return
        End If

        'Now test for consumption.
        If Not mainForm.GameState.CanConsume(trans) Then
            'Something must be mis-inspecting the click. Just ignore it
            Return
        End If

        Dim cons As PNMLPlaceMarking = mainForm.GameState.Consumption(trans)
        If cons Is Nothing Then Return 'Cannot consume this transition. Ignore

        If trans.firingSemantics = PNMLTransition.e_firingSemantics.[xor] AndAlso cons.HasTokensInMultiplePlaces Then
            'Enquire as to the type of firing to use
            'Here goes the ambiguity
            _xorBeingDisambiguated = trans
            'Here we are choosing which place we want to choose to disambiguate in favour of :-)
            Dim tkns As IPNMLRefOrPlaceBagRO = trans.PreRefBag
            Dim set_ As New PNMLRefOrPlaces
            For Each rop As PNMLRefOrPlace In tkns
                ' A preset place is a candidate only if its marking covers the arc multiplicity.
                ' With a double arc from a place holding one token, Count(rop) is 2 and the
                ' marking count is 1, so that place is left out.
                If (cons(rop.MyPlace)).Count >= tkns.Count(rop) Then set_.Add(rop)
            Next
            _placesToDisambiguateAmongst = set_
            _xorActorToUse = actor

        Else

            ' The undo step is taken before consuming and withdrawn with UnToUndo if consumption
            ' fails, so a rejected click leaves no undo entry.
            mainForm.ToUndo()

            If Not mainForm.GameState.TryToConsumeAsAnd(trans, actor) Then 'Ideally, this if should always be true. Otherwise, something else went wrong, or was not inspected
                mainForm.UnToUndo()
                NotDisambiguatingAXor()
            Else
                NotDisambiguatingAXor()
                If Not mainForm.GameState.canProduceAsAnd(trans) Then 'Not time to produce. Ignore
                Else
                    ' AND transitions, and xors whose production needs no choice, produce
                    ' repeatedly until tryToProduceAsAnd reports no more. If production is still
                    ' possible afterwards, the postset becomes the candidate set.
                    If trans.firingSemantics = PNMLTransition.e_firingSemantics.[and] OrElse mainForm.GameState.canProduceAsXor(trans) Then
                        'This is both a xor that had no need to be disambiguated and an and.
                        'Just produce everything.
                        Do
                        Loop While mainForm.GameState.tryToProduceAsAnd(trans)
                        If mainForm.GameState.canProduceAsAnd(trans) Then
                            'This can be a cyclic xor
                            _xorBeingDisambiguated = trans
                            _placesToDisambiguateAmongst = trans.Postset
                        End If
                    Else
                        'Disambiguation only concerns disambiguation, that is assignment of productions to places. the order of production is not admissible.
                        'The user clicked a xor transition that can produce with many semantics, but the user has not chosen a place to produce in
                        _xorBeingDisambiguated = trans
                        ' An xor that can produce, but not unambiguously, waits for the user to
                        ' click one of its output places.
                        _placesToDisambiguateAmongst = trans.Postset 'Was canProduce
                    End If

                    ' Reached only when neither branch above left a choice pending. The game
                    ' advances, and an xor that becomes able to produce after the advance is put
                    ' back into waiting for an output place.
                    If _xorBeingDisambiguated Is Nothing Then 'This means that a xor was consumed, but need not produce immediately AND NEED NOT BE DISAMBIGUATED
                        mainForm.GameState.tryToAdvanceToNextConsumptionOrDisambiguation()
                        If trans.firingSemantics = PNMLTransition.e_firingSemantics.[xor] AndAlso mainForm.GameState.canProduceAsAnd(trans) Then 'This can be a cyclic xor
                            _xorBeingDisambiguated = trans
                            _placesToDisambiguateAmongst = trans.Postset
                        End If

                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Place clicks matter only while an xor is waiting, and only for its candidates. No actor is
    ''' needed when the pending step is pure production, or when the transition has no roles and is
    ''' not an emitter; otherwise an available actor is required, and the click is ignored without
    ''' one.
    ''' </summary>
    Private Sub activateInManualGameModePickingAnActor(ByVal refOrPlace As PNMLRefOrPlace)
        If _xorBeingDisambiguated Is Nothing Then Return
        'All other places will be disambiguated by clicking on transition rather than by clicking on place. Therefore, their activation will look just like the activation of a "regular" transition.
        'The other places, indeed, are the "preset" of the transitions, if they are xor, these places marks the actual disambiguation of the transition
        If _placesToDisambiguateAmongst.Contains(refOrPlace) Then
            'Here we are trying to choose the place marked from which to get the input token of which type (Storage or normal)
            If mainForm.GameState.canProduceAsAnd(_xorBeingDisambiguated) AndAlso Not mainForm.GameState.canProduceAsXor(_xorBeingDisambiguated) Then
                activateInManualGameMode(refOrPlace, Nothing)
            ElseIf _xorBeingDisambiguated.PossibleRoles.IsEmpty AndAlso Not _xorBeingDisambiguated.IsEmitor Then
                activateInManualGameMode(refOrPlace, Nothing)
            Else
                Dim actor As IPNMLActor = mainForm.GameState.AnyAvailableActorFor(_xorBeingDisambiguated)
                If actor Is Nothing Then Return
                activateInManualGameMode(refOrPlace, actor)
            End If
        End If
        'All other cases (choosing a transition to punch or to produce in, but not to disambiguate within) are irrelevant to our deal here!
    End Sub

    ''' <summary>
    ''' Settles a pending xor with the clicked candidate. If the transition can produce, it produces
    ''' into that place; otherwise it consumes from that place the number of tokens its input arc
    ''' requires, and withdraws the undo step if that fails. If production is still possible
    ''' afterwards, the postset becomes the new candidate set; otherwise the choice ends and the
    ''' game advances.
    ''' </summary>
    Private Sub activateInManualGameMode(ByVal refOrPlace As PNMLRefOrPlace, ByVal actor As IPNMLActor)

        If InterfaceModes.InAutogameMode Then Return

        If Not _xorBeingDisambiguated Is Nothing Then
            'A xor has just been found, and the net is waiting for us to decide the place from which to pop its tokens
            'or the place to which to push them

            If (_placesToDisambiguateAmongst.Contains(refOrPlace)) Then
                'Within these guys we must find where to go

                'If there is a place to punch from (normal case),
                'then forget about producing, otherwise look for a place to produce into
                If actor IsNot Nothing AndAlso Not mainForm.GameState.transitionMarking.ActorIsAvailable(actor) Then Return
                If mainForm.GameState.canProduceAsAnd(_xorBeingDisambiguated) Then
                    mainForm.GameState.tryToProduceAsXor(_xorBeingDisambiguated, refOrPlace)
                Else
                    If Not mainForm.GameState.CanConsume(_xorBeingDisambiguated) Then Return
                    mainForm.ToUndo()
                    If Not mainForm.GameState.TryToConsumeAsXor(_xorBeingDisambiguated, refOrPlace.MyPlace, _xorBeingDisambiguated.PreRefBag.Count(refOrPlace), actor) Then
                        'OOPS
                        mainForm.UnToUndo()
                    End If
                End If
                If mainForm.GameState.canProduceAsAnd(_xorBeingDisambiguated) AndAlso Not mainForm.GameState.canProduceAsXor(_xorBeingDisambiguated) Then
                    'After producing, replace here with canProduceAny, test whether this might be a cyclic case, and decide what next if so
                    _placesToDisambiguateAmongst = _xorBeingDisambiguated.Postset
                Else
                    'This thing was properly disambiguated, therefore put it out of the turmoil!
                    NotDisambiguatingAXor()
                    mainForm.GameState.tryToAdvanceToNextConsumptionOrDisambiguation()
                End If
            End If
        End If
    End Sub

    Private Sub mouseDownAndGameMode(ByVal e As MouseEventArgs)

        ' Game mode reacts only to single left clicks; double clicks and other buttons are
        ' ignored.
        If Not ((e.Button = Windows.Forms.MouseButtons.Left) And (e.Clicks = 1)) Then Return

        Dim pt As Point = canvasToPnml(New Point(e.X, e.Y))
        elementSelectedAndGameMode(_petriNetPainter.VisibleElement(mainForm.EditState, pt))

    End Sub


    ''' <summary>
    ''' In edit mode the net is painted with the real selection. In game mode the selection is
    ''' borrowed as a highlight set: it is saved, replaced by the pending xor's candidates or by
    ''' every transition and page that can consume, painted, and restored in the Finally block even
    ''' if painting throws. Automatic play highlights nothing, and manual play highlights in red.
    ''' </summary>
    Private Sub DrawObjects(ByVal g As Graphics)
        Dim sav As IPNMLNetElementEnumerable = Nothing
        Try
            Dim gcp As GraphicsContainer = g.BeginContainer
            If InterfaceModes.InEditMode Then
                'All objects are painted using the default color
                _petriNetPainter = New visitEPNMLAndDrawPetrinet(g)
                _petriNetPainter.visitNetWithSelection(mainForm.EditState)
            Else
                Dim ss As IPNMLNetElementsRO = mainForm.EditState.Selection

                ' sav stays Nothing in edit mode, which is how the Finally block knows there is
                ' nothing to restore.
                sav = ss.Clone()
                mainForm.EditState.Selection.Clear()

                If InterfaceModes.InAutogameMode Then
                ElseIf Not _xorBeingDisambiguated Is Nothing Then
                    ' Candidates in the current net are highlighted directly. A reference place
                    ' that lives in another net is shown through the first of its bearers whose
                    ' page sits in the current net, and both that page and the bearer's ref are
                    ' highlighted.
                    For Each c As PNMLRefOrPlace In _placesToDisambiguateAmongst
                        If c.container Is mainForm.EditState.Net Then 'The radio button place/Xor is contained in the same net as the Xor
                            mainForm.EditState.Selection.Add(c)
                        ElseIf TypeOf c Is PNMLReferencePlace Then
                            For Each r As PNMLReferencePlace In DirectCast(c, PNMLReferencePlace).Refbearers
                                Dim rc As PNMLPage = DirectCast(r.container, PNMLSubNet).container
                                If rc.container Is mainForm.EditState.Net Then
                                    mainForm.EditState.Selection.Add(rc)
                                    mainForm.EditState.Selection.Add(r.ref)
                                    Exit For
                                End If
                            Next
                        End If
                    Next
                Else

                    'Only enabled transitions which have no tokens in storage places can be selected
                    'Select additional objects in manual game mode

                    For Each it As PNMLTransition In mainForm.EditState.Net.trans
                        If mainForm.GameState.CanConsume(it) Then
                            mainForm.EditState.Selection.Add(it)
                        End If
                    Next
                    For Each it As PNMLPage In mainForm.EditState.Net.page
                        If mainForm.GameState.CanConsume(it.net) Then
                            mainForm.EditState.Selection.Add(it)
                        End If
                    Next

                End If

                If InterfaceModes.InManualGameMode Then
                    _petriNetPainter = New visitEPNMLAndDrawPetrinet(g, Color.Red)
                Else
                    _petriNetPainter = New visitEPNMLAndDrawPetrinet(g)
                End If
                _petriNetPainter.visitNetWithSelection(mainForm.EditState)
            End If

            ' Pairs with BeginContainer, so graphics state changes made while painting the net are
            ' undone before the rubber band is drawn.
            g.EndContainer(gcp)
        Catch ex As InvalidOperationException
            'I have no clue how to come around this...
            'It may be happening when drawing members of an enumeration whilst that enumeration is modifying without me noticing (yet, I do not see evidence of that)
        Catch ex As Exception
        Finally
            If sav IsNot Nothing Then
                mainForm.EditState.Selection.Clear()
                mainForm.EditState.Selection.AddRange(sav) 'Preserve programmer's gesture's editing state
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Clamps a center so that a box of the given size stays within AutoScrollMinSize. A 40 by 30
    ''' node has half-size (20,15), so a center at (5,100) becomes (20,100); a center beyond the
    ''' right limit moves to the width minus 20.
    ''' </summary>
    Private Function keptOnScreen(ByVal center As Point, ByVal dimension As Size) As Point
        ' Keeps objects whose center is at point center with dimensions described by the pair of real numbers vector.h.y
        ' on the screen, no matter what the game does with them
        Dim pt As Point = New Point(center.X, center.Y)
        Dim htload As Size = New Size(dimension.Width / 2, dimension.Height / 2)

        If center.Y < htload.Height Then
            pt.Y = htload.Height
        Else
            If center.Y > Me.AutoScrollMinSize.Height - htload.Height Then
                pt.Y = Me.AutoScrollMinSize.Height - htload.Height
            End If
        End If

        If center.X < htload.Width Then
            pt.X = htload.Width
        Else
            If center.X > Me.AutoScrollMinSize.Width - htload.Width Then
                pt.X = Me.AutoScrollMinSize.Width - htload.Width
            End If
        End If
        Return pt
    End Function

    Private Sub pullOntoScreen(ByVal elem As PNMLNetElement)
        'pullOnScreen Performs a number of operations to bring any PetriNet object in view
        If TypeOf elem Is PNMLNode Then
            Dim nd As PNMLNode = DirectCast(elem, PNMLNode)
            nd.Center = keptOnScreen(nd.Center, nd.Dimension)
        ElseIf TypeOf elem Is PNMLArc Then
            Dim arc As PNMLArc = DirectCast(elem, PNMLArc)
            For i As Integer = 1 To arc.SupportPoints.Count()
                arc.SupportPoints(i) = keptOnScreen(arc.SupportPoints(i), New Size(10, 10))
            Next
        End If

    End Sub

    ''' <summary>
    ''' Set when a repaint is withheld during a drag, and cleared whenever a real invalidation goes
    ''' through.
    ''' </summary>
    Private invalidateRequested As Boolean

    ''' <summary>
    ''' Hides the base parameterless Invalidate for calls made through this class. With
    ''' dontRedrawWhileDragging on, repaints are withheld while the drag flag is set; otherwise the
    ''' base invalidation runs and the form's selection toolbar is refreshed.
    ''' </summary>
    Overloads Sub Invalidate()
        If dragging.Value AndAlso GeneralSettings.dontRedrawWhileDragging.Value Then
            invalidateRequested = True
        Else
            MyBase.Invalidate()
            invalidateRequested = False
            ' Any invalidation that occurs must be preceded by some state modification on a Petri net. 
            ' So the call point of this Invalidate is the most convenient point to update the tool strips
            If Not mainForm Is Nothing Then mainForm.RefreshSelectionToolbarControls()
        End If
    End Sub

    Private Sub DesignSurface_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        Try
            ' The parent form owns selection, undo and game state. If the cast throws, the method
            ' returns before refreshing the view, and mainForm stays unset.
            _mainForm = DirectCast(Me.ParentForm, MainForm)
        Catch

            Return
        End Try
        mainForm.RefreshView()
    End Sub

    Private Sub DesignSurface_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseDown
        ' Every press is recorded, but only Petri-net diagrams react to it, with handling chosen
        ' by the interface mode.
        mouseIsDown = True
        If mainForm.diagramType <> MainForm.e_diagramType.petriNet Then Return
        If InterfaceModes.InEditMode Then
            mouseDownAndEditMode(e)
        Else
            mouseDownAndGameMode(e)
        End If

    End Sub


    Private Sub DesignSurface_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseMove
        ' All gestures work in net coordinates. The rubber band only tracks the pointer here and
        ' is resolved on release.
        Dim pt As Point = canvasToPnml(New Point(e.X, e.Y))
        If selectionDragging.Value Then
            _selectionPresentPoint = pt
        ElseIf _supportPointSelected > 0 AndAlso SelectedObjects.IsSingleton AndAlso TypeOf SelectedObject Is PNMLArc Then
            'Started moving support point
            If Not draggingMoveNoticed AndAlso Not SelectedObjects.IsEmpty Then
                mainForm.ToUndo()
                draggingMoveNoticed = True
            Else
                DirectCast(SelectedObject, PNMLArc).SupportPoints(_supportPointSelected) = pt
            End If
        ElseIf dragging.Value Then
            'Started moving something
            If Not draggingMoveNoticed AndAlso Not SelectedObjects.IsEmpty Then
                mainForm.ToUndo()
                draggingMoveNoticed = True
            End If
            For Each obj In SelectedObjects
                obj.Offset(pt.X - draggingStartPoint.X, pt.Y - draggingStartPoint.Y)
                pullOntoScreen(obj)
            Next
            draggingStartPoint = pt
        End If

        ' Repaints on every move, subject to the drag suppression in Invalidate.
        Invalidate()
    End Sub

    ''' <summary>
    ''' Finishes whatever the press started. A support-point move is snapped and cleared. A rubber
    ''' band adds every element the painter finds inside the rectangle to the existing selection. A
    ''' node drag is resolved as a click, as a merge into another node, or as a plain move.
    ''' </summary>
    Private Sub DesignSurface_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseUp
        mouseIsDown = False
        If _supportPointSelected > 0 Then
            If SelectedObjects.IsSingleton AndAlso TypeOf SelectedObject Is PNMLArc Then 'Ended moving support point
                snapSelectionToGrid()
            End If
            _supportPointSelected = 0
        End If

        If selectionDragging.Value Then 'Ended dragging to select objects
            selectionDragging.Value = False
            SelectedObjects.AddRange(_petriNetPainter.VisibleElements(mainForm.EditState.Net, selectionRectangle))
        ElseIf dragging.Value Then
            'Ended moving selection

            Dim pt As Point = canvasToPnml(New Point(e.X, e.Y))

            ' A drag without movement counts as a click: with no modifier keys held, the clicked
            ' node becomes the only selection, so pressing inside a multi-selection and releasing
            ' selects just that node.
            If Not draggingMoveNoticed Then 'The object is still were it was before starting dragging!
                'Next two EndIfs(s) go together, but I separate them for clarity, because the condition then to follow is indented and they would just be stimulative to keep this plain
                If Control.ModifierKeys = Keys.None Then 'This is an atomic action for now
                    Dim obj As PNMLNetElement = _petriNetPainter.VisibleElement(mainForm.EditState, pt)
                    If Not obj Is Nothing AndAlso TypeOf obj Is PNMLNode Then
                        SelectedObjects.Clear() 'Not sure whether this should be done. Maybe something should be done. Probably this is the best thing to do: Clear selection when selecting one thing
                        SelectedObjects.Add(obj)
                    End If
                End If
            Else
                Dim returned As Boolean = False
                ' Draggee is connected to drop target
                If (GeneralSettings.mergeNodes.Value AndAlso SelectedObjects.IsSingleton AndAlso Control.ModifierKeys <> Keys.Control AndAlso TypeOf SelectedObject Is PNMLNode) Then
                    Dim receiverNode As PNMLNode = DirectCast(SelectedObject, PNMLNode)
                    Dim newContainerFather As PNMLNode
                    For Each obj In _petriNetPainter.VisibleElements(receiverNode.container, pt)
                        If obj Is receiverNode Then
                            'Draggee dropped on itself. Don't swallow yourself
                        ElseIf TypeOf obj Is PNMLNode Then
                            newContainerFather = DirectCast(obj, PNMLNode)
                            Exit For
                        End If
                    Next

                    If Not newContainerFather Is Nothing AndAlso newContainerFather.CanSwallow(receiverNode) Then
                        mainForm.ToUndo()
                        If SelectedObjects.Contains(receiverNode) Then
                            'Previously dragged object is not in the selection anymore. Rectify
                            SelectedObjects.Remove(receiverNode)
                            SelectedObjects.Add(newContainerFather)
                        End If
                        newContainerFather.Swallow(receiverNode)
                        returned = True
                    End If
                End If

                ' Clearing the flag here, while draggingMoveNoticed is still true, is what lets
                ' the observer snap the selection. Overlap shifting is skipped after a merge.
                dragging.Value = False

                If Not returned Then
                    SelectedObjects.ShiftToAvoidOverlap()
                End If

            End If
            ' Reset after every drag, whether it moved or not; the flag is cleared again here for
            ' the click path, which did not clear it above.
            dragging.Value = False
            draggingMoveNoticed = False
        End If

        Invalidate()
    End Sub


    ''' <summary>
    ''' Ignored unless a Petri net has a selection. KeyData includes modifiers, so Shift+A or
    ''' Ctrl+Delete match none of these cases. Single-node shortcuts come first, then Delete, then
    ''' nudging, which records at most one undo step per key press through the available flag.
    ''' </summary>
    Private Sub DesignSurface_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown

        If mainForm.diagramType = MainForm.e_diagramType.petriNet AndAlso Not SelectedObjects.IsEmpty Then

            If SelectedObjects.IsSingleton AndAlso TypeOf SelectedObject Is PNMLNode Then
                Select Case e.KeyData
                    Case Keys.A
                        'Makes selected transitions AND labeled
                        If TypeOf SelectedObject Is PNMLTransition Then
                            Dim tr As PNMLTransition = DirectCast(SelectedObject, PNMLTransition)
                            mainForm.ToUndo()
                            tr.firingSemantics = PNMLTransition.e_firingSemantics.[and]
                        ElseIf TypeOf SelectedObject Is PNMLPage Then
                            ConvertSelectedPagesToTransitions()
                        End If
                    ' X switches a transition to xor only when CanBeXor allows it, and records
                    ' undo only in that case.
                    Case Keys.X
                        If TypeOf SelectedObject Is PNMLTransition Then
                            Dim tr As PNMLTransition = DirectCast(SelectedObject, PNMLTransition)
                            If tr.CanBeXor Then
                                mainForm.ToUndo()
                                tr.firingSemantics = PNMLTransition.e_firingSemantics.[xor]
                            End If
                        End If
                    Case Keys.P
                        'Makes selected places plain
                        If TypeOf SelectedObject Is PNMLPlace OrElse TypeOf SelectedObject Is PNMLReferencePlace Then
                            Dim p As PNMLPlace = DirectCast(SelectedObject, PNMLRefOrPlace).MyPlace
                            ' Undo is recorded only when the place is currently a store, so
                            ' pressing P on a plain place changes nothing.
                            If p.IsStore Then
                                mainForm.ToUndo()
                                p.IsStore = False
                            End If
                        End If
                    Case Keys.S
                        'Makes selected places/references storage
                        If TypeOf SelectedObject Is PNMLRefOrPlace Then
                            Dim p As PNMLPlace = DirectCast(SelectedObject, PNMLRefOrPlace).MyPlace
                            If Not p.IsStore Then
                                mainForm.ToUndo()
                                p.IsStore = True
                            End If
                        ElseIf TypeOf SelectedObject Is PNMLPage Then
                            mainForm.FocusOn(DirectCast(SelectedObject, PNMLPage).net) 'Emulate a double click to enter the selected subnet
                        ElseIf TypeOf SelectedObject Is PNMLTransition Then
                            ConvertSelectedTransitionsToPages()
                        End If
                End Select
            End If

            Select Case e.KeyData
                Case Keys.Delete
                    DeleteSelectedObjects()
            End Select

            ' After Delete the selection is empty, so the loop below does nothing for that key.
            ' Each arrow or keypad key moves every selected element by one unit, diagonally for 7,
            ' 9, 1 and 3.
            Dim available As Boolean = False

            For Each obj In SelectedObjects
                Select Case e.KeyData
                    Case Keys.Up, Keys.NumPad8
                        If Not available Then
                            mainForm.ToUndo()
                            available = True
                        End If
                        obj.Offset(0, -1)
                    Case Keys.Down, Keys.NumPad2
                        If Not available Then
                            mainForm.ToUndo()
                            available = True
                        End If
                        obj.Offset(0, 1)
                    Case Keys.Left, Keys.NumPad4
                        If Not available Then
                            mainForm.ToUndo()
                            available = True
                        End If
                        obj.Offset(-1, 0)
                    Case Keys.Right, Keys.NumPad6
                        If Not available Then
                            mainForm.ToUndo()
                            available = True
                        End If
                        obj.Offset(1, 0)
                    Case Keys.NumPad7
                        If Not available Then
                            mainForm.ToUndo()
                            available = True
                        End If
                        obj.Offset(-1, -1)
                    Case Keys.NumPad9
                        If Not available Then
                            mainForm.ToUndo()
                            available = True
                        End If
                        obj.Offset(1, -1)
                    Case Keys.NumPad1
                        If Not available Then
                            mainForm.ToUndo()
                            available = True
                        End If
                        obj.Offset(-1, 1)
                    Case Keys.NumPad3
                        If Not available Then
                            mainForm.ToUndo()
                            available = True
                        End If
                        obj.Offset(1, 1)
                End Select

                ' Each node is then nudged back by one unit for every edge of AutoScrollMinSize it
                ' crosses. This check runs for any key, and a node far outside the area moves back
                ' only one unit per key press.
                If TypeOf obj Is PNMLNode Then
                    Dim nd As PNMLNode = DirectCast(obj, PNMLNode)

                    If nd.Top > Me.AutoScrollMinSize.Height - nd.Height Then
                        If Not available Then
                            mainForm.ToUndo()
                            available = True
                        End If
                        nd.Offset(0, -1)
                    End If

                    If nd.Top < 0 Then
                        If Not available Then
                            mainForm.ToUndo()
                            available = True
                        End If
                        nd.Offset(0, 1)
                    End If

                    If nd.Left < 0 Then
                        If Not available Then
                            mainForm.ToUndo()
                            available = True
                        End If
                        nd.Offset(1, 0)
                    End If

                    If nd.Left > Me.AutoScrollMinSize.Width - nd.Width Then
                        If Not available Then
                            mainForm.ToUndo()
                            available = True
                        End If
                        nd.Offset(-1, 0)
                    End If
                End If
            Next obj

            Invalidate()
        End If
    End Sub


    Private Sub DesignSurface_DragEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles Me.DragEnter

        ' Accepts only text data, which DragDrop reads as a palette item name or as a NET_
        ' reference.
        If e.Data.GetDataPresent(DataFormats.Text) Then
            e.Effect = DragDropEffects.Copy
        Else
            e.Effect = DragDropEffects.None
        End If
    End Sub

    ''' <summary>
    ''' Creates elements from a dropped palette name at the drop point. DragEventArgs gives screen
    ''' coordinates, so a fixed offset and the form's position are subtracted before converting to
    ''' net coordinates. The undo step is taken first and withdrawn when the text names nothing
    ''' usable.
    ''' </summary>
    Private Sub DesignSurface_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles Me.DragDrop
        mainForm.ToUndo()

        Dim content As String = e.Data.GetData(DataFormats.Text).ToString()
        Dim pt As New Point(e.X, e.Y)
        pt.Offset(-2, -73)
        pt.X -= mainForm.Bounds.X
        pt.Y -= mainForm.Bounds.Y
        pt = canvasToPnml(pt)

        ' Clearing first means that, after the Select, the selection holds exactly what this drop
        ' created.
        ClearSelectedObjects()

        Dim caseSensitive As Boolean = GeneralSettings.newPlacesAreCaseSensitive.Value
        Dim timed As Boolean = GeneralSettings.newTransitionsAreTimed.Value
        Try
            Select Case content
                Case "channelPlace"
                    Dim p As New PNMLPlace(False, caseSensitive, pt, PNMLRefOrPlace.DefaultSize, mainForm.EditState.Net())
                    SelectedObjects.Add(p)
                Case "storePlace"
                    Dim p As New PNMLPlace(True, caseSensitive, pt, PNMLRefOrPlace.DefaultSize, mainForm.EditState.Net())
                    SelectedObjects.Add(p)
                Case "ANDTransition"
                    Dim t As New PNMLTransition(PNMLTransition.e_firingSemantics.[and], pt, PNMLNode.DefaultSize, mainForm.EditState.Net())
                    t.IsTimed = timed
                    SelectedObjects.Add(t)
                Case "XORTransition"
                    Dim t As New PNMLTransition(PNMLTransition.e_firingSemantics.[xor], pt, PNMLNode.DefaultSize, mainForm.EditState.Net())
                    t.IsTimed = timed
                    SelectedObjects.Add(t)
                Case "Emitor"
                    Dim t As New PNMLTransition(PNMLTransition.e_firingSemantics.[and], pt, PNMLNode.DefaultSize, mainForm.EditState.Net())
                    t.IsEmitor = True
                    SelectedObjects.Add(t)
                Case "Collector"
                    Dim t As New PNMLTransition(PNMLTransition.e_firingSemantics.[and], pt, PNMLNode.DefaultSize, mainForm.EditState.Net())
                    t.IsCollector = True
                    SelectedObjects.Add(t)
                Case "Subnet"
                    Dim pg As New PNMLPage(pt, PNMLNode.DefaultSize, mainForm.EditState.Net)
                    pg.net = New PNMLSubNet(pg)
                    SelectedObjects.Add(pg)
                Case "placeTransPlace" 'SIMPLE STEPS IN BUILDING STANDARD PETRINETS: PlaceTransitionPlace
                    'The center of the first place is off at -64
                    Dim ref As PNMLPlace = New PNMLPlace(False, caseSensitive, New Point(pt.X - 64, pt.Y), PNMLRefOrPlace.DefaultSize, mainForm.EditState.Net())
                    SelectedObjects.Add(ref)
                    ' The two places sit 64 units left and right of the drop point, and ConnectTo
                    ' inserts a transition between them; that transition and its arcs are selected
                    ' too.
                    Dim ref1 As PNMLPlace = New PNMLPlace(False, caseSensitive, New Point(pt.X + 64, pt.Y), PNMLRefOrPlace.DefaultSize, mainForm.EditState.Net())
                    SelectedObjects.Add(ref1)

                    'Centers always have ints for coordinates
                    Dim t As PNMLTransition = CType(ref.ConnectTo(ref1), PNMLTransition)
                    t.IsTimed = timed
                    SelectedObjects.Add(t)
                    For Each obj In t.ConnectingArcs
                        SelectedObjects.Add(obj)
                    Next
                Case "transPlaceTrans" 'SIMPLE STEPS IN BUILDING STANDARD PETRINETS: TransitionPlaceTransition
                    'The center of the first place is off at -64
                    Dim r As PNMLTransition = New PNMLTransition(PNMLTransition.e_firingSemantics.[and], New Point(pt.X - 64, pt.Y), PNMLNode.DefaultSize, mainForm.EditState.Net())
                    r.IsTimed = timed
                    SelectedObjects.Add(r)
                    ' Mirrors the previous case: two AND transitions 64 units apart, joined by the
                    ' place ConnectTo creates, with its arcs selected.
                    Dim t As PNMLTransition = New PNMLTransition(PNMLTransition.e_firingSemantics.[and], New Point(pt.X + 64, pt.Y), PNMLNode.DefaultSize, mainForm.EditState.Net())
                    t.IsTimed = timed
                    SelectedObjects.Add(t)

                    'Centers always have ints for coordinates
                    Dim ref As PNMLPlace = CType(r.ConnectTo(t), PNMLPlace)
                    SelectedObjects.Add(ref)
                    For Each obj In ref.ConnectingArcs
                        SelectedObjects.Add(obj)
                    Next
                Case "storeTransition"
                    ' Places a store place and an AND transition 33 units on either side of the
                    ' drop point, joined by the arc ConnectTo returns.
                    Dim s As PNMLPlace = New PNMLPlace(True, caseSensitive, New Point(pt.X - 33, pt.Y), PNMLRefOrPlace.DefaultSize, mainForm.EditState.Net())
                    SelectedObjects.Add(s)
                    Dim r As PNMLTransition = New PNMLTransition(PNMLTransition.e_firingSemantics.[and], New Point(pt.X + 33, pt.Y), PNMLNode.DefaultSize, mainForm.EditState.Net())
                    r.IsTimed = timed
                    SelectedObjects.Add(r)
                    SelectedObjects.Add(s.ConnectTo(r))
                Case Else 'Added continuum net drag and drop in a page
                    Dim contId As String
                    ' Any other text must start with NET_, and the remainder is a net id, so
                    ' NET_n7 yields n7.
                    If content.StartsWith("NET_") Then
                        contId = content.Substring(4)

                    Else
                        'Removed the return value of UnTo and Undo because not returning anything by design
                        mainForm.UnToUndo()
                        Return
                    End If


                    Dim ValuedDragSource As PNMLNet = mainForm.EditState.Net.document.NetByID(contId)
                    Dim ValuedDragTarget As PNMLPage

                    If ValuedDragSource Is Nothing Then
                        'Funny graphics object has been dragged inside and they decided to drop it on the design surface. Remove the initial "toUndo"
                        mainForm.UnToUndo()
                        Return 'Don't do anything
                    End If

                    ' The net is copied into a new page at the drop point. The page takes the
                    ' source's description and, when the source has a name, that name prefixed
                    ' with copy of.
                    ValuedDragTarget = New PNMLPage(pt, PNMLNode.DefaultSize, mainForm.EditState.Net)
                    pullOntoScreen(ValuedDragTarget)

                    If ValuedDragSource.name IsNot Nothing Then ValuedDragTarget.name = "copy of " & ValuedDragSource.name 'By design the name may be nothing
                    ValuedDragTarget.description = ValuedDragSource.description() 'Descriptions may be nothing when created in code but the XML reader always has a description
                    ValuedDragSource.CopyTo(New PNMLSubNet(ValuedDragTarget))

                    SelectedObjects.Add(ValuedDragTarget)
            End Select
        Catch ex As Exception

        End Try
        ' Each created element is pulled on screen and snapped, and then the selection is cleared,
        ' so dropped elements end up unselected.
        If Not SelectedObjects.IsEmpty Then
            For Each obj In SelectedObjects
                pullOntoScreen(obj)
            Next obj
            snapSelectionToGrid()
            ClearSelectedObjects()
        End If
    End Sub

End Class
End Namespace
