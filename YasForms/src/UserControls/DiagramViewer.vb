' Hosts a scrollable, zoomable view of the Petri net held by this control's edit state, drawing
' either the net or a UML activity diagram over an optional grid. Positions are kept in net (pnml)
' coordinates: LeftTopAsPnml is the net point at the client's top-left pixel and DiagramScale is
' pixels per net unit, and the meToPnml/pnmlToMe pairs convert between the two. Each paint first
' recomputes the scroll range from the net's bounding box, then sets a scale-and-translate
' transform so grid and contents are drawn in net units. Scroll events and wheel input feed pixel
' offsets back into LeftTopAsPnml through updatePnmlOffset.
Imports PNMLImaging
Imports PNML
Imports PNML.Collections
Imports PNMLExtension
Imports Drawing

Namespace UserControls
Partial Public Class DiagramViewer
    Inherits ScrollObservingUserControl

#Region "Globals"

    ''' <summary>
    ''' Shared by all viewers; petriNetPainter draws through it, so drawPetrinet must assign its
    ''' Graphics before each visit.
    ''' </summary>
    Private Shared canvas As New GdiPlusCanvas
    Public Event DiagramScaleChanged()

#End Region

#Region "Properties"

#Region "Grid"

    Private _inUmlAdMode As Boolean
    Private _gridVisible As Boolean
    Private _gridLineWidth As Integer

    Public Property InUmlAdMode() As Boolean
        Get
            Return _inUmlAdMode
        End Get
        Set(ByVal value As Boolean)
            If _inUmlAdMode = value Then Return
            _inUmlAdMode = value
            Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' The Static local lives once per control instance, so every grid property and drawCanvas work
    ''' on the same Grid, which starts with all sizes empty.
    ''' </summary>
    Protected Function Grid() As Drawing.Grid
        Static sGrid As Drawing.Grid = Nothing
        If sGrid Is Nothing Then sGrid = New Drawing.Grid(Size.Empty, Size.Empty, Size.Empty)
        Return sGrid
    End Function

    Public Property GridSize() As Size
        Get
            Return Grid.Size
        End Get
        Set(ByVal value As Size)
            If Grid.Size.Equals(value) Then Return
            Grid.Size = value
            ' Snapping distance follows the grid spacing, so snapped points land on grid lines.
            Grid.SnapDistance = value
            Invalidate()
        End Set
    End Property

    Public Property GridOffset() As Size
        Get
            Return Grid.Offset
        End Get
        Set(ByVal value As Size)
            If Grid.Offset.Equals(value) Then Return
            Grid.Offset = value
            Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' Read by drawCanvas on the next paint.
    ''' </summary>
    Public Property GridVisible() As Boolean
        Get
            Return _gridVisible
        End Get
        Set(ByVal value As Boolean)
            _gridVisible = value
        End Set
    End Property

    Public Property GridLineWidth() As Integer
        Get
            Return _gridLineWidth
        End Get
        Set(ByVal value As Integer)
            _gridLineWidth = value
        End Set
    End Property

#End Region

#Region "Scale"

    ''' <summary>
    ''' Zoom is limited to 1/256 to 256 on each axis; a requested 300 is stored as 256.
    ''' </summary>
    Private Const minScale As Single = 1 / (1 << 8)
    Private Const maxScale As Single = (1 << 8)
    Private _scale As PointF

    Public Property DiagramScale() As PointF
        Get
            Return _scale
        End Get
        Set(ByVal value As PointF)
            Dim actual = New PointF(Math.Max(Math.Min(value.X, maxScale), minScale), Math.Max(Math.Min(value.Y, maxScale), minScale))
            If _scale.Equals(actual) Then Return
            ' Reading the net-space center before the scale changes, then assigning it back,
            ' shifts LeftTopAsPnml so zoom happens around the view center. Example: a 200x100 view
            ' at scale 1 with LeftTop (0,0) has center (100,50); at scale 2 the same pixel maps to
            ' (50,25), so LeftTop moves to (50,25) and the center stays (100,50).
            Dim oldViewCenter = pnmlViewCenter
            _scale = actual
            pnmlViewCenter = oldViewCenter
            Invalidate()
            RaiseEvent DiagramScaleChanged()
        End Set
    End Property

