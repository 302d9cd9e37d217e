/*
 * An editable Petri-net diagram control built on DiagramViewer. It turns named commands into file,
 * clipboard, undo and net-editing operations, turns mouse, keyboard and drag-and-drop input into
 * selection changes and moves, and fills its two context menus from the same command names.
 * Applies(cmdName) decides whether a command is offered, and Apply(cmdName) runs it. Apart from
 * file, clipboard and undo commands, every command records an undo point, runs, auto-adjusts the
 * selection according to the settings and notifies listeners. EditState, the lazily built undo
 * manager and the drag fields are shared by all handlers. _netEditor and the menu bindings are
 * created only in the Load handler, so commands that fall through to the editor need Load to have
 * run first.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Windows.Forms;
using PNML;
using PNML.Collections;

using PNMLUtilities;
using PNMLModifiers;

using Velvonix.Globals;
using PNMLProperties;
using PNMLManagers;


using Drawing;
using RectangleHit = Drawing.HitTesting.RectangleHit;

using PNMLImaging;
using BririBex;

using YasForms;
using BririBex.UserControls;
using General = Velvonix.Globals.General;
using Utilities = BririBex.Utilities;

namespace Velvonix.UserControls
{
    public sealed partial class DiagramEditor : DiagramViewer
    {
        /// <summary>
        /// data for opening
        /// </summary>
        private string _nextFileToOpen = "";

        /// <summary>
        /// Created together with the control and exposed through roleEditor and roleAssigner.
        /// Applies and Apply forward "edit roles" and "assign roles" to these instances along with
        /// the current Selection.
        /// </summary>
        private RoleEditor _roleEditor_result = new RoleEditor();
        private RoleAssigner _roleAssigner_result = new RoleAssigner();



        #region initialization
        /// <summary>
        /// The designer-built menus and components must exist before myInitialize sets their
        /// visibility. Creating the net editor and binding the menu commands are left to the Load
        /// event.
        /// </summary>
        public DiagramEditor()
        {
            this.InitializeComponent();
            this.myInitialize();
        }

        /// <summary>
        /// make con figurations that are not called directly by the user.
        /// </summary>
        private void myInitialize()
        {
            // Runs once, during construction; the setting is read here and nowhere else in this
            // class.
            refreshExperimentalOptionDependencies();
        }

        /// <summary>
        /// Shows or hides the menu items that are only offered
        /// as experimental options.
        /// </summary>
        private void refreshExperimentalOptionDependencies()
        {
            // The net menu and the element menu each have a property-grid item, and both follow
            // this one setting.
            bool new_value = General.Settings.OfferingExperimentalOptions;
            miPropertyGridElement.Visible = new_value;
            miPropertyGridNet.Visible = new_value;
        }
        #endregion initialization

        /// <summary>
        /// Records the current edit state with the undo manager before the base viewer takes over
        /// the new selection, so that switching selections can be undone like any other edit.
        /// </summary>
        public override void Initialize(IPNMLSelection sel)
        {
            editUndoer.ToUndo();
            base.Initialize(sel);
        }

        #region private operations

        /// <summary>
        /// Opens a Petri net / workflow in PNML format.
        /// </summary>
        /// <param name="alwaysAskFilename"> indicates whether to proceed to save without asking for the
        /// filename, or to ask anyway.</param>
        /// <param name="useImport">uses the importer instead of the PNML opener.</param>
        private void openPNML(bool alwaysAskFilename, bool useImport)
        {
            // Ends here when the user cancels the save prompt or the save fails, so unsaved
            // changes are never discarded without the user agreeing.
            if (!this.offerToSaveIfUnsaved()) return; 
            // With no pending file name, the current document's own path is used. This makes
            // "reopen", which passes alwaysAskFilename = false, reload the file that is already
            // open.
            if (_nextFileToOpen == "") _nextFileToOpen = EditState.Net.Document.FilePath;
            PNMLDocument newNet;
            // The import path ignores _nextFileToOpen and gives the importer an empty name.
            if (useImport) newNet = cPnmlImporter.Open("", true, true);
            else newNet = cPnmlOpener.Open(_nextFileToOpen, alwaysAskFilename, true);
            // A null document, returned when nothing is opened, leaves the current net untouched;
            // see trySetOpenDocument.
            trySetOpenDocument(newNet);
        }

        /// <summary>
        /// Swaps the edited net for a newly opened or newly created document. The undo history is
        /// cleared before the swap because its snapshots belong to the previous document. Listeners
        /// are then notified, and the view is centred on the new document.
        /// </summary>
        private void trySetOpenDocument(PNMLDocument newDoc)
        {
            if (newDoc == null) return;

            editUndoer.Clear();

            EditState.Net = newDoc;
            this.reflectNetContentChanged();
            this.centerOn(newDoc.Center);
        }

        /// <summary>
        /// Saves a Petri net / workflow in PNML format.
        /// </summary>
        /// <param name="alwaysAskFilename"> indicates whether to proceed to save without asking for the
        /// filename, or to ask anyway.</param>
        private bool savePNML(bool alwaysAskFilename)
        {
            // The path is kept so that a name chosen in the save dialog can be detected
            // afterwards.
            string oldfile = EditState.Net.Document.FilePath;
            cPnmlSaver.AlwaysAskFilename = alwaysAskFilename;
            
            PNMLDocument savedDoc = EditState.Net.Document;

            // The whole document is wrapped as a selection. When the saver reports false, the undo
            // history stays as it is, so the model still counts as unsaved.
            if (!cPnmlSaver.Save(new PNMLSelection(savedDoc))) return false;

            // Clearing the undo history is what marks the model as saved, because `unsaved` simply
            // reads CanUndo.
            editUndoer.Clear();
            // The file path listeners are told only when the save went to a different file.
            if (savedDoc.FilePath != oldfile)
            {
                EditState.Net.Document.FilePath = savedDoc.FilePath;
                reflectFilepathChanged();
            }            
            return true;
        }

        /// <summary>
        /// Asks the user whether to save the present model first,
        /// if it has changed.
        /// </summary>
        /// <returns>false if the user cancels or the saving fails.</returns>
        private bool offerToSaveIfUnsaved()
        {
            // Answers true at once when there are no changes. Otherwise the user chooses: Yes
            // saves without forcing a file-name prompt and returns the save result, No returns
            // true and discards nothing, and Cancel or closing the box returns false.
            if (!unsaved) return true;
            switch (MessageBox.Show("The present model has changed.  Do you want to save it first?",
                "Save first?", MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question))
            {
                case DialogResult.Yes: return savePNML(false);
                case DialogResult.No: return true;
                default: return false;
            }
        }

        /// <summary>
        /// Tells whether there are changes that can be undone.
        /// </summary>
        private bool unsaved
        {
            // Every editing path records an undo point, and saving, opening or creating a document
            // clears the history. "Can undo" therefore stands for "changed since the last save or
            // open".
            get { return editUndoer.CanUndo; }
        }

        /// <summary>
        /// Sets the filename of the file to be opened with the "open file"
        /// command.
        /// </summary>
        /// <param name="filename"> name of file to be opened.  it has
        /// to be a valid file name.</param>
        public void SetNextFileToOpen(string filename)
        {
            // Read only by open and reopen. The value is not reset after opening, so later opens
            // start from the same name.
            _nextFileToOpen = filename;
        }

        /// <summary>
        /// Export the present net to an alien format.
        /// </summary>
        private bool exportNonPNML()
        {
            // Hands the exporter the current selection, while "save as nonyasper" in Apply passes
            // an emptied clone instead.
            return cPnmlExporter.Save(EditState.Selection);
        }

        /// <summary>
        /// Raised by reflectFilepathChanged with the document's current file path. That happens
        /// after every content notification and after a save to a new path.
        /// </summary>
        public event FilepathChangedEventHandler FilepathChanged
        {
            add { FilepathChangedEvent += value; }
            remove { FilepathChangedEvent -= value; }
        }
        public delegate void FilepathChangedEventHandler(string filePath);
        /// <summary>
        /// Backing delegate for FilepathChanged; it is null while nobody is subscribed.
        /// </summary>
        private FilepathChangedEventHandler FilepathChangedEvent;

        /// <summary>
        /// Creates a new Petri net.
        /// </summary>
        private void newNet() {
            // The user may first save or cancel; after that, an empty document replaces the
            // current one and the undo history is cleared.
            if (!offerToSaveIfUnsaved()) return;
            trySetOpenDocument(new PNMLDocument());
        }

        /// <summary>
        /// changes the center point into the point
        /// </summary>
        /// <param name="p"></param>
        private void centerOn(Point p)
        {
            // Converts the integer net point to the floating-point centre the viewer keeps in net
            // coordinates.
            centerAsPnml = p.ToF();
        }

        /// <summary>
        /// Tells the menus whether a command name is currently usable. File commands are always
        /// available. The rest depend on the document, the selection, the clipboard or the undo
        /// state, and any name not listed goes to _netEditor. That editor exists only after the
        /// Load handler has run initializeNetManagement.
        /// </summary>
        public override bool Applies(string cmdName)
        {
            switch (cmdName)
            {
                case "new":
                case "open":
                case "reopen":
                case "import":
                case "save":
                case "resave":
                    return true;

                // As the writer writes several nets: for a document of two pages or more and nothing else.
                case "multisave":
                case "remultisave":
                    // Example: a document made only of pages, with two pages, gives true; with a
                    // single page it gives false.
                    return PNMLIO.PNMLIO.ConsistsOfPages(EditState.Net.Document) && EditState.Net.Document.page.Count > 1;

                // Offered only while there is undo history, which is the same test `unsaved` uses.
                case "save unsaved": return unsaved;

                case "save as image":
                case "export":
                case "find":
                case "copy as bitmap image":
                case "copy as EMF image":
                    return !EditState.Net.IsEmpty;

                case "cut":
                case "copy":
                    return !EditState.Selection.IsEmpty;

                case "paste":
                case "paste here":
                    // The clipboard is read again on every query. A clipboard document with no
                    // content counts as nothing to paste.
                    PNMLDocument toPaste = CopyPaste.PNMLDocumentToPaste();
                    return toPaste != null && !toPaste.IsEmpty;

                case "center":
                    // Offered only when MathByC.Within does not accept the rounded current view
                    // centre as matching the net's centre.
                    return !MathByC.Within(EditState.Net.Center, Point.Round(centerAsPnml));

                case "center here":
                case "move center here":
                    return !EditState.Net.IsEmpty;

                case "edit roles": return roleEditor.Applies(this.Selection);
                case "assign roles": return roleAssigner.Applies(this.Selection);

                case "undo":
                case "undo all":
                    return editUndoer.CanUndo;
                case "redo":
                case "redo all":
                    return editUndoer.CanRedo;

                // All editing commands, such as "delete", "add point" or "murata rules", are
                // judged by the editor against the current Selection.
                default: return _netEditor.Of(cmdName).Applies(this.Selection);
            }
        }

        /// <summary>
        /// Runs in two phases. The first switch handles commands that do not go through net
        /// modifiers. Those that break leave `persistent` true, so they only notify listeners and
        /// record no undo point. Image and copy commands return without even notifying. Any other
        /// name sets `persistent` to false and falls to the second switch. There an undo point is
        /// recorded, the command runs, the selection is auto-adjusted and listeners are notified.
        /// </summary>
        public override void Apply(string cmdName)
        {
            bool persistent = true;
            switch (cmdName)
            {
                case "new": newNet(); break;
                case "open": openPNML(true, false); break;
                case "reopen": openPNML(false, false); break;
                case "import": openPNML(true, true); break;
                case "save": savePNML(true); break;
                case "resave": savePNML(false); break;
                // The flag is set on the document before saving. "multisave" always asks for a
                // file name, while "remultisave" may reuse the current one.
                case "multisave": EditState.Net.Document.TryToWriteAsMultipleNets = true; savePNML(true); break;
                case "remultisave": EditState.Net.Document.TryToWriteAsMultipleNets = true; savePNML(false); break;

                // Cancel keeps the history. Both a successful Yes and a No clear the history, so
                // after No the model counts as saved even though it was not written.
                case "save unsaved": if (!offerToSaveIfUnsaved()) break;
                    editUndoer.Clear(); break;

                case "export": exportNonPNML(); break;
                // A clone of the selection is cleared, giving an empty selection over the same
                // net, and that is what the image exporter receives. The image scale comes from
                // the settings on every call.
                case "save as image": IPNMLSelection selToPaint = EditState.Selection.Clone(); selToPaint.Clear();
                    cPnmlImageExporter.Scale = Convert.ToSingle(General.Settings.exportedBitmapScale.Value);
                    cPnmlImageExporter.Save(selToPaint, InUmlAdMode);
                    return;
                case "save as nonyasper": IPNMLSelection selToPaint2 = EditState.Selection.Clone(); selToPaint2.Clear();
                    cPnmlExporter.Save(selToPaint2);
                    return;

                case "find": this.searchElementOnCriterion(); break;

                case "copy":

                    // Copying changes nothing, so it returns without an undo point or a
                    // notification.
                    cPnmlCopyPaster.Copy(this.EditState.Selection.AsDocument);
                    return;

                case "copy as bitmap image":
                    cPnmlCopyPaster.Scale = Convert.ToSingle(General.Settings.exportedBitmapScale.Value);
                    cPnmlCopyPaster.CopyAsImage(this.EditState.Net, this.InUmlAdMode);
                    return;

                case "copy as EMF image":
                    cPnmlCopyPaster.Scale = Convert.ToSingle(General.Settings.exportedBitmapScale.Value);
                    // myHandle is passed as a method rather than a value, so the control's window
                    // handle is read only when the copier calls it.
                    cPnmlCopyPaster.CopyAsEmf(this.EditState.Net, this.InUmlAdMode, myHandle);
                    return;

                case "undo": editUndoer.Undo(); break;
                case "undo all": editUndoer.UndoAll(); break;
                case "redo": editUndoer.Redo(); break;
                case "redo all": editUndoer.RedoAll(); break;
                // Marks the command as a net modification to be handled by the second switch.
                default: persistent = false; break;
            }
            if (persistent)
            {
                reflectNetContentChanged();
                return;
            }

            // Snapshot taken before any modification, so a single Undo reverses the whole command.
            editUndoer.ToUndo();
            switch (cmdName)
            {
                case "center": centerOn(this.EditState.Net.Center); break;
                case "center here": centerOn(this.pnmlMouseDownPoint); break;

                // A cut is a copy followed by a nested Apply("delete"). The nested call records
                // its own undo point, auto-adjusts and notifies, so this case returns instead of
                // doing those steps a second time.
                case "cut":
                    cPnmlCopyPaster.Copy(this.EditState.Selection.AsDocument);
                    this.Apply("delete");
                        return;
                // "paste" lands at the rounded centre of the view, while "paste here" uses the
                // last mouse-down point in net coordinates.
                case "paste": pasteDocAt(CopyPaste.PNMLDocumentToPaste(), Point.Round(this.centerAsPnml)); break;
                case "paste here": pasteDocAt(CopyPaste.PNMLDocumentToPaste(), this.pnmlMouseDownPoint); break;

                case "edit roles": this.roleEditor.Apply(this.Selection); break;
                case "assign roles": this.roleAssigner.Apply(this.Selection); break;

                default: _netEditor.Of(cmdName).Apply(this.Selection); break;
            }
            // Every modifying command except "unoverlap" is followed by the automatic adjustments
            // chosen in the settings.
            if (cmdName != "unoverlap") autoAdjustSelection();
            reflectNetContentChanged();
        }
         
        /// <summary>
        /// Supplies the window handle at the moment it is requested.
        /// </summary>
        private IntPtr myHandle()
        {
            return this.Handle;
        }

        /// <summary> role editor </summary>
        private IPNMLModifier roleEditor { get { return _roleEditor_result; } }

        /// <summary> role assigner </summary>
        private IPNMLModifier roleAssigner { get { return _roleAssigner_result; } }
        #endregion private operations

        #region Dragging
        /// <summary>
        /// Drag state. _draggingToSelect is true while a selection rectangle is being drawn.
        /// _draggingMode records the selection-box handle where the drag began, with AtCenter
        /// meaning a plain move. The two points are the rectangle's corners in net coordinates.
        /// </summary>
        bool _draggingToSelect;
        RectangleHit _draggingMode;
        Point _selectionStartPoint, _selectionPresentPoint;

        /// <summary>
        /// true while content dragged in from outside is being dropped.
        /// </summary>
        private bool _dragDroppingContent;

        /// <summary>
        /// Net keeping copies of the selection at the start of dragging.
        /// </summary>
        private readonly PNMLDocument _forMove_dummyNetForCopies = new PNMLDocument();

        /// <summary>
        /// Maps the selected elements to their copies at the start of dragging.
        /// </summary>
        private PNMLBijection<PNMLElement, PNMLElement> _forMove_selectionAtDragStart;


        /// <summary>
        /// Indexes the support point clicked, just after the mouse is
        /// clicked. Else it is zero.
        /// </summary>
        private int _supportPointSelected;

        /// <summary>
        /// Sets index of support point clicked.
        /// </summary>
        private void setSupportPointSelected()
        {
            // Anything other than an arc gives 0. For an arc, the index comes from the support
            // point visible at the mouse-down point. moveTo treats only indices above 0 as a
            // dragged point.
            PNMLArc clickedArc = this.elemClicked as PNMLArc;
            if (clickedArc == null) _supportPointSelected = 0;
            else
            _supportPointSelected = this.VisibleSupportPoint(clickedArc, this.pnmlMouseDownPoint);

        }


        /// <summary>
        /// Returns value supportPointSelected() if arc is
        /// the one clicked at the beginning of dragging.
        /// Else it returns zero.
        /// </summary>
        /// <returns></returns>
        private int supportPointSelected(PNMLArc arc)
        {
            // The stored index only applies to the arc that was clicked, so every other arc gets
            // 0.
            if (this.elemClicked == arc) return supportPointSelected();

            return 0;
        }

        /// <summary>
        /// Sets supportPointSelected ();
        /// </summary>
        private int supportPointSelected()
        {
            // Also returns 0 when the clicked element is no longer an arc, so an index left over
            // from an earlier click is never used.
            if (!(this.elemClicked is PNMLArc)) return 0;

            return _supportPointSelected;

        }

        /// <summary>
        /// Reacts to the start and the end of dragging.
        /// </summary>
        private void onDraggingChanged()
        {
            // Observer of the dragging flag, registered in the Load handler. Scroll syncing is off
            // while dragging. Drags of external content are handled by the drag-and-drop
            // overrides, so this returns early for them. When a drag ends, the selection is
            // auto-adjusted and listeners notified only if something is selected, and the mode is
            // reset.
            AutoSyncScroll = !dragging.Value;
            if (_dragDroppingContent) return;
            if (dragging.Value)
            {
                onDraggingStart();
                this.Invalidate();
                return;
            }
            if (!Selection.IsEmpty)
            {
                autoAdjustSelection();
                reflectNetContentChanged();
            }
            _draggingMode = RectangleHit.None;
        }

        /// <summary>
        /// Offset of a point from the point where the mouse went down.
        /// </summary>
        private PointF draggingOffset(PointF pt)
        {
            // Works in device coordinates and is relative to where the mouse went down. Example:
            // down at (10,20) and now at (40,5) gives (30,-15). The caller divides the result by
            // DiagramScale.
            return new PointF(pt.X - mouseDownPoint.X, pt.Y - mouseDownPoint.Y);
        }

        /// <summary>
        /// The rectangle spanned while dragging to select.
        /// </summary>
        private Rectangle selectionRectangle
        {
            get
            {
                // Orders the corners so the rectangle is valid in any drag direction. Example:
                // start (50,80) and present (20,100) give a rectangle at (20,80) of size 30 by 20.
                Point topLeft = new Point(Math.Min(_selectionStartPoint.X, _selectionPresentPoint.X),
                    Math.Min(_selectionStartPoint.Y, _selectionPresentPoint.Y));
                Point bottomRight = new Point(Math.Max(_selectionStartPoint.X, _selectionPresentPoint.X),
                    Math.Max(_selectionStartPoint.Y, _selectionPresentPoint.Y));
                return new Rectangle(topLeft.X, topLeft.Y,
                    bottomRight.X - topLeft.X, bottomRight.Y - topLeft.Y);
            }
        }

        /// <summary>
        /// Draws the box that summarizes the bounding box of the
        /// current selection.
        /// </summary>
        /// <param name="g"></param>
        private void drawSelectionBox(Graphics g)
        {

            // Only a resizable selection with a non-empty bounding box gets a green frame and
            // handles.
            if (!(this.Selection.IsResizable)) return;
            Rectangle boundingBox = this.Selection.BoundingBox;
            if (boundingBox.Size.IsEmpty) return;
            Pen boxPen = new Pen(Color.Green, 1);
            g.DrawRectangle(boxPen, boundingBox);
            RectangleByC box = new RectangleByC(boundingBox);
            RectangleByC corner;
            foreach (RectangleHit handleNo in HitTesting.RectangleHits)
            {
                switch (handleNo)
                { 
                    // None and AtCenter are not corner or edge handles, so no square is drawn for
                    // them.
                    case RectangleHit.None:continue;
                    case RectangleHit.AtCenter:
                        continue;
                }
                // Each handle is a square of half-size 3 around its position, filled white and
                // outlined green.
                corner = box.Handle(handleNo, 3);
                g.FillRectangle(new SolidBrush(Color.White),
                             corner.ToRectangle);
                g.DrawRectangle(boxPen, corner.ToRectangle);              

            }
        }

        /// <summary>
        /// Decides whether the mouse click is made on a selection box.
        /// </summary>
        /// <param name="pnmlClickPt"> mouse clicking point, translated to
        /// Petri net coordinates.</param>
        /// <returns></returns>
        private RectangleHit selectionBoxHit(Point pnmlClickPt)
        {
            // Gives None when nothing is selected. Handles are hit within 5 units even though they
            // are drawn at 3, which makes them easier to grab.
            if (this.Selection.IsEmpty) return RectangleHit.None;
            return new RectangleByC(this.Selection.BoundingBox).
                HandleHit(pnmlClickPt, 5);


        }

        /// <summary>
        /// Does things just after either a mouse down
        /// happened.
        /// </summary>
        private void onAfterMouseDown(MouseEventArgs e)
        {

            // Only double left clicks and right clicks are handled here. Single-click selection
            // and dragging are handled through onDraggingChanged and OnMouseUp.
            if (e.Button == MouseButtons.Left && e.Clicks == 2)
            {
                onDoubleClick();
                this.Invalidate();
                return;
            }

            if (e.Button == MouseButtons.Right)
            { showContextMenu();
                this.Invalidate();

            }

        }

        /// <summary>
        /// The selection is first reduced to the clicked element. A double click on empty space
        /// opens the net properties. A subnet container or a reference place switches the edited
        /// net. Any other element opens its own properties.
        /// </summary>
        private void onDoubleClick()
        {
            Selection.Clear();
            PNMLElement clickedElem = this.elemClicked;
            if (clickedElem == null)
            {
                this.callPropertiesWindow(); return;
            }

            Selection.Add(clickedElem);
            
           if (clickedElem is IPNMLSubnetContainer)
            {   // drop down to the subnet
                EditState.Net = (IPNMLNet)
                    (((IPNMLSubnetContainer)clickedElem).Subnet);
                // The clicked element belongs to the net that was just left, so it is cleared.
                this.clearElemClicked();
                return;
            }

            if (clickedElem is PNMLReferencePlace)
            {   // drop down to the subnet
                // Switches to the net that contains the element the reference place points to.
                EditState.Net = ((PNMLElement)
                    (((PNMLReferencePlace)clickedElem).Ref)).Container;
                this.clearElemClicked();

                return;
            }
            // the selector is a place, transition or an arc
            this.callPropertiesWindow();
        }


        /// <summary>
        /// Does things just after dragging is begun.
        /// </summary>
        void onDraggingStart()
        {

            // The drag mode is decided first. A selection-rectangle drag stops here and needs
            // neither an undo point nor a snapshot.
            adjustSelectionOnDraggingStart();
            if (_draggingToSelect) return;

            setSupportPointSelected();

            // A single undo point covers the whole drag, however many mouse moves follow.
            editUndoer.ToUndo();
            //if dragging with Ctrl, then relocate a copy of the former
            //selection
            if (modifiersAre(Keys.Control))
            {
                // Runs only when "duplicate" applies. The clicked element is refreshed when it
                // drops out of the selection, so the drag continues on what the command left
                // selected.
                applyAndUpdatePrimarySelection(
                    "duplicate");
            }
            else
                //dragging with Alt, extends former Selection
                if (modifiersAre(Keys.Alt))
                {
                    applyAndUpdatePrimarySelection(
                        "extend");
                }

                else
                    if (_draggingMode == RectangleHit.AtCenter &&
                        supportPointSelected() == 0 && 
                        this.elemClicked is PNMLArc &&
                        this.Selection.Nodes.IsEmpty)
                    {
                        // Dragging an arc from the middle of a segment when no support point was
                        // hit and no node is selected adds a support point there. The index is
                        // then found again, so moveTo drags the new point.
                        _netEditor.Of("add point").Apply(this.Selection);
                        setSupportPointSelected();
                    }
                else
                        if (_draggingMode == RectangleHit.AtCenter  )
                        {
                            // Dragging an unselected element from its centre adds it to the
                            // selection, so it moves along with the rest.
                            this.Selection.Add(this.elemClicked);
                        }

            //copy selection for dragging use
           _forMove_dummyNetForCopies.Clear();
           // The scratch document is cleared, then copies of the selection and its arc end points
           // are put into it. The bijection maps each original to its copy.
           // moveAndOrScaleSelection restores from these copies on every move, so each position is
           // computed from the drag start and errors do not build up.
           _forMove_selectionAtDragStart = 
              _forMove_dummyNetForCopies.CopyFrom(this.Selection.WithEndPoints);

        }

        /// <summary>
        /// Adjusts selection when the dragging is begun from a mouse down
        /// event.
        /// </summary>
        private void adjustSelectionOnDraggingStart()
        {
            // A drag that starts on a resize handle keeps that mode and returns. A drag that hits
            // nothing on the box is treated as a move. In move mode, pressing on empty space
            // starts a selection rectangle. Shift or Ctrl keep the existing selection, so the
            // rectangle adds to it instead of replacing it.
            _draggingToSelect = false;
            _draggingMode = selectionBoxHit(this.pnmlMouseDownPoint);
            if (_draggingMode == RectangleHit.None)
            {
                _draggingMode = RectangleHit.AtCenter;
            }
            else if (_draggingMode != RectangleHit.AtCenter) return;

            PNMLElement clickedElem = this.elemClicked;
            if (clickedElem == null)
            {
                _draggingToSelect = true;
                _selectionStartPoint =
                    this.pnmlMouseDownPoint;
                _selectionPresentPoint = _selectionStartPoint;
                if (!(modifiersAre(Keys.Shift) ||modifiersAre(Keys.Control)) ) Selection.Clear();
            }


        }


        /// <summary>
        /// Adjusts selection when the dragging has not been done at
        /// a mouse down event.
        /// </summary>
        private void adjustSelectionOnNoDragging()
        {
            // A click without dragging: Shift or Ctrl toggles the clicked element in the
            // selection, and a plain click makes it the only selected element.
            PNMLElement clickedElem = this.elemClicked;
            if (modifiersAre(Keys.Shift) || modifiersAre(Keys.Control))
            {
                if (Selection.Contains(clickedElem))
                {   // then negate selection
                    Selection.Remove(clickedElem);
                }
                else
                { // add an element not selected before
                    Selection.Add(clickedElem);
                }
                return;
            }

            //else just select the element at the mouse point
            Selection.Clear();
            Selection.Add(clickedElem);
        }

       
        /// <summary>
        /// Applies a command to the selection and then
        /// keeps the primary selection of a element.
        /// </summary>
        /// <param name="cmdName"> a valid command to modify the network.</param>
        private bool applyAndUpdatePrimarySelection(string cmdName)
        {
            // Returns false, changing nothing, when the command does not apply. If the clicked
            // element is no longer in the selection after the command, the clicked element is set
            // again via setElemClicked.
            if (!_netEditor.Of(cmdName).Applies(this.Selection)) return false;
            PNMLElement theOne = this.elemClicked;
            _netEditor.Of(cmdName).Apply(this.Selection);
            if ((theOne != null) && !(this.Selection.Contains(theOne))) 
            { 
                this.setElemClicked();
            }

            return true;


        }
        #endregion Dragging

        #region Re-Drawing

        /// <summary>
        /// The painter is created on first use and kept. Its canvas gets the current Graphics on
        /// each paint, and the selection is drawn in blue over the base drawing.
        /// </summary>
        private visitEPNMLAndDrawPetrinet _drawEditSelection_selPainter;
        private readonly GdiPlusCanvas _drawEditSelection_canvas = new GdiPlusCanvas();

        /// <summary>
        /// Draws the current selection.
        /// </summary>
        private void drawEditSelection(Graphics g)
        {
            if (_drawEditSelection_selPainter == null)
                _drawEditSelection_selPainter =
                    new visitEPNMLAndDrawPetrinet(_drawEditSelection_canvas, Color.Blue);

            _drawEditSelection_canvas.Graphics = g;
            _drawEditSelection_selPainter.visitSelection(this.Selection);
        }

 

        #endregion Re-Drawing
        #region observer pattern for the net content

        /// <summary>
        /// calls any event suscribed (if any) when the net is changed
        /// </summary>
        private void reflectNetContentChanged()
        {
            // NetContentChanged listeners are called first, then FilepathChanged listeners. The
            // Load handler subscribes Invalidate, so every content change repaints the control.
            if (NetContentChangedEvent != null)
                NetContentChangedEvent();         
            this.reflectFilepathChanged();
        }

        /// <summary>
        /// sets the name of the file (for the form called)
        /// </summary>
        private void reflectFilepathChanged()
        {
            if (FilepathChangedEvent != null)
                FilepathChangedEvent(this.EditState.Net.Document.FilePath);
        }

        /// <summary>
        /// The class is a subordinate of undomanager
        /// when restorable is captured.
        /// </summary>
        /// <returns></returns>
        private IRestorable editStateProvider()
        {
            // Given to UndoManager as the source of the state it captures and restores, which is
            // the live EditState.
            return EditState; 
        }

        /// <summary>
        /// External undo manager of EditState.
        /// </summary>
        private IUndoManager editUndoer
        {
            // Created on first use, so Initialize, Apply and the file operations can use it even
            // before Load. reflectNetContentChanged is passed for both of the observant manager's
            // notifications.
            get
            {
                if (_editUndoer_um == null)
                    _editUndoer_um = new ObservantUndoManager(new UndoManager(editStateProvider),
                        reflectNetContentChanged, reflectNetContentChanged );
                return _editUndoer_um;
            }
        }


        /// <summary>
        /// Backing field for editUndoer; null until the first access.
        /// </summary>
        private IUndoManager _editUndoer_um;

        /// <summary>
        /// Handler to call at net content changed
        /// </summary>
        public delegate void NetContentChangedHandler();


        /// <summary>
        /// Defines the handler to call  whe the content is changed.
        /// </summary>
        public event NetContentChangedHandler NetContentChanged
        {
            add { NetContentChangedEvent += value; }
            remove { NetContentChangedEvent -= value; }
        }
        /// <summary>
        /// Backing delegate for NetContentChanged; it is null while nobody is subscribed.
        /// </summary>
        private NetContentChangedHandler NetContentChangedEvent;

        #endregion

        #region net properties

        /// <summary>
        /// Adds nothing to the base behaviour.
        /// </summary>
        protected override void reflectNetChanged(IPNMLNet oldNet, IPNMLNet newNet)
        {
            base.reflectNetChanged(oldNet, newNet);
        }
        #endregion

        #region visual events 

        /// <summary>
        /// The comment form presently open, if any.
        /// </summary>
        private Form _activePropertySheet;

        protected override void DrawContents(Graphics g)
        {
            // An invisible control draws nothing, and in the designer only the base drawing is
            // done.
            if (!Visible) return;
            base.DrawContents(g);
            if (this.DesignMode) return;
            try
            {
                // A MissingMethodException thrown while drawing the selection is swallowed, so the
                // rest of the drawing still happens.
                this.drawEditSelection(g);
            }
            catch (MissingMethodException) { }

            if (this._draggingToSelect)
            {
                // While a selection rectangle is being drawn it is filled with gray at alpha 75 of
                // 255, and the selection box is not drawn.
                using (SolidBrush translucid = new SolidBrush(Color.FromArgb(75, Color.Gray)))
                    g.FillRectangle(translucid, this.selectionRectangle);
            }
            else
                this.drawSelectionBox(g);
            
        }


        /// <summary>
        /// Nothing runs in the designer. The net editor must exist before the menus are bound and
        /// before the dragging observer can call autoAdjustSelection, which is why
        /// initializeNetManagement comes first.
        /// </summary>
        void DiagramEditor_Load(object sender, System.EventArgs e)
        {
            if (DesignMode) return;
            try
            {  
                initializeNetManagement();
            }
            catch (MissingMethodException)
            { }
            this.bindEditMenu();

            this.NetContentChanged += new NetContentChangedHandler
                (this.Invalidate);
            dragging.AddObserver(onDraggingChanged);


        }

        /// <summary>
        /// opens option menu when the mouse is clicked right.  When clicked
        /// 2 times, the properties menu is opened.
        /// </summary>
        protected override void OnMouseDown(MouseEventArgs e)
        {
            // Mouse presses are ignored while external content is being dropped. A new press
            // cancels any selection rectangle or drag in progress. If a comment form is open, this
            // click only closes it.
            if (_dragDroppingContent) return;

            if (this._draggingToSelect) this._draggingToSelect = false;
            if (dragging.Value) dragging.Value = false;
            if (_activePropertySheet != null)
            {
                // Setting OK and then closing raises Closed, which runs commentForm_Closed and
                // stores the form's size on the comment.
                _activePropertySheet.DialogResult = DialogResult.OK;
                _activePropertySheet.Close();
                _activePropertySheet = null;
                Invalidate(); //cleans the selection box
                return;
            }
            base.OnMouseDown(e);
            onAfterMouseDown(e);
        }



        protected override void OnMouseMove(MouseEventArgs e)
        {
            if (_dragDroppingContent) return;
            

            // In jump mode, intermediate moves are ignored and the final position is applied once,
            // in OnMouseUp.
            if (DragIsJump && dragging.Value) return;
            base.OnMouseMove(e);
            if (dragging.Value)
            {
                this.moveTo(new Point(e.X, e.Y));

            }
        }

        /// <summary>
        /// Effects changes in the selection, if any, while
        /// the mouse is dragging.
        /// </summary>
        /// <param name="eXY"> a pair (eXv, eY) described in device
        /// coordinates according to the CTM coordinates system.</param>
        private void moveTo(Point eXY)
        {
            // The position is converted to net coordinates and rounded. A selection-rectangle drag
            // only moves its free corner. A selected support point is set directly to the mouse
            // position. Any other drag moves or resizes the whole selection.
            Point ePnmlXY = Point.Round(this.meToPnml(eXY));
            if (_draggingToSelect)
            {
                _selectionPresentPoint = ePnmlXY;
                this.Invalidate();
                return;
            }


            if (!dragging.Value) return;
            int sptIndex = supportPointSelected();
            if (sptIndex > 0)
                //then a point is dragged
                ((PNMLArc)this.elemClicked).SupportPoints[sptIndex] = ePnmlXY;
            else
                //moving over the selected elements only
                moveAndOrScaleSelection(eXY);
            this.Invalidate();

        }

 
        /// <summary>
        /// move an the current selection (in CTM) or scales it
        /// according to the dragging mode.
        /// </summary>
        /// <param name="eXY"> a point in device coordinates into which
        /// the selection has to be transformed </param>

        private void moveAndOrScaleSelection(PointF eXY)
        {
            //undo and restore using a temporary clone of
            //the selection originally dragged

            PointF offset = draggingOffset(eXY);
            // The offset in device units is divided by the diagram scale. Example: (30,-15) at
            // DiagramScale 1.5 becomes (20,-10) in net units.
            PointF offsetInPnml = new PointF(Convert.ToSingle(offset.X / DiagramScale), Convert.ToSingle(offset.Y / DiagramScale));

            
            // Each element is reset to its geometry at drag start: nodes get back their centre and
            // size, arcs their support points. Elements with no snapshot copy are left as they
            // are.
            foreach (PNMLElement elem in Selection)
            {
                PNMLElement copy = 
                    (PNMLElement)_forMove_selectionAtDragStart.Of(elem);
                if (copy == null) continue;
                if (elem is PNMLNode)
                {
                    elem.Center = copy.Center;
                    ((PNMLNode)elem).Dimension = ((PNMLNode)copy).Dimension;

                }
                else
                    if (elem is PNMLArc)
                    {
                        ((PNMLArc)elem).SupportPoints.Clear();
                        ((PNMLArc)elem).SupportPoints.AddRange(
                                ((PNMLArc)copy).SupportPoints);
                    }
             }




            // The box is taken from the restored selection. RectangleByC.Transform builds the
            // transformation from the rounded offset and the drag mode.
            RectangleByC selectionBox = new RectangleByC(this.Selection.BoundingBox);
           

            IPNMLModifier resizing = new PNMLLinearlyTransform(
                        selectionBox.Transform(Point.Round(offsetInPnml),
                        _draggingMode));
            // When nodes may be resized, the whole selection, node sizes included, goes through
            // the linear transformation.
            if (General.Settings.nodesAreResizable.Value)
            {
                resizing.Apply(this.Selection);
                return;
            }

            // Otherwise the selection is split. Hollow nodes go into `nonresizables` and receive
            // the full linear transformation. Everything left in `resizables` only has its centres
            // transformed.
            IPNMLSelection resizables = this.Selection.Clone();
            IPNMLSelection nonresizables = new PNMLSelection(resizables.Net);

            foreach (PNMLNode node in this.Selection.Nodes )
                if (node is IPNMLHollow)
            {
                resizables.Remove(node);
                nonresizables.Add(node);

            }

            resizing.Apply(nonresizables);

            if (!resizables.IsEmpty)
            {
                IPNMLModifier resizing2 = new PNMLLinearlyTransformCenters(
                            selectionBox.Transform(Point.Round(offsetInPnml),
                            _draggingMode));
                resizing2.Apply(resizables);
            }
        }


        /// <summary>
        /// In jump mode the final position is applied once here. onBeforeMouseUp must run while the
        /// drag flags still hold their values; they are reset afterwards. Clearing `dragging` also
        /// triggers onDraggingChanged, so a drag can be auto-adjusted and announced twice.
        /// </summary>
        protected override void OnMouseUp(MouseEventArgs e)
        {
            if (_dragDroppingContent) return;

            if (DragIsJump && dragging.Value)
                moveTo(new Point(e.X, e.Y));

            onBeforeMouseUp();      
            base.OnMouseUp(e);
            if (dragging.Value) dragging.Value = false;
            if (_draggingToSelect)
                _draggingToSelect = false;
            autoAdjustSelection();
            reflectNetContentChanged();
        }


        /// <summary>
        /// updates selection for things that do not have to modify
        /// the net (but are relevant to OnMouseUp event).
        /// </summary>
        private void onBeforeMouseUp()
        {
            // The elements visible in the rectangle are added only if an actual drag took place.
            // Whether the previous selection survives was decided when the drag started.
            if ( _draggingToSelect )
            {
                _draggingToSelect = false;
                if ( dragging.Value )
                    this.Selection.AddRange( this.VisibleElements
                        ( selectionRectangle ) );
                return;
            }

            // Alt-click runs "connect here" through Apply when it applies. Any other click without
            // a drag follows the click selection rules.
            if (!dragging.Value)
            {
                if (modifiersAre(Keys.Alt)
                    && (_netEditor.Of("connect here").Applies(Selection)))
                {
                    this.Apply("connect here"); return;
                }
                this.adjustSelectionOnNoDragging();
                return;
            }
            
        }
         
        /// <summary>
        /// Arrow keys and the numeric pad move the selection by one net unit, and Home, PageUp, End
        /// and PageDown with numpad 7, 9, 1 and 3 move it diagonally. Example: PageDown gives
        /// (1,1). Because KeyData includes modifier keys, Shift+Up matches no case and leaves the
        /// offset empty.
        /// </summary>
        protected override void OnKeyDown(KeyEventArgs e)
        {
            Point offset = new Point();
            switch (e.KeyData)
            {
                 
                case Keys.Up:
                case Keys.NumPad8:
                    offset = new Point(0, -1);
                    break;
                case Keys.Down:
                case Keys.NumPad2:                    
                  offset = new Point(0, 1);
                    break;
                case Keys.Left:
                case Keys.NumPad4:                   
                    offset = new Point(-1, 0);
                    break;
                case Keys.Right:
                case Keys.NumPad6:                   
                    offset = new Point(1, 0);
                    break;
                case Keys.Home:
                case Keys.NumPad7:
                    offset = new Point(-1, -1);
                    break;
                case Keys.PageUp:
                case Keys.NumPad9:
                    offset = new Point(1, -1);
                    break;
                case Keys.End:
                case Keys.NumPad1:
                    offset = new Point(-1, 1);
                    break;
                case Keys.PageDown:
                case Keys.NumPad3:
                    offset = new Point(1, 1);
                    break;              
               default:
                    if ( e.KeyData == Keys.OemPeriod || e.KeyData == Keys.Decimal )
                    {
                        // A period or decimal key runs the "springstep" command through Apply,
                        // with an undo point and auto-adjustment.
                        Apply("springstep");
                        return;
                    }
                    else break;
            }
            this.offsetSelection(offset);
            
        }

     
        private void offsetSelection(Point dxy)
        {
            // Empty offsets and empty selections do nothing. Each key press records its own undo
            // point but is not auto-adjusted.
            if (dxy.IsEmpty) return;
            if (Selection.IsEmpty) return;
            editUndoer.ToUndo();
            Selection.Offset(dxy);
            this.reflectNetContentChanged();
        }

        /// <summary>
        /// File lists and text are accepted as copies, and anything else is refused. Files return
        /// at once and are handled on drop. Text that parses as a document is pasted at the mouse
        /// as a live preview. The content flag is set before `dragging` so that onDraggingChanged
        /// skips the usual drag-start work.
        /// </summary>
        protected override void OnDragEnter(DragEventArgs e)
        {
            base.OnDragEnter(e);


            if (e.Data.GetDataPresent(DataFormats.FileDrop))
            {
                e.Effect = DragDropEffects.Copy;
                return;
            }
            else
            if (e.Data.GetDataPresent(DataFormats.Text))
            {
                e.Effect = DragDropEffects.Copy;
            }
            else
            if (e.Data.GetDataPresent(DataFormats.UnicodeText))
            {
                e.Effect = DragDropEffects.Copy;
            }
            else
            {
                e.Effect = DragDropEffects.None;
                return;
            }

            PNMLDocument dragged = CopyPaste.PNMLDocFromDataObject(e.Data);
            if (dragged == null) return;
            pasteDocAt(dragged, this.pnmlMousePoint);
            _dragDroppingContent = true;
            dragging.Value = true;
        }

        protected override void OnDragOver(DragEventArgs e)
        {
            // The mouse point is read before and after the base handler, and the difference moves
            // the selection, except in jump mode.
            Point position = this.pnmlMousePoint;
            base.OnDragOver(e);
            if (DragIsJump && dragging.Value) return;

            this.Selection.Offset(MathByC.Minus(this.pnmlMousePoint, position));
            Invalidate();
        }

        protected override void OnDragLeave(EventArgs e)
        {
            base.OnDragLeave(e);
            
            // When external content leaves the control, the pasted preview is deleted again.
            if (_dragDroppingContent)
            { _dragDroppingContent = false;
                Selection.Delete();
                Invalidate();
            }
            
}

        /// <summary>
        /// Treats dragging event with files.
        /// </summary>
        /// <param name="e"></param>
        protected override void OnDragDrop(DragEventArgs e)
        {
            // In jump mode the selection is moved once, by the difference between the mouse points
            // before and after the base handler. For dropped content, `dragging` is cleared while
            // the content flag is still true, so onDraggingChanged skips its end-of-drag work.
            // Dropped files are opened or pasted. In every case the selection is auto-adjusted,
            // listeners are notified and the control takes focus.
            Point position = this.pnmlMousePoint;

            base.OnDragDrop(e);
            if (DragIsJump && dragging.Value)
                this.Selection.Offset(MathByC.Minus(this.pnmlMousePoint, position));
            
            if (_dragDroppingContent)
            {
                dragging.Value = false;
                _dragDroppingContent = false;
            }
            else
            if (e.Data.GetDataPresent(DataFormats.FileDrop))
            {

                this.handleFileDrop((string[])e.Data.GetData(DataFormats.FileDrop));
            }
            autoAdjustSelection();

            this.reflectNetContentChanged();
            Focus();

        }

        /// <summary>
        /// A single file dropped on an empty, unchanged net may be opened as the document.
        /// Otherwise each file is imported and pasted at the mouse-down point as a new subnet.
        /// </summary>
        private void handleFileDrop(string[] filenames)
        {
            if ((!unsaved) && EditState.Net.IsEmpty &&
                (filenames.Length == 1))
            {
                string firstfilename = filenames[0];
            

            if ((!string.IsNullOrEmpty( firstfilename )) || (!System.IO.File.Exists(firstfilename)))
                {
                    
                    PNMLDocument newNet2 = this.justOpenPNML(firstfilename);
                    this.trySetOpenDocument(newNet2) ;
                    return;
                }
            }
            
            foreach (string filename in filenames)
            {
                PNMLDocument pnmlDragged = this.justOpenPNML(filename);
                this.tryPasteHereAsNewSubnet(pnmlDragged);
            }
        }


        /// <summary>
        /// Any failure while importing gives null, which the callers treat as nothing to open or
        /// paste.
        /// </summary>
        private PNMLDocument justOpenPNML(string filename)
        {
            try
            {
                return PNMLIO.PNMLIO.ImportFile(filename);
            }
            catch (Exception)
            {
                return null;
            }
        }

        
        /// <summary>
        /// The document is pasted, then turned into a subnet through Apply, which records an undo
        /// point, auto-adjusts and notifies. The resulting page is named after the file path.
        /// </summary>
        private void tryPasteHereAsNewSubnet(PNMLDocument newDoc)
        {
            if (newDoc == null) return;
            pasteDocAt(newDoc, this.pnmlMouseDownPoint);
            this.Apply("change to subnet");
            this.Selection.Pages.One.Name = newDoc.FilePath;
        }

        #endregion

        #region context menu
        /// <summary>
        /// Called when the net menu wants to be shown.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void netMenu_Popup(object sender, System.EventArgs e)
        {
            // "up to containing net" appears only inside a subnet. The paste and centre items are
            // enabled by Applies. Separators are corrected after the visibility changes.
            miUpToSupernet.Visible = EditState != null &&
                EditState.Net is IPNMLSubnet;
            miPasteHere.Enabled = Applies("paste here");

            miCenterOnDiagram.Enabled = Applies("center");
            miCenterHere.Enabled = Applies("center here");

            Utilities.CorrectSeparatorVisibility(this.netMenu);

            /// Note:  if the mouse down event at the element of
            /// the present selection is not a right mouse down,
            /// the pnmlMousePoint is right.
        }

        private void miPasteHere_Click(object sender, System.EventArgs e)
        {
            Apply("paste here");
        }

        private void miCenterOnDiagram_Click(object sender, System.EventArgs e)
        {
            Apply("center");
        }

        private void miCenterHere_Click(object sender, System.EventArgs e)
        {
            Apply("center here");
        }


        /// <summary>
        /// Modifies contents of menu before it is shown.
        /// </summary>
        /// <param name="mnu"> menu to modify</param>
        private int setStateOfItems(Menu mnu)
        {
            // Recursively shows or hides items and returns how many are visible. Items without a
            // command in _mi2cmd are left untouched. A radio item whose group has another
            // applicable command is shown and checked exactly when its own command does not apply.
            // Example: "change to outflow" applies but "change to inflow" does not, so inflow
            // shows checked and outflow unchecked.
            int cnt = 0;
            foreach (MenuItem mi in mnu.MenuItems)
            {
                if (mi.IsParent)
                {
                    // A submenu is shown only if at least one of its items is shown. Each submenu
                    // is counted as one visible item for its parent. It is shown before its items
                    // are worked out: showing a hidden submenu shows all of its items again.
                    mi.Visible = true;
                    mi.Visible = setStateOfItems(mi) > 0;
                    cnt++;
                    continue; // non-declared MenuItems
                }
                if (!_mi2cmd.ContainsKey(mi)) continue;

                string cmdOn = _mi2cmd[mi];
                if (mi.RadioCheck && anyRelatedRadioEnabled(mi))
                {    // depend on relation of neighbors
                    mi.Visible = true; cnt++;
                    mi.Checked = !Applies(cmdOn);
                    continue;
                }

                if (_mi2uncmd.ContainsKey(mi) &&
                    (_netEditor.Of(_mi2uncmd[mi])).Applies(this.Selection))
                {   // dependable only on ParentSelection
                    mi.Visible = true; cnt++;
                    // A toggle is shown when its off command applies to the selection. It is
                    // checked when that off command also applies to the clicked element on its
                    // own.
                    mi.Checked = _netEditor.Of(_mi2uncmd[mi]).Applies(
                        new PNMLSelection(elemClicked));
                    continue;
                }

                if (this.Applies(cmdOn))
                {
                    mi.Visible = true; cnt++;
                    mi.Checked = false;
                    continue;
                }
                // Items whose command does not apply are hidden and not counted.
                mi.Visible = false;
            }
            return cnt;
        }



        /// <summary>
        /// Called when the menu wants to be shown.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void elemMenu_Popup(object sender, System.EventArgs e)
        {
             // The shared state rules run first. Browsing and following references then depend on
             // the clicked element's type. Separators are corrected last because they rely on the
             // final visibility.
             setStateOfItems(this.elemMenu);
             miBrowseContents.Visible =
                this.elemClicked != null && this.elemClicked
                    is IPNMLSubnetContainer;
             miFollowReference.Enabled =
                this.elemClicked != null &&
                this.elemClicked is PNMLReferencePlace;

             Utilities.CorrectSeparatorVisibility(this.elemMenu);


        }


        /// <summary>
        /// Clicking a checked item that has an off command runs the off command. Otherwise the on
        /// command runs, and the other items in its radio group are unchecked.
        /// </summary>
        private void mi_Click(object sender, System.EventArgs e)
        {
            MenuItem mi = (MenuItem)sender;
            if (!_mi2cmd.ContainsKey(mi)) return;

            if (_mi2uncmd.ContainsKey(mi) &&
                mi.Checked)
            {
                Apply(_mi2uncmd[mi]);
                return;
            }

            Apply(_mi2cmd[mi]);
            uncheckRelatedRadios(mi);
        }

        /// <summary>
        /// Maps the item to its command and routes its Click to mi_Click, which looks the command
        /// up again when the item is clicked.
        /// </summary>
        private void bindMenuItem(MenuItem mi, string commandName)
        {
            _mi2cmd[mi] = commandName;
            mi.Click += new System.EventHandler(this.mi_Click);
        }

        private void bindCheckableMenuItem(MenuItem mi, string onCommandName,
              string offCommandName, string checkedPropName)
        {
            // Registers the item like a plain one and also stores its off command for mi_Click and
            // setStateOfItems.
            bindMenuItem(mi, onCommandName);
            _mi2uncmd[mi] = offCommandName;
        }


        /// <summary>
        /// A radio group is the run of adjacent RadioCheck items around mi in its parent menu.
        /// Example: for miBiflow at index 14, the search goes back to 13 and then scans 13 to 17.
        /// It stops at the separator at 12 and at miCreator at 18, ignores index 14 itself, and
        /// answers true if any scanned command applies.
        /// </summary>
        private bool anyRelatedRadioEnabled(MenuItem mi)
        {
            if (!mi.RadioCheck) return false;
            Menu.MenuItemCollection miList = mi.Parent.MenuItems;
            int firstIdx = mi.Index;
            while (firstIdx > 0)
            {
                if (!miList[firstIdx - 1].RadioCheck) break;
                firstIdx--;
            }
            int lastIdx = firstIdx;
            while (lastIdx < miList.Count)
            {
                if (!miList[lastIdx].RadioCheck) break;
                if (lastIdx != mi.Index &&
                    _netEditor.Of(_mi2cmd[miList[lastIdx]]).Applies(this.Selection))
                    return true;
                lastIdx++;
            }
            return false;
        }

        /// <summary>
        /// Uses the same group walk as anyRelatedRadioEnabled, but unchecks every other member of
        /// the group.
        /// </summary>
        private static void uncheckRelatedRadios(MenuItem mi)
        {
            if (!mi.RadioCheck) return;
            Menu.MenuItemCollection miList = mi.Parent.MenuItems;
            int firstIdx = mi.Index;
            while (firstIdx > 0)
            {
                if (!miList[firstIdx - 1].RadioCheck) break;
                firstIdx--;
            }
            int lastIdx = firstIdx;
            while (lastIdx < miList.Count)
            {
                if (!miList[lastIdx].RadioCheck) break;
                if (lastIdx != mi.Index )
                    miList[lastIdx].Checked =  false;
                lastIdx++;
            }
        }

        /// <summary>
        /// Initializes command for menu.
        /// </summary>
        private void bindEditMenu()
        {
            // The names must be known to the net editor or handled by Apply. An item bound here is
            // shown only while its command applies. The arc-kind items have no off command and act
            // as one radio group. The creator to deleter items and the other toggles switch on and
            // off on their own.
            bindMenuItem(this.miDelete, "delete");
            bindMenuItem(this.miCopy, "copy");
            bindMenuItem(this.miCut, "cut");

            bindMenuItem(this.miDelete, "delete");
            bindMenuItem(this.miConnectHere, "connect here");

            bindMenuItem(this.miAddPoint, "add point");
            bindMenuItem(this.miRemovePoint, "delete point");
            bindMenuItem(this.miRemovePoints, "delete points");

            bindMenuItem(this.miInvertFlow, "invert flow");
            bindCheckableMenuItem(miInflow, "change to inflow",
                null, "is inflow");

            bindCheckableMenuItem(miBiflow, "change to biflow",
                null, "is biflow");

            bindCheckableMenuItem(miOutflow, "change to outflow",
                null, "is outflow");

            bindCheckableMenuItem(miInhibitor, "change to inhibitor",
                null, "is inhibitor");

            bindCheckableMenuItem(miReset, "change to reset",
                null, "is reset");

            bindCheckableMenuItem(miCreator, "change to creator",
             "change to noncreator", "is creator");

            bindCheckableMenuItem(miReader, "change to reader",
             "change to nonreader", "is reader");

            bindCheckableMenuItem(miUpdater, "change to updater",
              "change to nonupdater", "is updater");

            bindCheckableMenuItem(miDeleter, "change to deleter",
               "change to nondeleter", "is deleter");

            bindCheckableMenuItem(miXor, "change to xor",
             "change to and", "is xor");

            bindMenuItem(miSubnetsToTransitions, "change to transition");
            bindMenuItem(miTransitionsToSubnets, "change to subnets");
            bindMenuItem(miPlacesToPins, "change to pin");

            bindMenuItem(miFlatten, "flatten subnets");
            bindMenuItem(miDissolvePorts, "flatten ports");
            bindMenuItem(miSubnet, "change to subnet");
            bindMenuItem(miPort, "change to interface");
            bindMenuItem(miSelectMembers, "select members");
            bindMenuItem(miSelectSubnettable, "select subnettable");

            bindCheckableMenuItem(miTimed, "change to timed",
               "change to untimed", "is timed");

            bindCheckableMenuItem(miStore, "change to store",
                "change to channel", "is store");

            bindCheckableMenuItem(miCaseSensitive, "change to case sensitive",
              "change to case insensitive", "is case sensitive");

            bindMenuItem(miAddToken, "add token");
            bindMenuItem(miRemoveToken, "remove token");

            bindMenuItem(miXOR2AND, "xor2and");
            bindMenuItem(miSelectComponent, "select components");
            bindMenuItem(miSelectComponentThroughBlocks, "select components through blocks");
            bindMenuItem(miWrapInBlock, "wrap in block");
            bindMenuItem(miMergeNodes, "merge nodes incl ports");

            bindMenuItem(miInjectPWorkflow, "inject p-workflow");
            bindMenuItem(miInjectTWorkflow, "inject t-workflow");
            bindMenuItem(miInjectWorkflow, "inject workflow");


            bindMenuItem(miAbstraction, "Desel/Esparza abstraction");
            bindMenuItem(miLoop, "Transition Loop Addition");
            bindMenuItem(miPlaceLoop, "Place Loop Addition");

            bindMenuItem(miExpandPlace, "Place Expansion");
            bindMenuItem(miExpandTrans, "Transition Expansion");
            bindMenuItem(miDuplicateNode, "Duplicate Node");

            bindMenuItem(miWellFormed, "Well Formed Free Choice reduction");
            bindMenuItem(miWorkflowReduction, "WorkflowReduction");
            bindMenuItem(miAllWorkflows, "AllWorkflowReduced");
            bindMenuItem(miMurataReduceFSP, "fusion of series places");
            bindMenuItem(miMurataReduceFST, "fusion of series transitions");
            bindMenuItem(miMurataReduceFPP, "fusion of parallel places");
            bindMenuItem(miMurataReduceFPT, "fusion of parallel transitions");
            bindMenuItem(miMurataReduceESP, "elimination of self-loop places");
            bindMenuItem(miMurataReduceEST,
                "elimination of self-loop transitions");
            bindMenuItem(miMurataReduce, "murata rules");
            bindMenuItem(miBerthelotReduceIdentityTransition, "identity transitions");
            bindMenuItem(miBerthelotReduceIdenticalTransition, "identical transitions");
            bindMenuItem(miBerthelotReduce, "berthelot rules");
            bindMenuItem(miSyncProduct, "syncproduct");

            bindMenuItem(miSelInterPat, "select interaction patterns");
            bindMenuItem(miImplInterPat, "implement interaction patterns");
            bindMenuItem(miSelImpls, "select implementations");
            bindMenuItem(miSelImplEndpoints, "select implementation endpoints");

        }

        /// <summary>
        /// Maps each menu item to the command it runs and, for toggles, to the command that undoes
        /// it. Both are filled in the Load handler and read by the popup and click handlers.
        /// </summary>
        private readonly IDictionary<MenuItem, string> _mi2cmd =
             new Dictionary<MenuItem, string>();

        private 
            readonly IDictionary<MenuItem, string> _mi2uncmd = 
            new Dictionary<MenuItem, string>();

        /// <summary>
        /// Shared by the properties item in both menus; it opens the dialog for the net or for the
        /// clicked element.
        /// </summary>
        private void x_properties_Click(object sender, System.EventArgs e)
        {
            callPropertiesWindow();

        }
        private void miPropertyGridx_Click(object sender, System.EventArgs e)
        {
            showPropertyGrid(); 
        }
        

        /// <summary>
        /// Descends into the clicked container's subnet without changing the selection, just as a
        /// double click does.
        /// </summary>
        private void miBrowseContents_Click(object sender, System.EventArgs e)
        {
            if ((this.elemClicked != null) && (this.elemClicked
                is IPNMLSubnetContainer))
            {
                EditState.Net = (IPNMLNet)
                    ((IPNMLSubnetContainer)this.elemClicked).Subnet;
            }
        }

        private void miFollowReference_Click(object sender, System.EventArgs e)
        {
            if ((this.EditState  != null) && (this.elemClicked
                is PNMLReferencePlace))
            {
                EditState.Net = ((PNMLElement)((PNMLReferencePlace)
                    this.elemClicked).Ref).Container;
            }
        }

        private void miUpToReference_Click(object sender, System.EventArgs e)
        {
            if ((EditState != null) && EditState.Net is IPNMLSubnet)
            {
                // Goes two Container steps up from the current subnet and makes that net the
                // edited one.
                EditState.Net = (IPNMLNet)(((IPNMLSubnet)
                    EditState.Net).Container).Container;
            }
        }


        private void showContextMenu()
        {
            // A right click on empty space opens the net menu. On an element, the element is added
            // to the current selection before the element menu opens at the mouse-down point.
            if (this.elemClicked == null)
            {
                this.netMenu.Show(this, this.mouseDownPoint);
                return;
            }

            this.Selection.Add(this.elemClicked);
            this.elemMenu.Show(this, this.mouseDownPoint);

        }

        #endregion

        #region elementary behaviors

        /// <summary>
        /// Calls a dialog to set parameters for the petri net or
        /// for an element.
        /// </summary>
        private void callPropertiesWindow()
        {
            // An undo point comes first so that edits made in any dialog can be undone. A click on
            // empty space clears the selection and opens the net properties. Otherwise the
            // selection is reduced to the clicked element and the form is chosen by its type.
            editUndoer.ToUndo();
            if (this.elemClicked == null)
            {
                _netEditor.Of("clear selection").Apply(this.Selection);
            }

            if (this.Selection.IsEmpty)
            {
                callPropertyForm(EditState.Net, new netProperties());
                return;
            }




            PNMLElement pnmlElement = this.elemClicked;
            Selection.Clear();
            Selection.Add(pnmlElement);
            

            if ( pnmlElement is PNMLComment)
            {
                CommentProperties frm = new CommentProperties();
                frm.SetSubject((PNMLComment)pnmlElement);
                // The comment form is non-modal. It is kept in _activePropertySheet so that the
                // next mouse press closes it. It is centred on the comment's screen position, and
                // its size is written back on Closed.
                _activePropertySheet = frm;
                frm.Center = this.PointToScreen(Point.Round(this.pnmlToMe( 
                    ((PNMLComment)pnmlElement).Center.ToF()
                    )) );
                frm.Closed += new EventHandler(commentForm_Closed);
                
                frm.Show();
                //its dimensions will be fixed when clossed
                reflectNetContentChanged();
            }

            else            
                if (pnmlElement is PNMLArc)
                {
                    callPropertyForm(pnmlElement, new arcProperties());
                    return;
                }

            if (pnmlElement is PNMLRefOrPlace)
            {
                // A place or reference place is edited through the place returned by MyPlace.
                callPropertyForm(((PNMLRefOrPlace)pnmlElement).MyPlace, new placeProperties());
                return;
            }
            if (pnmlElement is IPNMLSubnetContainer)
            {
                // A subnet container opens the net properties of its subnet.
                callPropertyForm(((IPNMLSubnetContainer)pnmlElement).
                    Subnet, new netProperties());
                return;
            }

            if (pnmlElement is PNMLTransition)
            {
                callPropertyForm(pnmlElement, new transitionProperties());
                return;

            }


            if (pnmlElement is PNMLBlock)
                callPropertyForm(pnmlElement, new BlockProperties());
            
        }
        /// <summary>
        /// Executes the properties form for a subject.
        /// if some of its properties are changed, it will
        /// notify the net has been changed.
        /// </summary>
        /// <param name="obj">The element to configure</param>
        /// <param name="propSheet">The property form suitable for the element</param>
        private void callPropertyForm(IPNMLObject obj, PNMLObjectPropertyForm propSheet)
        {
            // The form opens at the mouse-down point on screen. Listeners are notified only on OK,
            // although the caller has already recorded an undo point.
            propSheet.Location = this.PointToScreen(this.mouseDownPoint);
            propSheet.SetSubject(obj);
            if (propSheet.ShowDialog() == DialogResult.OK)
                this.reflectNetContentChanged();
        }



        /// <summary>
        /// When a comment form has closed, accepts the result marked in dimension
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void commentForm_Closed(object sender, EventArgs e)
        {
            // The form's pixel size is converted to net units and rounded to give the comment's
            // size. The centre is saved and restored so that resizing keeps the comment centred.
            // The handler then detaches itself.
            CommentProperties theForm = (CommentProperties)sender;
            
            PNMLComment theComment = (PNMLComment)elemClicked;
            Point oldcenter = theComment.Center;
            theComment.Dimension = Size.Round(this.meToPnml(new SizeF( theForm.Width, theForm.Height )));
            theComment.Center = oldcenter;
            theForm.Closed -= new EventHandler(commentForm_Closed);
        }



        /// <summary>
        /// One grid form is created once and reused for every call.
        /// </summary>
        private YasForms.Forms.PropertyEditorForm _showPropertyGrid_frm = new YasForms.Forms.PropertyEditorForm();
        /// <summary>
        /// calls the property grid that allows to change every attribute of a given object
        /// </summary>
        private void showPropertyGrid()
        {
            // Follows the same steps as callPropertiesWindow. The grid, owned by this control,
            // shows the net when no element was clicked and the clicked element otherwise.
            editUndoer.ToUndo();
            if (this.elemClicked == null) //then clear the selection, no element is clicked
            {
                _netEditor.Of("clear selection").Apply(this.Selection);
            }
            
            _showPropertyGrid_frm.Location = 
                this.PointToScreen( this.mouseDownPoint);
            if (this.elemClicked == null)
                _showPropertyGrid_frm.SelectedObject = EditState.Net;
            else
                _showPropertyGrid_frm.SelectedObject = this.elemClicked;
            _showPropertyGrid_frm.ShowDialog(this);
            
        }


        #endregion elementary behaviors


        #region Net Management

        /// <summary>
        /// Initializes all Manager portions.
        /// </summary>
        private void initializeNetManagement()
        {
            // Each provider is a delegate read when a command runs, so the editor always sees the
            // current clicked element, mouse-down point, support point, segment, drop target,
            // grid, drag mode and system drag size. The recursive manager wraps the same editor.
            // Every auto-setting change re-adjusts the whole document and notifies listeners, and
            // this also happens once here.
            _netEditor = new PNMLEditor(new PNMLProvider<PNMLElement>(clickedElement),
                new PointProvider(mouseDownPnmlPoint),
                new SupportPointProvider(supportPointSelected),
                new SegmentProvider( VisibleSegment),
                new PNMLProvider<PNMLElement>(this.dropTarget),
                new GridProvider(this.gridToSnapTo),
                new RectangleHitProvider(currentDraggingMode),
                 new PNMLProvider<Size>(dragSize)
                );

            _recursiveNetEditor = new PNMLRecursiveNetManager(_netEditor,false);

            General.Settings.autoMergeNode.AddObserver(autoAdjustDocumentRecursivelyAndRefresh);
            General.Settings.autoInjectWorkflow.AddObserver(autoAdjustDocumentRecursivelyAndRefresh);
            General.Settings.autoSnapToGrid.AddObserver(autoAdjustDocumentRecursivelyAndRefresh);
            General.Settings.autoFixOverlap.AddObserver(autoAdjustDocumentRecursivelyAndRefresh);
            General.Settings.autoSelectBlockMembers.AddObserver(autoAdjustDocumentRecursivelyAndRefresh);
            autoAdjustDocumentRecursivelyAndRefresh();
        }

        /// <summary>
        /// Null until the Load handler runs; the default branches of Applies and Apply depend on
        /// it.
        /// </summary>
        private PNMLEditor _netEditor;
        private PNMLRecursiveNetManager _recursiveNetEditor;


        PNMLElement clickedElement()
        {
            return this.elemClicked;

        }


        /// <summary>
        /// Looks for the node nearest the mouse among the net's content, leaving out the selection
        /// and the clicked node. It is returned only if its bounds overlap the clicked node's
        /// bounds; otherwise the result is null.
        /// </summary>
        PNMLNode dropTarget()
        {
            PNMLNode elem = this.elemClicked as PNMLNode;
            if (elem == null ) return null;
            PNMLNode suitable = Selection.Net.ContentAsSelection.Except(Selection.With(new PNMLSelection(elem))).NearestNode(this.pnmlMousePoint);
            if (suitable == null) return null;
            if (!suitable.Bounds.IntersectsWith(elem.Bounds)) return null;
            
            return suitable;

        }

        /// <summary>
        /// A copy of the grid that nodes snap to.
        /// </summary>
        private Grid gridToSnapTo()
        {
            // Commands receive a separate Grid object that carries only the size and snap distance
            // of the viewer's grid.
            return new Grid(Size.Empty, Size.Empty, Size.Empty)
            {
                Size = this.Grid().Size,
                SnapDistance = this.Grid().SnapDistance
            };
        }

        Point mouseDownPnmlPoint()
        {
            return this.pnmlMouseDownPoint;
        }

        RectangleHit currentDraggingMode()
        {
            return _draggingMode;
        }

        /// <summary>
        /// The system's minimum mouse travel for a drag, passed through to commands.
        /// </summary>
        private static Size dragSize()
        {
            return SystemInformation.DragSize;
        }

        #endregion

        #region automatic adjust

        /// <summary>
        /// Adjusts selection according to automatic settings.
        /// </summary>
        private void autoAdjustSelection()
        {
            // Uses the flat editor on the current selection; this runs after commands, drags and
            // mouse-up events.
            autoAdjust(_netEditor, this.Selection);
        }

        /// <summary>
        /// Adjusts selection and all subelements according to automatic settings.
        /// </summary>
        private void autoAdjustSelectionRecursively()
        {
            autoAdjust(_recursiveNetEditor, this.Selection);
        }

        /// <summary>
        /// Adjusts selection and all subelements including everything that is
        /// referred recursively.
        /// </summary>
        private void autoAdjustDocumentRecursively()
        {
            // The whole document content, taken as a selection, is adjusted with the recursive
            // manager.
            IPNMLSelection selection = ((PNMLDocument)Selection.Net.Document).ContentAsSelection;
            autoAdjust(_recursiveNetEditor, selection);
        }



        /// <summary>
        /// Adjusts selection according to settings.
        /// </summary>
        /// <param name="mgr">The manager whose commands are applied.</param>
        /// <param name="sel">The selection</param>
        private void autoAdjust(PNMLNetManager mgr, IPNMLSelection sel)
        {
            //inject needs merge

            if (General.Settings.autoInjectWorkflow.Value && General.Settings.autoMergeNode.Value)
            {
                // Order: injecting and merging (combined into one command when both are enabled),
                // then merging arcs, snapping, unoverlapping and selecting block members. Each
                // step depends on its own setting.
                mgr.Of("inject workflow or merge node here").Apply(this.Selection);
            }
            else
                if (General.Settings.autoInjectWorkflow.Value)
                {
                    mgr.Of("inject workflow here").Apply(this.Selection);
                }
                else
                    if (General.Settings.autoMergeNode.Value)
                    {
                        mgr.Of("merge node here").Apply(this.Selection);
                    }




            // Arc merging always runs, and always with the recursive editor, whichever manager was
            // passed in.
            _recursiveNetEditor.Of("merge arcs").Apply(sel);

            //basic settings
            if (General.Settings.autoSnapToGrid.Value)
            {
                mgr.Of("Snap").Apply(sel);
            }


            if (General.Settings.autoFixOverlap.Value)
            {
                mgr.Of("unoverlap").Apply(sel);
            }

            if (General.Settings.autoSelectBlockMembers.Value)
            {
                mgr.Of("select members").Apply(sel);
            }

        }

        /// <summary>
        /// Target of the setting observers, so changing any auto-adjust setting reapplies it to the
        /// whole document and repaints.
        /// </summary>
        private void autoAdjustDocumentRecursivelyAndRefresh()
        {
            this.autoAdjustDocumentRecursively();
            this.reflectNetContentChanged();
        }

            #endregion

        #region paste

        /// <summary>
        /// Pastes a document in the places where there is
        /// no other element in the way.
        /// </summary>
        /// <param name="docToPaste"> document to be pasted</param>
        /// <param name="there"> place where to refer the
        /// new document.</param>
        private void pasteDocAt(PNMLDocument docToPaste, Point there)
        {
            // A null document is ignored. An undo point is recorded, and the selection becomes the
            // copies placed directly in the current net; copies nested deeper are not selected.
            // Example: if the copied box starts at (-40,-10) and there is (200,100), it is shifted
            // to (160,90). A box with no negative coordinates is centred on there.
            if (docToPaste == null) return;
            editUndoer.ToUndo();
            Selection.Clear();
            foreach (PNMLElement copied in EditState.Net.CopyFrom(
                ((PNMLNet)docToPaste).ReferredThenRefs).Range)
                if (copied.Container == EditState.Net) Selection.Add(copied);

            if (MathByC.HasNegativeCoordinates(Selection.BoundingBox))
            {
                Selection.Offset(there);
            }
            else Selection.Center = there;
        }

        #endregion paste

        #region search

        /// <summary>
        /// Defines a criterion to search for elements.
        /// </summary>
        private void searchElementOnCriterion()
        {
            // A modal search form opens. On OK the selection is replaced by the matching elements
            // of the current net, and the view is centred on them, or a message says none were
            // found. A form shown with ShowDialog is not disposed when it closes, hence the
            // explicit Dispose.
            SearchElementForm srchFrmChecker = new SearchElementForm();
            DialogResult resultOk = srchFrmChecker.ShowDialog();
            if (resultOk == DialogResult.OK)
            {
                Selection.Clear();
                Selection.AddRange(
                    srchFrmChecker.GetElements(Selection.Net));
                if (Selection.IsEmpty) MessageBox.Show("No elements found!");
                else
                {
                    centerAsPnml = Selection.Center.ToF(); //brings nearest element to view!
                }


            }

 
 
            srchFrmChecker.Dispose();
        }

 

        #endregion search
    }
}
