using System.Drawing;

using PNML;
using PNML.Collections;

using PNMLModifiers.Collections;

namespace PNMLModifiers
{
    /// <summary>
    /// This provides well readable-ness for the source code and makes the global layout selectable just alike the rest of modifiers.
    /// </summary>
    public sealed class LayoutUtilities
    {
        public static bool WiderThanHigh(IPNMLSelectionRO sel)
        {
            Rectangle total = sel.BoundingBox;
            // Without a net, only the selection's own bounding box is compared.
            if (sel.Net == null)
                return total.Width > total.Height;
            Rectangle net = sel.Net.ContentAsSelection.BoundingBox;
            // The net's box and the selection's box are added dimension by dimension before
            // comparing.
            return net.Width + total.Width > net.Height + total.Height;
        }
    }
}