#End Region

#Region "Extensions"

    Private _extensions As ExtensionSequence
    ''' <summary>
    ''' Nothing is replaced by the empty sequence, so after any call pnmlExtensions is non-null.
    ''' </summary>
    Public Sub SetExtensions(ByVal ext As ExtensionSequence)
        _extensions = If(ext Is Nothing, ExtensionSequence.Empty(), ext)
    End Sub
    Protected ReadOnly Property pnmlExtensions() As ExtensionSequence
        Get
            Return _extensions
        End Get
    End Property

#End Region

#End Region

#Region "UserControl events"

    Private Sub myInitialize()
        ' ResizeRedraw is off; DiagramViewer_SizeChanged repaints only when the size really
        ' differs.
        SetStyle(ControlStyles.AllPaintingInWmPaint, True)
        SetStyle(ControlStyles.DoubleBuffer, True)
        SetStyle(ControlStyles.UserPaint, True)
        SetStyle(ControlStyles.ResizeRedraw, False)
    End Sub

    ''' <summary>
    ''' Claiming every key lets arrows and Tab reach this control's key events instead of moving
    ''' focus.
    ''' </summary>
    Protected Overrides Function IsInputKey(ByVal keyData As Keys) As Boolean
        Return True
    End Function

#End Region

#Region "PNML"

#Region "NET"

    ''' <summary>
    ''' One edit state per control instance, created on first call; its Selection and Net drive
    ''' painting and hit tests.
    ''' </summary>
    Public Function EditState() As PNMLEditState
        Static sEditState As New PNMLEditState
        Return sEditState
    End Function

    Protected Function SelectedObjects() As IPNMLSelection
        Return EditState().Selection
    End Function

    Protected Overridable Sub reflectNetChanged(ByVal oldNet As PNMLNet, ByVal newNet As PNMLNet)
        Invalidate()
    End Sub

    ''' <summary>
    ''' Hit-test queries go to the same painter instance that draws the net.
    ''' </summary>
    Protected Function VisibleElements(ByVal pt As Point) As IPNMLNetElementEnumerable
        Return CType(petriNetPainter, visitEPNMLAndDraw).VisibleElements(SelectedObjects(), pt)
    End Function

    Protected Function VisibleElements(ByVal rect As Rectangle) As IPNMLNetElementEnumerable
        Return CType(petriNetPainter, visitEPNMLAndDraw).VisibleElements(SelectedObjects(), rect)
    End Function

    Protected Function VisibleSupportPoint(ByVal arc As PNMLArc, ByVal pt As Point) As Integer
        Return CType(petriNetPainter, visitEPNMLAndDraw).VisibleSupportPoint(arc, pt)
    End Function

    Protected Function VisibleSegment(ByVal arc As PNMLArc, ByVal pt As Point) As Integer
        Return CType(petriNetPainter, visitEPNMLAndDraw).VisibleSegment(arc, pt)
    End Function

#End Region

#End Region

