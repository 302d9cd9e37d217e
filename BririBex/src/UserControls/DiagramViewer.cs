/*
 * A Windows Forms control that paints the net held in its own PNML edit state, either as a Petri
 * net with a selection overlay or, in UML activity-diagram mode, as an activity diagram. Two
 * coordinate systems meet here: view pixels and PNML units, related by DiagramScale and
 * LeftTopAsPnml (the PNML point shown at the view origin). On each paint, the scroll area is
 * resized from the net's bounding box, the Graphics is scaled and translated into PNML units, and
 * the grid is drawn before the contents. Scrolling and the mouse wheel move LeftTopAsPnml by the
 * scroll delta divided by the scale. Mouse handlers record the press point in both coordinate
 * systems and track when a press becomes a drag. Scroll syncing, the drag observer and net-change
 * forwarding are only wired up once the Load event has run.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Windows.Forms;
using PNML ;
using PNML.Collections ;
using PNMLIO ;
using PNMLUtilities ;
using Drawing ;
using PNMLImaging ;

namespace BririBex.UserControls
{
    public class DiagramViewer : UserControl
    {
        public delegate void DiagramScaleChangedEventHandler();

        /// <summary>
        /// DiagramScale clamps every assignment into this range, so setting 1000 stores 256 and
        /// setting 0.001 stores 1/256.
        /// </summary>
        private const float minScale = 1f / 256f;
        private const float maxScale = 256f;

        System.ComponentModel.Container components;

        #region control parameters
        /// <summary>
        /// When true, OnMouseMove stops passing moves to the base class once a drag has started, so
        /// MouseMove subscribers see no drag motion.
        /// </summary>
        bool _dragIsJump = false;

        
        bool _inUmlAdMode = false;
        
        /// <summary>
        /// Created on first use by Grid(); use that method rather than this field.
        /// </summary>
        Grid _Grid_gd = null;

        bool _gridVisible = false;

        int _gridLineWidth = 0;

        float _scale = 1f;

        /// <summary>
        /// Raised by the DiagramScale setter, and only when the clamped value actually differs from
        /// the current scale.
        /// </summary>
        DiagramScaleChangedEventHandler DiagramScaleChangedEvent;

        bool _autoZoom = false;

        bool _autoCenter = false;
        # region NetChanged
        //
        //  When the viewed net changes, the event NetChanged is raised
        //
        public delegate void NetChangedHandler();

        /// <summary>
        /// Invoked from reflectNetChanged after the repaint has been requested.
        /// </summary>
        protected NetChangedHandler NetChangedEvent ;
        #endregion
        /// <summary>
        /// Starts false and is set to true in the Load handler; until then
        /// updateAutoScrollParameters does nothing.
        /// </summary>
        private bool _autoSyncScroll = false;

        System.Drawing.Color _selectionColor;
        #endregion

        #region constructors
        public DiagramViewer() : base()
        {
            this._selectionColor = System.Drawing.Color.Blue;

            InitializeComponent();
            // Runs after InitializeComponent so the user-paint and double-buffer styles are in
            // force before the first paint.
            myInitialize();
        }
        #endregion

        #region initializers
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            this.SuspendLayout();
            this.DoubleBuffered = true;
            this.ForeColor = System.Drawing.SystemColors.Control;
            this.Name = "DiagramViewer";
            this.Size = new System.Drawing.Size(464, 392);
            this.Load += new System.EventHandler(this.DiagramViewer_Load);

            this.ResumeLayout(false);
            
        }

        private void myInitialize()
        {
            SetStyle(ControlStyles.AllPaintingInWmPaint, true);
            SetStyle(ControlStyles.DoubleBuffer, true);
            SetStyle(ControlStyles.UserPaint, true);
            SetStyle(ControlStyles.ResizeRedraw, true);
            ResizeRedraw = true;
        }
        /// <summary>
        /// Returning true for every key means no key is swallowed by the form for focus navigation.
        /// </summary>
        protected override bool IsInputKey(Keys keyData)
        {
            //引数keyDataを見て、入力キーかどうか調べる
            //入力キーとして使用する場合はTrueを返す
            //KeyDownイベントが発生
            return true;
        }
        public bool DragIsJump {
            get {
                return _dragIsJump;
            }
            set {
                _dragIsJump = value;
            }
        }
        #endregion

        #region diagram layout
        //--------------------
        //
        //  Diagram layout
        //
        //--------------------

        [Category("DiagramLayout")]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)]
        public bool InUmlAdMode {
            get {
                return this._inUmlAdMode;
            } set {
                // The early return avoids a repaint when the value is unchanged.
                if (this._inUmlAdMode == value) {
                    return;
                }
                _inUmlAdMode = value;
                Invalidate();
            }
        }

        /// <summary>
        /// The lazily made grid starts with an empty size, offset and snap distance; with an empty
        /// size, drawCanvas draws nothing.
        /// </summary>
        protected Grid Grid() {
            if(this._Grid_gd == null) {
                this._Grid_gd = new Grid( Size.Empty, Size.Empty, Size.Empty) ;
            }
            return this._Grid_gd ;
        }
        
        [Category("DiagramLayout")]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)]
        public Size GridSize {
            get {
                return Grid().Size ;
            }
            set {
                if (Grid().Size.Equals(value))
                {
                    return;
                }
                Grid().Size = value ;
                // The snap distance always follows the grid size, so snapping lands on drawn grid
                // lines.
                Grid().SnapDistance = value ;
                Invalidate();
            }
        }
        public Size GridOffset {
            get {
                return Grid().Offset ;
            }
            set {
                if(Grid().Offset.Equals(value) ) {
                    return ;
                }
                Grid().Offset = value ;
                Invalidate() ;
            }
        }
        [Category("DiagramLayout")]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)]
        public bool GridVisible {
            get {
                return this._gridVisible;
            }
            set {
                this._gridVisible = value ;
            }
        }
        public int GridLineWidth {
            get {
                return this._gridLineWidth ;
            }
            set {
                this._gridLineWidth = value ;
            }
        }
        public event DiagramScaleChangedEventHandler DiagramScaleChanged {
            add {
                DiagramScaleChangedEvent += value;
            }
            remove {
                DiagramScaleChangedEvent -= value;
            }
        }
        [Category("DiagramLayout")]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)]
        public float DiagramScale {
            get {
                return this._scale;
            }
            set {
                // The PNML point at the control's centre is read before the scale changes and
                // written back afterwards, so zooming keeps that point fixed. For example, at
                // scale 1 with LeftTop (0,0) in a 200x100 control the centre is (100,50); after
                // switching to scale 2 the setter moves LeftTop to (50,25), and (100,50) stays in
                // the middle.
                var clampedScale = Math.Max(Math.Min(value, maxScale), minScale);
                if (_scale.Equals(clampedScale)) {
                    return;
                }
                var c = centerAsPnml;
                _scale = clampedScale;
                centerAsPnml = c;
                Invalidate();
                if (DiagramScaleChangedEvent != null) {
                    DiagramScaleChangedEvent();
                }
            }
        }

        [Category("DiagramLayout")]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)]
        public bool AutoZoom {
            get {
                return _autoZoom;
            }
            set {
                _autoZoom = value;
                if (value) {
                    reflectAutoZoom();
                }
            }
        }
        
        /// <summary>
        /// Fits the margined bounding box into the client area using the smaller ratio. A 400x300
        /// client and a 200x50 box give ratios 2 and 6, so the scale becomes 2. An empty box resets
        /// the scale to 1, and the DiagramScale setter still clamps the result.
        /// </summary>
        private void reflectAutoZoom() {

            SizeF bb = Drawing.MathByC.ToF( EditState.Net.ContentAsSelection.BoundingBoxMargined.Size );
            if(bb.IsEmpty) {
                DiagramScale = 1f ;
                return ;
            }
            float xRatio = ClientSize.Width / bb.Width;
            float yRatio = ClientSize.Height / bb.Height;
            DiagramScale = Math.Min(xRatio, yRatio);
        }

        [Category("DiagramLayout")]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)]
        public bool AutoCenter {
            get {
                return _autoCenter;
            }
            set {
                if (AutoCenter == value) {
                    return;
                }
                _autoCenter = value;
                // AutoCenter and AutoScroll are kept opposite: centring takes over positioning, so
                // scroll bars are switched off while it is on.
                AutoScroll = !AutoCenter;
                if (AutoCenter) {
                    autoCenterPosition();
                }

            }
        }

        /// <summary>
        /// Shifts the view so the content centre sits at the control centre. Nothing happens for an
        /// empty box or when the view is already centred, which also avoids a needless Invalidate.
        /// </summary>
        private void autoCenterPosition() {
            if (!this.EditState.Net.ContentAsSelection.BoundingBoxMargined.Size.IsEmpty ) {
                Point c = this.EditState.Net.ContentAsSelection.Center ;
                if((PointF)c == centerAsPnml ) {
                    return ;
                }
                centerAsPnml = c;
                Invalidate();
            }
        }

        /// <summary>
        /// Always the same readonly instance, so the NetChanged handler attached in the Load
        /// handler stays attached; Initialize replaces its contents through ShallowlyBecome rather
        /// than swapping the object.
        /// </summary>
        protected PNMLEditState EditState {
            get {
                return _never_assign_to_this_EditState;
            }
        }
        
        private readonly PNMLEditState _never_assign_to_this_EditState = new PNMLEditState() ;

        protected IPNMLSelection Selection {
            get {
                return this.EditState.Selection ;
            }
        }

        /// <summary>
        /// A null selection resets to a fresh edit state. Otherwise a new state takes the
        /// selection's net and is cloned in. The view centre is saved before the swap and restored
        /// after it, so the view does not jump.
        /// </summary>
        public virtual void Initialize(IPNMLSelection sel) {
            //
            //  Initializes the displayed Net with an edit session.
            //  This is used to inherit edit state between diagram controls.
            //  Note that the edit session contains a document.
            //

            if (sel == null) {
                EditState.ShallowlyBecome(new PNMLEditState());
            } else {
                var pt = this.centerAsPnml;
                var newState = new PNMLEditState() ;
                newState.Net = sel.Net ;
                EditState.ShallowlyBecome (newState.Clone());
                this.centerAsPnml = pt;
                Invalidate();
            }

        }
        
        /// <summary>
        /// Hands out the selection of a clone of the edit state, not the live selection this viewer
        /// paints.
        /// </summary>
        public IPNMLSelection SelectionCopy() {
            //
            //  Returns selection as new empty document.
            //
            return EditState.Clone().Selection;
        }

        /// <summary>
        /// An id that NetByID cannot resolve leaves the current net as it is.
        /// </summary>
        public void TryFocus(string id) {
            var subnet = EditState.Net.Document.NetByID(id);
            if (subnet != null) {
                EditState.Net = subnet;
            }
        }

        
        /// <summary>
        /// The old and new nets are not used here; overrides may use them. Forwards the change to
        /// NetChanged subscribers after requesting a repaint.
        /// </summary>
        protected virtual void reflectNetChanged(IPNMLNet oldNet, IPNMLNet newNet) {
            this.Invalidate();
            if (NetChangedEvent != null) {
                NetChangedEvent() ;
            }
        }
        public event NetChangedHandler NetChanged {
            add {
                this.NetChangedEvent += value ;
            }
            remove {
                this.NetChangedEvent -= value ;
            }
        }
        /// <summary>
        /// All hit tests go to the shared painter and expect PNML coordinates, as setElemClicked
        /// passes pnmlMouseDownPoint.
        /// </summary>
        protected IPNMLEnumerable<PNMLElement> VisibleElements(Point pt) {
            return petriNetPainter.VisibleElements(Selection, pt) ;
        }
        protected IPNMLEnumerable<PNMLElement> VisibleElements(Rectangle rect) {
            return petriNetPainter.VisibleElements(Selection, rect) ;
        }
        protected int VisibleSupportPoint(PNMLArc arc, Point pt) {
            return petriNetPainter.VisibleSupportPoint(arc, pt);
        }
        protected int VisibleSegment(PNMLArc arc, Point pt) {
            return petriNetPainter.VisibleSegment(arc, pt);
        }

        /// <summary>
        /// View to PNML: divide by the scale, then add LeftTop. At scale 2 with LeftTop (10,20),
        /// view point (100,40) maps to (60,40). pnmlToMe is the exact inverse, and the size
        /// overloads only scale, with no offset.
        /// </summary>
        protected PointF meToPnml(PointF pt) {
            return new PointF( pt.X / DiagramScale + LeftTopAsPnml.X, pt.Y / DiagramScale + LeftTopAsPnml.Y);
        }
        protected Point meToPnml(Point pt) {
            // Rounds the PNML result to the nearest integer point.
            return Point.Round(meToPnml(MathByC.ToF(pt)));
        }
        protected PointF pnmlToMe(PointF pt) {
            return new PointF((pt.X - LeftTopAsPnml.X) * DiagramScale, (pt.Y - LeftTopAsPnml.Y) * DiagramScale);
        }
        protected SizeF meToPnml(SizeF sz) {
            return new SizeF(Convert.ToSingle(sz.Width / DiagramScale), Convert.ToSingle(sz.Height / DiagramScale));
        }
        private SizeF pnmlToMe(SizeF sz) {
            return new SizeF(Convert.ToSingle(sz.Width * DiagramScale), Convert.ToSingle(sz.Height * DiagramScale));
        }
        private RectangleF meToPnml(RectangleF rect) {
            return new RectangleF(meToPnml(rect.Location), meToPnml(rect.Size));
        }
        private RectangleF pnmlToMe(RectangleF rect) {
            return new RectangleF(pnmlToMe(rect.Location), pnmlToMe(rect.Size));
        }

        /// <summary>
        /// The middle is taken from the full Width and Height. The setter moves LeftTop by the
        /// difference between the wanted and the current centre, leaving the scale untouched.
        /// </summary>
        protected PointF centerAsPnml {
            get {
                return meToPnml(new PointF(MathByC.Half((float)Width), MathByC.Half((float)Height)));
            }
            set {
                var old = centerAsPnml;
                LeftTopAsPnml = new PointF(LeftTopAsPnml.X + value.X - old.X, LeftTopAsPnml.Y + value.Y - old.Y);
            }
        }
        protected bool AutoSyncScroll {
            get {
                return _autoSyncScroll;
            }
            set {
                if(_autoSyncScroll == value) {
                    return ;
                }
                _autoSyncScroll = value;
            }
        }


        /// <summary>
        /// doPaintIfRequired translates by the negative of this point after scaling, so it appears
        /// at view (0,0).
        /// </summary>
        private PointF _leftTopAsPnml = PointF.Empty ;
        public PointF LeftTopAsPnml {
            get {
                // shows up logically-left-top corner (pnml coordinates)
                // on geometric left-top corner (view coordinates)
                return _leftTopAsPnml;
            } set {
                if(_leftTopAsPnml.Equals(value)) {
                    return ;
                }
                _leftTopAsPnml = value;
            }
        }
        /// <summary>
        /// The scroll offset last seen, kept so that updatePnmlOffset applies only the change since
        /// then.
        /// </summary>
        private Size _prevASOFLT = Size.Empty ;
        private void updatePnmlOffset() {
            //
            // called from OnScroll
            // 
            var AutoOff = autoScrollOffsetFromLeftTop;
            // Pixel scroll deltas become PNML deltas through division by the scale: scrolling 30
            // pixels right at scale 2 moves LeftTop.X by 15.
            LeftTopAsPnml = new PointF(LeftTopAsPnml.X + (AutoOff.Width - _prevASOFLT.Width) / DiagramScale
                                  , LeftTopAsPnml.Y + (AutoOff.Height - _prevASOFLT.Height) / DiagramScale);
            _prevASOFLT = AutoOff;
        }
        /// <summary>
        /// Runs on every paint, and only when both AutoSyncScroll and AutoScroll are on. The
        /// content box in view units is inflated by half the control size on each side, so any
        /// content point can be scrolled to the centre. It is then unioned with the control
        /// rectangle at the origin. Example: box (-50,0,100,100) in a 200x100 control inflates to
        /// (-150,-50,300,200), and the union is (-150,-50,350,200). That gives a scroll size of
        /// 350x200 and a scroll offset of (150,50).
        /// </summary>
        private void updateAutoScrollParameters() {
            if (!AutoSyncScroll) {
                return;
            }
            if (!AutoScroll) {
                return;
            }
            var pnmlbox = EditState.Net.ContentAsSelection.BoundingBox;
            if (pnmlbox.IsEmpty) {
                AutoScrollMinSize = Size.Empty;
                // With no content the origin is written to the field directly, bypassing the
                // property's equality check.
                _leftTopAsPnml = PointF.Empty;
                return;
            }
            var meBox = pnmlToMe(MathByC.ToF(pnmlbox));

            var extCanvas =  RectangleF.Inflate(meBox, MathByC.Half((float)Width), MathByC.Half((float)Height));

            var scrollCanvas = RectangleF.Union(extCanvas, new RectangleF(PointF.Empty, MathByC.ToF(this.Size)));

            Size newScrollMin = Size.Round(scrollCanvas.Size);
            Size newLeftTop = Size.Round(new SizeF(-scrollCanvas.X, -scrollCanvas.Y));

            AutoScrollMinSize = newScrollMin;
            autoScrollOffsetFromLeftTop = newLeftTop;

        }
        private Size autoScrollOffsetFromLeftTop {
            get {
                // WinForms reports AutoScrollPosition as negative values, so negating them gives a
                // positive offset from the top left; the setter takes positive values.
                Point p = AutoScrollPosition;
                return new Size(-p.X, -AutoScrollPosition.Y);
            }
            set {
                AutoScrollPosition = new Point(value.Width, value.Height);
                // Resets the baseline so the next updatePnmlOffset measures only movement made
                // after this assignment.
                _prevASOFLT = value;
            }
        }

        #endregion

        #region Drawing

        /// <summary>
        /// Draws in PNML units, because the Graphics is already transformed. It covers the PNML
        /// rectangle visible in the control, starting from the snapped, offset origin. Each
        /// direction is skipped when its step is not positive, since a zero step would never end
        /// the loop.
        /// </summary>
        private void drawCanvas(Graphics g) {
            if (!GridVisible ) {
                return;
            }
            Size dim = Grid().Size;
            if (dim.IsEmpty) {
                return;
            }
            //!NOTE! The canvas may not be aligned exactly with all positions in a PNML document.
            //       However, the independance of the canvas size and scale from the grid size is important.
            Rectangle rect = Rectangle.Round(new RectangleF(LeftTopAsPnml, meToPnml(MathByC.ToF(this.Size)))); ////this yields incorrect canvas when diagram not AutoScaled
            Point start = rect.Location ;
            start.Offset(Grid().Offset.Width, Grid().Offset.Height);
            start = Grid().Snapped(start);
            Size delta = Grid().Size;
            // In GDI+ a pen width of 0 draws the thinnest possible line whatever the scale
            // transform.
            Pen p = new Pen(this.ForeColor, GridLineWidth );
            if(delta.Height > 0) {
                for (int y = start.Y; y <= rect.Bottom; y += delta.Height) {
                    g.DrawLine(p, rect.Left, y, rect.Right, y);
                }
            }
            if (delta.Width > 0) {
                for (int x = start.X; x <= rect.Right; x += delta.Width) {
                    g.DrawLine(p, x, rect.Top, x, rect.Bottom);
                }
            }
            p.Dispose();
        }

        public System.Drawing.Color SelectionColor {
            get {
                return this._selectionColor;
            } set {
                this._selectionColor = value;
            }
        }
        
        private GdiPlusCanvas _canvas = new GdiPlusCanvas();
        /// <summary>
        /// The net is painted through petriNetPainter, which draws on _canvas, so _canvas must
        /// receive this paint's Graphics first. A non-empty selection is then drawn over it by a
        /// second painter in SelectionColor. Any exception ends this paint's drawing without
        /// leaving the method.
        /// </summary>
        private void drawPetrinet(Graphics g) {
            try  {
                // In experimental mode, outlines the content bounding box and its grid-expanded
                // box for inspection.
                if( PNMLUtilities.Features.ExperimentalMode ) {
                    var bb = this.EditState.Net.ContentAsSelection.BoundingBox ;
                    g.DrawRectangle(new System.Drawing.Pen(Color.Bisque),bb);
                    g.DrawRectangle(new System.Drawing.Pen(Color.Beige),Grid().Expanded(bb));
                }
                _canvas.Graphics = g;
                petriNetPainter.visitNet(EditState.Net);

                if(!(Selection.IsEmpty)) {
                    this._drawPetrinet_canvas.Graphics = g ;
                    var g2 = new visitEPNMLAndDrawPetrinet(this._drawPetrinet_canvas, SelectionColor);
                    g2.visitSelection(Selection);
                }
            }catch(System.InvalidOperationException ) {
                return;
            }catch(Exception ) {
                return;
            }
        }
        private visitEPNMLAndDrawUMLActivityDiagram _drawUMLAD_umlAdPainter = null ;
        private GdiPlusCanvas _drawPetrinet_canvas = new GdiPlusCanvas();
        private GdiPlusCanvas _drawUMLAD_canvas = new GdiPlusCanvas();

        /// <summary>
        /// Paints a clone of the net, leaving the edit state untouched. The activity-diagram
        /// painter is built once on _drawUMLAD_canvas and reused, so only the canvas Graphics is
        /// refreshed per paint.
        /// </summary>
        private void drawUMLAD(Graphics g) {
            _drawUMLAD_canvas.Graphics = g;
            IPNMLNet net = EditState.Net.Clone();
            IPNMLSelection sel = net.ContentAsSelection ;
            if(_drawUMLAD_umlAdPainter== null) {
                _drawUMLAD_umlAdPainter = new visitEPNMLAndDrawUMLActivityDiagram( _drawUMLAD_canvas);
            }
            _drawUMLAD_umlAdPainter.visitNet( sel.Net);
        }
        #endregion

        #region ScrollBar


        /// <summary>
        /// Repaints only on a real change; AutoCenter drives this property as well.
        /// </summary>
        public override bool AutoScroll {
            get {
                return base.AutoScroll;
            }
            set {
                if(base.AutoScroll == value) {
                    return ;
                }
                base.AutoScroll = value ;
                Invalidate();
            }
        }


        #endregion
        #region menu exec
        /// <summary>
        /// Command hooks for menus; the base viewer handles no command, and subclasses override
        /// both.
        /// </summary>
        public virtual bool Applies(string cmdname) {
            return false ;
        }
        public virtual void Apply(string cmdName) {
        }

        #endregion

        #region input handlers

        private Point _mouseDownPoint = new Point();

        /// <summary>
        /// The press point in view pixels, as given by the mouse event.
        /// </summary>
        protected Point mouseDownPoint {
            get {
                return this._mouseDownPoint;
            }
        }

        private Point _pnmlMouseDownPoint = new Point();

        /// <summary>
        /// The press point converted to PNML units at press time, so later zooming does not change
        /// it.
        /// </summary>
        protected Point pnmlMouseDownPoint {
            get {
                return this._pnmlMouseDownPoint;
            }
        }

        private Point _pnmlMousePoint = new Point();
        /// <summary>
        /// The current pointer position in PNML units, refreshed by the mouse and drag handlers.
        /// </summary>
        protected Point pnmlMousePoint {
            get {
                return this._pnmlMousePoint;
            }
        }
        private void setPnmlMousePoint(Point pt) {
            this._pnmlMousePoint = meToPnml(pt);
        }

        protected PNMLElement _elemClicked = null;


        /// <summary>
        /// Keeps only the first element that the painter reports under the PNML press point, or
        /// null when there is none.
        /// </summary>
        protected void setElemClicked() {
            this._elemClicked = null;
            foreach (PNMLElement e in  VisibleElements(pnmlMouseDownPoint)) {
                //evaluate at first only.
                this._elemClicked = e;
                break;
            }
        }

        protected void clearElemClicked() {
            this._elemClicked = null;
        }
        /// <summary>
        /// Forgets the remembered element when its container is no longer the net of the current
        /// selection.
        /// </summary>
        protected PNMLElement elemClicked { get {
            if(_elemClicked!=null && _elemClicked.Container != Selection.Net ) {
                _elemClicked = null ;
            }
            return _elemClicked;
        } }

        /// <summary>
        /// A rectangle of the system drag size centred on the press point. A DragSize of 4x4
        /// pressed at (100,100) gives (98,98,4,4); movement inside it is not a drag.
        /// </summary>
        private Rectangle _noDragZone = Rectangle.Empty;

        protected override void OnMouseDown(MouseEventArgs e) {
            base.OnMouseDown(e);
            this._mouseDownPoint = e.Location;
            setPnmlMousePoint(_mouseDownPoint);
            this._pnmlMouseDownPoint = this.pnmlMousePoint;
            var dragsz = SystemInformation.DragSize;
            this._noDragZone = new Rectangle(
                new Point(e.X - dragsz.Width / 2, e.Y - dragsz.Height / 2), dragsz);
            setElemClicked();

        }
        protected readonly BooleanObservable dragging = new BooleanObservable(false);

        /// <summary>
        /// A drag begins once a button is held and the pointer leaves the no-drag zone. Because the
        /// zone is emptied when dragging ends, each new drag needs a fresh press.
        /// </summary>
        protected override void OnMouseMove(MouseEventArgs e) {
            setPnmlMousePoint(e.Location);
            if ((e.Button != 0)                 // captured
                && !this._noDragZone.IsEmpty    // current position is determined
                && !this._noDragZone.Contains(e.Location) // current position is out of no-drag zone
                && !dragging.Value ) {
                dragging.Value = true;
            }
            if( DragIsJump && dragging.Value ) {
                return ;
            }
            base.OnMouseMove(e);
        }
        protected override void OnMouseUp(MouseEventArgs e) {
            setPnmlMousePoint(e.Location);
            // The base handler runs first, so MouseUp subscribers still see dragging as true
            // before it is cleared.
            base.OnMouseUp (e);
            if (dragging.Value ) {
                dragging.Value = false;
            }
        }

        /// <summary>
        /// Registered on the dragging observable in the Load handler.
        /// </summary>
        private void onDraggingChanged() {
            //
            //  Delegated from dragging variable.
            //
            if (!dragging.Value) {
                this._noDragZone = Rectangle.Empty;
            }
        }

        protected override void OnDragEnter(DragEventArgs e) {
            // Drag events carry screen coordinates, so they are converted to client pixels before
            // being mapped to PNML.
            setPnmlMousePoint(PointToClient(new Point(e.X, e.Y)));
            base.OnDragEnter(e);
        }
        protected override void OnDragOver(DragEventArgs e) {
            setPnmlMousePoint(PointToClient(new Point(e.X, e.Y)));
            base.OnDragOver(e);
        }
        protected override void OnDragDrop(DragEventArgs e) {
            setPnmlMousePoint(PointToClient(new Point(e.X, e.Y)));
            base.OnDragDrop(e);
        }
        protected override void OnDragLeave(EventArgs e) {
            // Point.Empty is view (0,0), so on leave pnmlMousePoint becomes LeftTopAsPnml rounded.
            setPnmlMousePoint(Point.Empty);
            base.OnDragLeave(e);
        }

        /// <summary>
        /// A re-entrancy guard. Auto zoom and auto centre call Invalidate themselves, which raises
        /// OnInvalidated again at once; the flag makes those nested calls return.
        /// </summary>
        bool _Invalidate_invalidating = false ;
        protected override void OnInvalidated(InvalidateEventArgs e) {
            //
            //  Called when invalidated immediately after OnSizeChanged.
            //
            if(_Invalidate_invalidating) {
                return ;
            }
            _Invalidate_invalidating = true;
            if (AutoZoom) {
                reflectAutoZoom();
            }
            if (AutoCenter) {
                autoCenterPosition();
            }
            try {
                base.OnInvalidated(e);
            }catch(Exception) {
            }
            _Invalidate_invalidating = false;
        }
        /// <summary>
        /// Built lazily on _canvas; used for both painting and hit testing.
        /// </summary>
        private visitEPNMLAndDrawPetrinet _petriNetPainter_pnp = null ;
        private visitEPNMLAndDrawPetrinet petriNetPainter {
            get {
                if(_petriNetPainter_pnp == null ) {
                    _petriNetPainter_pnp = new visitEPNMLAndDrawPetrinet(_canvas);
                }
                return _petriNetPainter_pnp;
            }
        }

        /// <summary>
        /// Draws background-coloured lines every 3 pixels in both directions over the whole
        /// control, dimming the picture while it is disabled.
        /// </summary>
        private void fog(Graphics g) {
            Pen p = new Pen(this.BackColor);
            //  interpret this.Width as width of horizontal scroll bar because of malfunction of ClientRectangle
            //  when vertical scroll bar appears.
            int i = 0 ;
            for (i = 0; i <= this.Width; i += 3) {
                g.DrawLine(p, i, 0, i, this.Height);
            }
            for (i = 0; i <= this.Height; i += 3) {
                g.DrawLine(p, 0, i, this.Width, i);
            }
            p.Dispose();
        }


        /// <summary>
        /// Set while a paint is running, so a nested OnPaint skips drawing but still calls the base
        /// class.
        /// </summary>
        private bool _OnPaint_painting = false;

        /// <summary>
        /// Receives a Graphics already scaled and translated into PNML units; overrides draw in
        /// those units.
        /// </summary>
        protected virtual void DrawContents(Graphics g) {
            if (InUmlAdMode) {
                drawUMLAD(g);

            } else {

                drawPetrinet(g);

            }

        }

        protected override void OnPaint(PaintEventArgs e) {
            if(!_OnPaint_painting) {
                _OnPaint_painting = true;
                try {
                    // never inherit using (...){}: ,as drawing contents always have significant code.
                    doPaintIfRequired(e.Graphics);
                }catch(Exception ) {
                }finally {
                    _OnPaint_painting = false;
                }
            }
            // Always reached, so Paint subscribers run even when drawing failed or was skipped.
            base.OnPaint(e);
        }

        /// <summary>
        /// The scroll parameters are updated first because they can reset LeftTopAsPnml. Scaling
        /// before translating makes the translation work in PNML units, so a device point equals (p
        /// - LeftTop) * scale, which matches pnmlToMe. Any MissingMethodException from the contents
        /// is ignored, so the container is still closed. The fog is drawn after the container ends,
        /// in plain view pixels.
        /// </summary>
        private void doPaintIfRequired(Graphics g) {
            if (!this.Visible ) {
                return;
            }
            try {
                updateAutoScrollParameters();

                GraphicsContainer csave = g.BeginContainer();
                g.ScaleTransform(DiagramScale, DiagramScale);
                g.TranslateTransform(-LeftTopAsPnml.X, -LeftTopAsPnml.Y);
                drawCanvas(g);
                try {
                    DrawContents(g);
                }catch(System.MissingMethodException ) {
                }
                g.EndContainer(csave);
            }catch(Exception ) {
                // exception should not be passed

            }

            if (!Enabled) {
                fog(g);
            }
        }

        #endregion

        #region events
        /// <summary>
        /// Attaches the drag observer and the net-change forwarding. It then enables scroll
        /// syncing, so the paints that follow size the scroll area.
        /// </summary>
        private void DiagramViewer_Load(object sender, EventArgs e) {
            dragging.AddObserver(onDraggingChanged);
            EditState.NetChanged += this.reflectNetChanged ;
            AutoSyncScroll = true ;
        }
        protected override void OnScroll(ScrollEventArgs se) {
            updatePnmlOffset();
            base.OnScroll(se);
        }
        protected static bool modifiersAre(Keys k) {
            // True when all of k's modifier bits are held; extra modifiers are allowed, so with
            // Ctrl+Shift held the Ctrl branch wins.
            return k == (k & Control.ModifierKeys);
        }
        protected override void OnMouseWheel(MouseEventArgs e) {
            if (modifiersAre(Keys.Control)) {
                // One notch up (Delta 120) gives 0.9^-1, about 1.11, which zooms in; one notch
                // down gives 0.9. Two notches up give about 1.23.
                var factor = Convert.ToSingle(Math.Pow(0.9, (-Convert.ToSingle(e.Delta) / 120f)));
                DiagramScale *= factor;
            } else if (modifiersAre(Keys.Shift)) {
                // The base wheel handler scrolls vertically when a vertical scroll bar exists.
                // Hiding it for the call makes Shift+wheel scroll horizontally, and finally
                // restores it even if the call throws.
                if (VScroll) {
                    try {
                        VScroll = false;
                        base.OnMouseWheel(e);
                    } finally {
                        VScroll = true;
                    }
                } else {
                    base.OnMouseWheel(e);
                }
            } else {
                base.OnMouseWheel(e);
            }
            // Every wheel action, including a zoom, resyncs LeftTop with the scroll offset and
            // repaints.
            updatePnmlOffset();
            Invalidate();
        }

        protected override void OnVisibleChanged(System.EventArgs e) {
            base.OnVisibleChanged(e);
            if(this.Visible) {
                // Taking focus when shown lets key input reach the control straight away.
                this.Focus() ;
            }
        }
        protected override void OnEnabledChanged(System.EventArgs e) {
            base.OnEnabledChanged(e);
            // Repaints so the fog is added or removed.
            this.Invalidate();
        }

        #endregion

    }
}
