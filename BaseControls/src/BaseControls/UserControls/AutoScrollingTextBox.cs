/*
 * A TextBox that turns its horizontal and vertical scrollbars on or off to match the measured size
 * of its text. The constructor, every text change and the multiline, visibility and resize events
 * all call reEvaluateScrollbarPresence. That method measures the text with the box's font, wrap
 * and direction settings and compares the result, with some headroom, against the control's width
 * and height. A hidden box is skipped, and becoming visible triggers a fresh measurement.
 */
using System;
using System.Windows.Forms;
using System.Drawing;
using System.ComponentModel;

namespace BaseControls.UserControls
{
    public class AutoScrollingTextBox : TextBox
    {
        /// <summary>
        /// Created in InitializeComponent and disposed in Dispose when disposing is true.
        /// </summary>
        private System.ComponentModel.Container components;

        public AutoScrollingTextBox() :
            base()
        {
            InitializeComponent();
            // Runs once at construction; if the box is hidden here, VisibleChanged repeats the
            // check later.
            reEvaluateScrollbarPresence();
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                if (components != null)
                {
                    components.Dispose();
                }
            }
            base.Dispose(disposing);
        }

        
        /// <summary>
        /// Only multiline, visibility and resize are wired here; text changes go through the
        /// OnTextChanged override instead.
        /// </summary>
        [System.Diagnostics.DebuggerStepThrough()]
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();

            this.MultilineChanged += new EventHandler(this.AutoScrollingTextBox_MultilineChanged);
            this.VisibleChanged += new EventHandler(this.AutoScrollingTextBox_VisibleChanged);
            this.Resize += new EventHandler(this.AutoScrollingTextBox_Resize);
        }

        
        private void reEvaluateScrollbarPresence()
        {
            // While hidden, ScrollBars keeps whatever value it had before.
            if (!this.Visible) return;

            Graphics g = null;
            try
            {
                // Discover the text size
                g = this.CreateGraphics();
                // Trailing spaces are counted so that typing spaces can widen the text and bring
                // up a horizontal bar.
                StringFormatFlags sf =
                    StringFormatFlags.MeasureTrailingSpaces;
                if (this.RightToLeft == RightToLeft.Yes)
                    sf |= StringFormatFlags.DirectionRightToLeft;
                if (!this.WordWrap)
                    sf |= StringFormatFlags.NoWrap;
                // Wrapped text is measured at the client width, unwrapped text at int.MaxValue to
                // get its full width; flags follow the box's wrap and direction settings.
                SizeF sz = g.MeasureString(this.Text, this.Font,
                    this.WordWrap ? this.ClientSize.Width : int.MaxValue, new StringFormat(sf));

                // See if we need the horizontal scrollbar
                ScrollBars horzBar = ScrollBars.None;
                // A 10% margin against the full Width: text 100 wide in a box 105 wide gives 110 >
                // 105, so the horizontal bar appears.
                if (sz.Width * 1.1 > this.Width)
                    horzBar = ScrollBars.Horizontal;

                // See if we need the vertical scrollbar
                ScrollBars vertBar = ScrollBars.None;
                // A 25% margin against Height: text 80 high in a box 95 high gives 100 > 95, so
                // the vertical bar appears.
                if (sz.Height * 1.25 > this.Height)
                    vertBar = ScrollBars.Vertical;

                // Set the appropriate combination of scrollbars
                this.ScrollBars = horzBar | vertBar;
            }
            finally
            {
                g.Dispose();
            }
        }

        protected override void OnTextChanged(EventArgs e)
        {
            // Measuring before base raises TextChanged lets subscribers see ScrollBars already
            // updated; Invalidate then forces a repaint.
            reEvaluateScrollbarPresence();
            base.OnTextChanged(e);

            this.Invalidate();
        }

        /// <summary>
        /// Each of these handlers re-measures, because the thresholds depend on Width, Height,
        /// visibility and the multiline setting.
        /// </summary>
        private void AutoScrollingTextBox_MultilineChanged(object sender, EventArgs e)
        {
            reEvaluateScrollbarPresence();
        }

        private void AutoScrollingTextBox_VisibleChanged(object sender, EventArgs e)
        {
            reEvaluateScrollbarPresence();
        }

        private void AutoScrollingTextBox_Resize(object sender, EventArgs e)
        {
            reEvaluateScrollbarPresence();
        }
    }
}