#Region "Measurement"

    ''' <summary>
    ''' Pixel to net: divide by scale, then add the top-left net point. At scale 2 and LeftTop
    ''' (10,10), pixel (40,20) becomes (30,20); pnmlToMe reverses it.
    ''' </summary>
    Protected Function meToPnml(ByVal pt As PointF) As PointF
        Return New PointF((pt.X / DiagramScale.X) + LeftTopAsPnml.X, (pt.Y / DiagramScale.Y) + LeftTopAsPnml.Y)
    End Function
    Protected Function pnmlToMe(ByVal pt As PointF) As PointF
        Return New PointF((pt.X - LeftTopAsPnml.X) * DiagramScale.X, (pt.Y - LeftTopAsPnml.Y) * DiagramScale.Y)
    End Function
    ''' <summary>
    ''' Sizes ignore LeftTopAsPnml because only positions are offset.
    ''' </summary>
    Protected Function meToPnml(ByVal sz As SizeF) As SizeF
        Return New SizeF(CType(sz.Width / DiagramScale.X, Single), CType(sz.Height / DiagramScale.Y, Single))
    End Function
    Private Function pnmlToMe(ByVal sz As SizeF) As SizeF
        Return New SizeF(CType(sz.Width * DiagramScale.X, Single), CType(sz.Height * DiagramScale.Y, Single))
    End Function
    Private Function meToPnml(ByVal rect As RectangleF) As RectangleF
        Return New RectangleF(meToPnml(rect.Location), meToPnml(rect.Size))
    End Function
    Private Function pnmlToMe(ByVal rect As RectangleF) As RectangleF
        Return New RectangleF(pnmlToMe(rect.Location), pnmlToMe(rect.Size))
    End Function
    Protected Function pnmlMousePosition() As PointF
        Return meToPnml(MathByC.ToF(PointToClient(MousePosition)))
    End Function
    ''' <summary>
    ''' The net point under the middle pixel of the client area. The setter moves LeftTopAsPnml by
    ''' the difference between the requested and current center, leaving the scale unchanged.
    ''' </summary>
    Protected Property pnmlViewCenter() As PointF
        Get
            Return meToPnml(New PointF(MathByC.Half(Width), MathByC.Half(Height)))
        End Get
        Set(ByVal value As PointF)
            Dim current = pnmlViewCenter
            LeftTopAsPnml = New PointF(LeftTopAsPnml.X + value.X - current.X, LeftTopAsPnml.Y + value.Y - current.Y)
        End Set
    End Property

#End Region

#Region "Scrolling"

    Private _autoSyncScroll As Boolean
    ''' <summary>
    ''' Until Load sets this, updateAutoScrollParameters does nothing and the scroll range is left
    ''' alone.
    ''' </summary>
    Protected Property AutoSyncScroll() As Boolean
        Get
            Return _autoSyncScroll
        End Get
        Set(ByVal value As Boolean)
            If _autoSyncScroll = value Then Return
            _autoSyncScroll = value
        End Set
    End Property

    Private _leftTopAsPnml As PointF
    Protected Property LeftTopAsPnml() As PointF
        Get
            Return _leftTopAsPnml
        End Get
        Set(ByVal value As PointF)
            If _leftTopAsPnml.Equals(value) Then Return
            _leftTopAsPnml = value
        End Set
    End Property

    Private _prevASOFLT As Size
    ''' <summary>
    ''' Turns the pixel change in scroll offset since the last call into net units. Scrolling 40
    ''' pixels right at scale 2 adds 20 to LeftTopAsPnml.X. _prevASOFLT must be kept in step, or the
    ''' next call would apply the same movement twice.
    ''' </summary>
    Private Sub updatePnmlOffset()
        Dim asoflt = autoScrollOffsetFromLeftTop
        LeftTopAsPnml = New PointF( _
            LeftTopAsPnml.X + CType(asoflt.Width - _prevASOFLT.Width, Single) / DiagramScale.X, _
            LeftTopAsPnml.Y + CType(asoflt.Height - _prevASOFLT.Height, Single) / DiagramScale.Y)
        _prevASOFLT = asoflt
    End Sub

    ''' <summary>
    ''' Makes the scrollable area the net's bounding box in pixels, padded by half the view on every
    ''' side and joined with the visible client rectangle. If content lies left of or above the
    ''' view, the union starts at a negative X or Y; for example X = -150 gives a horizontal scroll
    ''' position of 150, which keeps the current view.
    ''' </summary>
    Private Sub updateAutoScrollParameters()
        If Not AutoSyncScroll Then Return
        Dim rect = EditState().Net.ContentAsSelection.BoundingBox
        If rect.IsEmpty Then
            AutoScrollMinSize = Size.Empty
            ' With no content, the field is reset directly so the view returns to the net origin.
            _leftTopAsPnml = PointF.Empty
            Return
        End If
        Dim rectMe = pnmlToMe(MathByC.ToF(rect))
        Dim rectMeInflated = RectangleF.Inflate(rectMe, MathByC.Half(Width), MathByC.Half(Height))
        Dim unionRect = RectangleF.Union(rectMeInflated, New RectangleF(PointF.Empty, MathByC.ToF(Size)))
        Dim rectSize = Size.Round(unionRect.Size)
        Dim offset = Size.Round(New SizeF(-unionRect.X, -unionRect.Y))
        AutoScrollMinSize = rectSize
        autoScrollOffsetFromLeftTop = offset
    End Sub

    ''' <summary>
    ''' AutoScrollPosition reports negative coordinates, so the getter negates them to give a
    ''' positive distance from the top-left.
    ''' </summary>
    Private Property autoScrollOffsetFromLeftTop() As Size
        Get
            Dim asp = AutoScrollPosition
            Return New Size(0 - asp.X, 0 - asp.Y)
        End Get
        Set(ByVal value As Size)
            ' The Scroll handler is detached while the position is set, and _prevASOFLT is
            ' updated, so updatePnmlOffset does not treat this change as a user scroll and move
            ' LeftTopAsPnml again.
            RemoveHandler MyBase.Scroll, AddressOf DiagramViewer_Scroll
            AutoScrollPosition = New Point(value.Width, value.Height)
            _prevASOFLT = value
            AddHandler MyBase.Scroll, AddressOf DiagramViewer_Scroll
        End Set
    End Property

