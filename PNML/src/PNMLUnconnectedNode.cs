/*
 * Base for nodes that take part in no arcs: its overrides report no input or output arcs and no
 * connected elements.
 */
using PNML.Collections;
using PNMLUtilities;

namespace PNML
{
    public abstract class PNMLUnconnectedNode : PNMLNode
    {
        #region Constructors

        protected PNMLUnconnectedNode(System.Drawing.Point center, System.Drawing.Size dimension,
                            IPNMLNet parent, string id)
            : base(center, dimension, parent, id)
        {
        }

        #endregion 

        #region class-specific overriders

        /// <summary>
        /// Each call builds a fresh empty collection, so callers never share one instance.
        /// </summary>
        public override IPNMLsRO<PNMLArc> InputArcsWithVirtual
        {
            get { return new PNMLs<PNMLArc>(); }
        }

        public override IPNMLsRO<PNMLArc> OutputArcsWithVirtual
        {
            get { return new PNMLs<PNMLArc>(); }
        }

        public override IPNMLsRO<PNMLElement> ConnectedElements
        {
            get { return new PNMLs<PNMLElement>(); }
        }

        #endregion class-specific overriders
    }
}
