#region Using directives

using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Diagnostics;
using System.Windows.Forms;

using PNML;
using PNML.Collections;
using PNMLIO;
using PNMLTokenGame;
using PNMLUtilities;
using PNMLImaging;

#endregion

namespace BririBex.UserControls
{
    /// <summary>
    /// Diagram viewer that lets the user drag copies of connected parts of its net.
    /// </summary>
    public class DiagramStencilViewer : DiagramViewer // not really a stencil
    {
        #region Private Data

        /// <summary> The required designer variable. </summary>
        private Container components;

        #endregion

        #region Constructors

        /// <summary>
        /// Initializes a new instance of the <see cref="T:DiagramStencilViewer"/> class.
        /// </summary>
        public DiagramStencilViewer()
        {

            // This call is required by the designer.
            InitializeComponent();
        }

        #endregion

        #region Event Handling

        /// <exclude />
        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null) // i.e., if managed resources exist
            {
                components.Dispose();
            }
            base.Dispose(disposing); // always call to
            // ensure that unmanaged resources created by base class also get disposed
        }

        /// <summary>
        /// Handles the MouseDown windows event.
        /// </summary>
        protected override void OnMouseDown(MouseEventArgs e)
        {
            base.OnMouseDown(e);
            Selection.Clear();
            // Uses the down point that the base handler has just set, so base.OnMouseDown must run
            // first. NearestNode skips hollow nodes, so a block is picked where its box is pressed.
            PNMLNode clickedNode = EditState.Net.ContentAsSelection.NearestNode(base.pnmlMouseDownPoint);
            foreach (PNMLNode node in EditState.Net.ContentAsSelection.Nodes)
                if (node is IPNMLHollow && node.Bounds.Contains(base.pnmlMouseDownPoint)) clickedNode = node;
            if (clickedNode != null)
            {
                // The whole weakly connected group is selected, so a drag carries the clicked node
                // together with everything linked to it, in either direction.
                Selection.AddRange(new PNMLSelection(clickedNode).WeaklyConnectedClosure);
            }
            this.Invalidate();
        }

        /// <summary>
        /// Handles the required operations when the application sets the value of <see cref="P:DiagramViewer.Dragging"/>.
        /// </summary>
        protected void draggingChanged()
        {
            if (!dragging.Value)
            { // done dragging: no longer have to know about the selection
                // Ending a drag always drops the selection, even when the drag never started.
                Selection.Clear();
                this.Invalidate();
                return;
            }

            // Nothing is dragged when the click missed every node, and the flag is left set.
            if (Selection.IsEmpty) { return; } // no selection to drag.

            PNMLDocument dragDocument = Selection.AsDocument;
            // Centring on the click point keeps the dragged copy positioned relative to the cursor
            // where the drag began.
            dragDocument.Center = this.pnmlMouseDownPoint;
            dragDocument.ShiftOriginsToCenter();

            // start the drag & drop operation
            this.DoDragDrop(CopyPaste.PNMLDataObject(dragDocument), DragDropEffects.Copy);
            // DoDragDrop blocks until the drop completes or is cancelled, so resetting the flag
            // here ends the drag and re-enters this observer to clear the selection.
            dragging.Value = false;
        }
        #endregion

        private void DiagramStencilViewer_Load(object sender, EventArgs e)
        {
            // The observer is attached on Load, so changes to the dragging flag before then are
            // not handled here.
            this.dragging.AddObserver(new ObserverDelegate(this.draggingChanged));
        }


        #region Component Designer generated code

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        [DebuggerStepThrough]
        private void InitializeComponent()
        {
            this.SuspendLayout();
            // 
            // DiagramStencilViewer
            // 
            this.Name = "DiagramStencilViewer";
            this.Load += new System.EventHandler(this.DiagramStencilViewer_Load);
            this.ResumeLayout(false);

        }
        #endregion
    }
}