#End Region

#Region "Painting"

    ''' <summary>
    ''' Called with the Graphics already transformed to net units, so lines are drawn in net
    ''' coordinates covering exactly the visible area.
    ''' </summary>
    Private Sub drawCanvas(ByVal g As Graphics)
        If Not GridVisible Then Exit Sub
        If Grid.Size.IsEmpty Then Exit Sub
        Dim viewRect = New RectangleF( _
                        LeftTopAsPnml, _
                        meToPnml(MathByC.ToF(Size)) _
                    ) 'From m to pnml to m to discretize values
        Dim rect = Rectangle.Round(viewRect)
        Dim gridLocation = rect.Location
        gridLocation.Offset(Grid.Offset.Width, Grid.Offset.Height)
        ' Grid lines start at the snapped offset position, so each line is one grid step from the
        ' next.
        gridLocation = Grid.Snapped(gridLocation)
        Dim gridStep = Grid.Size
        Dim gridPen As New Pen(ForeColor, CInt(GridLineWidth))
        ' A non-positive step is skipped; with a step of zero the For loop would never advance.
        If gridStep.Height > 0 Then
            For i = gridLocation.Y To rect.Bottom Step CInt(gridStep.Height)
                g.DrawLine(gridPen, rect.Left, i, rect.Right, i)
            Next i
        End If
        If gridStep.Width > 0 Then
            For i = gridLocation.X To rect.Right Step CInt(gridStep.Width)
                g.DrawLine(gridPen, i, rect.Top, i, rect.Bottom)
            Next i
        End If
        gridPen.Dispose()
    End Sub

    Public Property SelectionColor() As Color

    ''' <summary>
    ''' The net is drawn first and the selection after it, so the selection appears on top. The
    ''' selection painter is created once per control with the SelectionColor in effect on its first
    ''' use.
    ''' </summary>
    Private Sub drawPetrinet(ByVal g As Graphics)
        Try
            If Features.ExperimentalMode Then
                Dim r = EditState.Net.ContentAsSelection.BoundingBox
                g.DrawRectangle(New Pen(Color.Bisque), r)
                g.DrawRectangle(New Pen(Color.Beige), Grid.Expanded(r))
            End If
            canvas.Graphics = g
            petriNetPainter.visitNet(EditState.Net)
            If Not SelectedObjects.IsEmpty Then
                Static sCanvas As New GdiPlusCanvas
                Static sNetWhiteSelector As New visitEPNMLAndDrawPetrinet(sCanvas, SelectionColor)
                sCanvas.Graphics = g
                sNetWhiteSelector.visitSelection(SelectedObjects)
            End If
        Catch ioe As InvalidOperationException

        Catch ex As Exception

            ' eat'em all
        End Try
     End Sub

    ''' <summary>
    ''' Draws the activity-diagram view from a clone of the edit state's net, using its own canvas
    ''' and visitor kept per control.
    ''' </summary>
    Private Sub drawUMLAD(ByVal g As Graphics)
        Static actWorker As New GdiPlusCanvas
        Static dummyDieUmlVisitor As New visitEPNMLAndDrawUMLActivityDiagram(actWorker)
        actWorker.Graphics = g
        With EditState.Net.Clone.ContentAsSelection
            dummyDieUmlVisitor.visitNet(.Net)
        End With
    End Sub

    Protected Sub drawActiveSelection(ByVal g As Graphics)
    End Sub

    ''' <summary>
    ''' Default command hooks: no command applies and Apply does nothing; derived viewers override
    ''' both.
    ''' </summary>
    Public Overridable Function Applies(ByVal cmdname As String) As Boolean
        Return False
    End Function

    Public Overridable Sub Apply(cmdName As String)

    End Sub

    ''' <summary>
    ''' Hidden controls are not invalidated, and the Static flag stops a call made while the base
    ''' invalidation is still running from invalidating again.
    ''' </summary>
    Protected Overridable Overloads Sub Invalidate()
        If Not Visible Then Return
        Static doInvalidate As Boolean = False
        If doInvalidate Then Return
        Try
            doInvalidate = True
            MyBase.Invalidate()
        Catch ex As Exception

        End Try
        doInvalidate = False
    End Sub

    ''' <summary>
    ''' Get the Petri net painter - do not overwrite the instance provided with this property. Although the instance members of the used painter are immutic, it is better not to overwrite this instance as the cached rendering properties are encapsulated therein.
    ''' </summary>
    ''' <value></value>
    Private ReadOnly Property petriNetPainter() As visitEPNMLAndDrawPetrinet
        Get
            ' Created once per control around the shared canvas; the hit-test methods cast this
            ' same instance.
            Static sVisitor As New visitEPNMLAndDrawPetrinet(canvas)
            Return sVisitor
        End Get
    End Property

    ''' <summary>
    ''' Put a transparent fog on for disabled drawings. This is not the true fog.
    ''' </summary>
    ''' <param name="g">The image to draw into.</param>
    Private Sub fog(ByVal g As Graphics)
        ' Each For loop adds 2 to i and Next adds 1 more, so lines in the background color fall on
        ' every third column and row.
        Dim fogPen = New Pen(BackColor)
        For i = 0 To Width
            g.DrawLine(fogPen, i, 0, i, Height)
            i += 2
        Next i
        For i = 0 To Height
            g.DrawLine(fogPen, 0, i, Width, i)
            i += 2
        Next i
        fogPen.Dispose()
    End Sub

    ''' <summary>
    ''' Derived viewers can override this to replace the contents drawn over the grid.
    ''' </summary>
    Protected Overridable Sub DrawContents(g As Graphics)
        If InUmlAdMode Then
            drawUMLAD(g)
        Else
            drawPetrinet(g)
        End If
    End Sub

    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        ' The Static flag ignores paint requests made while a paint is already running, and
        ' Finally clears it even when painting throws.
        Static doPaintCanvas As Boolean = False
        If doPaintCanvas Then Return
        doPaintCanvas = True
        Try
            doPaint(e.Graphics)
        Catch ex As Exception

            ' no error handling required here
        Finally
            doPaintCanvas = False
        End Try
    End Sub

    Private Sub doPaint(g As Graphics)
        Try
            ' The scroll range and offset are brought up to date before LeftTopAsPnml is used in
            ' the transform below.
            updateAutoScrollParameters()

            Dim gc = g.BeginContainer
            ' Translate is prepended after scale, so a net point p is drawn at (p - LeftTop) *
            ' scale, which matches pnmlToMe.
            g.ScaleTransform(DiagramScale.X, DiagramScale.Y)
            g.TranslateTransform(-LeftTopAsPnml.X, -LeftTopAsPnml.Y)
            drawCanvas(g)
            g.SmoothingMode = System.Drawing.Drawing2D.SmoothingMode.AntiAlias
            Try
                DrawContents(g)
            Catch ex As MissingMethodException
            End Try

            ' Ending the container restores the untransformed Graphics, so the fog below is drawn
            ' in client pixels.
            g.EndContainer(gc)
        Catch ex As Exception
        End Try
        If Not Enabled Then fog(g)
    End Sub

