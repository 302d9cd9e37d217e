/*
 * Stores three drawing defaults (line color, fill color, line width), starting at black, black and
 * 1. Each one raises its own parameterless notification when it changes. The setters compare the
 * old and new values with Equals and return early when they match, so assigning the current value
 * notifies nobody. Each event uses explicit add/remove accessors over a private delegate field,
 * which the matching setter invokes.
 */
using System;

namespace PNMLImaging
{
    public abstract class GenericCanvas
    {

        public delegate void DefaultLineColorChangedEventHandler();
        public delegate void DefaultFillColorChangedEventHandler();
        public delegate void DefaultLineWidthChangedEventHandler();

        /// <summary>
        /// Backing delegates for the three events; += and -= combine or drop handlers, and null
        /// means no subscriber, which is why each setter checks before invoking.
        /// </summary>
        private DefaultLineColorChangedEventHandler DefaultLineColorChangedEvent;
        private DefaultFillColorChangedEventHandler _defaultFillColorChangedEvent;
        private DefaultLineWidthChangedEventHandler DefaultLineWidthChangedEvent;

        private System.Drawing.Color _defaultLineColor = System.Drawing.Color.Black;
        private System.Drawing.Color _defaultFillColor = System.Drawing.Color.Black;
        private int _defaultLineWidth = 1;

        public System.Drawing.Color DefaultLineColor
        {
            get { return _defaultLineColor; }
            set
            {
                // Color.Equals also compares known-color identity, not just ARGB, so setting a
                // FromArgb color with the same ARGB as a named color still counts as a change and
                // fires the event.
                if (_defaultLineColor.Equals(value)) { return; }
                _defaultLineColor = value;
                // The value is stored before handlers run, so a handler that reads
                // DefaultLineColor already sees the new color.
                if (DefaultLineColorChangedEvent != null)
                { DefaultLineColorChangedEvent(); }
            }
        }
        public event DefaultLineColorChangedEventHandler DefaultLineColorChanged
        {
            add
            {
                DefaultLineColorChangedEvent += value;
            }
            remove
            {
                DefaultLineColorChangedEvent -= value;
            }
        }

        public System.Drawing.Color DefaultFillColor
        {
            get { return _defaultFillColor; }
            set
            {
                if (_defaultFillColor.Equals(value)) { return; }
                _defaultFillColor = value;
                if (_defaultFillColorChangedEvent != null)
                { _defaultFillColorChangedEvent(); }
            }
        }

        public event DefaultFillColorChangedEventHandler DefaultFillColorChanged
        {
            add
            {
                _defaultFillColorChangedEvent += value;
            }
            remove
            {
                _defaultFillColorChangedEvent -= value;
            }
        }

        public int DefaultLineWidth
        {
            get { return _defaultLineWidth; }
            set
            {
                // No range check is made, so zero or negative widths are stored and announced like
                // any other change.
                if (_defaultLineWidth.Equals(value)) { return; }
                _defaultLineWidth = value;
                if (DefaultLineWidthChangedEvent != null)
                { DefaultLineWidthChangedEvent(); }
            }
        }

        public event DefaultLineWidthChangedEventHandler DefaultLineWidthChanged
        {
            add
            {
                DefaultLineWidthChangedEvent += value;
            }
            remove
            {
                DefaultLineWidthChangedEvent -= value;
            }
        }
    }
}
