using PNML;
using PNML.Collections;

namespace PNMLModifiers
{
    /// <summary>
    /// Removes one support point from an arc.
    /// </summary>
    public class PNMLRemoveSupportPoint : PNMLElementModifier
    {
        private readonly SupportPointProvider _supportPointer;

        /// <summary>
        /// Creates a provider of support points from an arc.
        /// </summary>
        /// <param name="supportPointer">Decides which one to select: first, last, random.</param>
        public PNMLRemoveSupportPoint(SupportPointProvider supportPointer)
        {
            this._supportPointer = supportPointer;
        }

        /// <summary>
        /// Applies the provider on the given arc or an empty selection.
        /// </summary>
        /// <param name="elem">Some arc.</param>
        /// <returns>True if the element is an arc and "removing" can be applied.</returns>
        public override bool Applies(PNMLElement elem)
        {
            if (!(elem is PNMLArc))
                return false;
            // The provider returns a 1-based index of a support point; 0 means that no support
            // point was hit.
            return _supportPointer(elem as PNMLArc) > 0;
        }

        /// <summary>
        /// Applies a support point provider on the given element if it applies.
        /// </summary>
        /// <param name="elem">Given element.</param>
        public override void Apply(PNMLElement elem)
        {
            if (!Applies(elem))
                return;
            PNMLArc arc = elem as PNMLArc;
            // The provider is called again here, so it must give the same index as in Applies.
            arc.SupportPoints.RemoveAt(_supportPointer(arc));
        }
    }

}