#End Region

#Region "Handlers"

    Private Sub DiagramViewer_Load(sender As Object, e As EventArgs) Handles Me.Load
        ' Enabling auto-sync here means the scroll range is first computed on the paint after
        ' load.
        AddHandler EditState.NetChanged, AddressOf reflectNetChanged
        AutoSyncScroll = True
    End Sub
    Private Sub DiagramViewer_Scroll(sender As Object, e As ScrollObservingUserControl.ScrollEventArgs) Handles MyBase.Scroll
        updatePnmlOffset()
    End Sub

    ''' <summary>
    ''' Ctrl zooms: each 120-unit notch multiplies the scale by 0.9 to the power of minus the notch
    ''' count. One notch forward gives about 1.11 (zoom in); one notch back gives 0.9.
    ''' </summary>
    Protected Overrides Sub OnMouseWheel(e As System.Windows.Forms.MouseEventArgs)
        If (ModifierKeys And Keys.Control) = Keys.Control Then
            Dim scaleIncrement As Single = 0.9F
            Dim multiplicator = CType(Math.Pow(scaleIncrement, -e.Delta / 120), Single)
            DiagramScale = New PointF(DiagramScale.X * multiplicator, DiagramScale.Y * multiplicator)
        ElseIf (ModifierKeys And Keys.Shift) = Keys.Shift Then

            ' Shift scrolls sideways by sending this message to the base window procedure once per
            ' full 120-unit notch. WParam is chosen by wheel direction. The pixel change is then
            ' applied to LeftTopAsPnml.
            Dim msg As Message
            msg.Msg = &H114
            If e.Delta > 0 Then
                msg.WParam = IntPtr.Zero
            Else
                msg.WParam = New IntPtr(1)
            End If
            For i = 1 To Math.Abs(e.Delta) \ 120

                MyBase.WndProc(msg)
            Next i
            updatePnmlOffset()

        Else
            ' Plain wheel input scrolls the base control vertically; the offset is then synced and
            ' the view repainted.
            MyBase.OnMouseWheel(e)
            updatePnmlOffset()
            Invalidate()
        End If
    End Sub

    Private Sub DiagramViewer_SizeChanged(sender As Object, e As EventArgs) Handles Me.SizeChanged
        ' Ignored until the window handle exists; afterwards it repaints only when the size
        ' differs from the last one recorded.
        If Not Created Then Return
        Static prevSize As Size = Size.Empty
        If Size.Equals(prevSize) Then Return
        Invalidate()
        prevSize = Size
    End Sub

    Private Sub DiagramViewer_VisibleChanged(sender As Object, e As EventArgs) Handles Me.VisibleChanged
        ' Focus on becoming visible lets wheel and key input reach the viewer without clicking it
        ' first.
        If Visible Then Focus()
    End Sub

    Private Sub DiagramViewer_EnabledChanged(sender As Object, e As EventArgs) Handles Me.EnabledChanged
        ' Repainting after an enabled change adds or removes the fog drawn for disabled controls.
        Invalidate()
    End Sub

#End Region

End Class

End Namespace
