using System.Collections.Generic;
using System.Drawing;

using PNML;
using PNML.Collections;

using PNMLModifiers.Collections;

namespace PNMLModifiers
{
    /// <summary>
    /// A 1 token marked trivial sound Petri Workflow is returned
    /// </summary>
    /// <description>
    /// The main use of this will be in testing Interference/mapping workflows
    /// With the list of embedded pairs, it should be easier to test whether, e.g., a marking embedding works.
    /// </description>
    public class PNMLTrivialPWorkflowWithToken : PNMLModifier
    {
        /// <summary>
        /// A trivial implementation returning always true
        /// </summary>
        /// <param name="sel"></param>
        /// <returns>true</returns>
        public override bool Applies(IPNMLSelectionRO sel)
        {
            // Always applies, even to an empty selection or a missing net.
            return true;
        }
        /// <summary>
        /// a 1 token marked trivial sound Petri Workflow is returned
        /// If there is already a net selected, it will overlay with tha one as well (not necessarily exactly upon)
        /// </summary>
        /// <param name="sel"></param>
        public override void Apply(IPNMLSelection sel)
        {
            IPNMLNet net = sel.Net;
            // A missing net is replaced by a new document, but the selection keeps its own net
            // value.
            if (sel.Net == null)
                net = new PNMLDocument();

            // Both places start at Point.Empty, so they overlap each other and any content already
            // at the origin.
            PNMLPlace I = new PNMLPlace(false, false, Point.Empty, PNMLRefOrPlace.DefaultSize, net);
            PNMLPlace O = new PNMLPlace(false, false, Point.Empty, PNMLRefOrPlace.DefaultSize, net);

            sel.Add(I);
            sel.Add(O);
            sel.AddRange(PNMLConnectHereWithType.Connect(I, O, "inflow"));

            // The token goes on only after connecting, giving the one-token initial marking on the
            // input place.
            I.Marking.Add(new PNMLTokenContent()); // no matter what token is given
        }
    }
}
