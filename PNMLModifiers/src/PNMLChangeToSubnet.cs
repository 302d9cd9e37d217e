using PNML;
using PNML.Collections;

using PNMLModifiers.Collections;

namespace PNMLModifiers
{
    /// <summary>
    /// This modifier brings subnetting to PNML.
    /// It creates a PNML page from the selection.
    /// </summary>
    /// <description>
    /// The created page is put in the place of the given selection.
    /// </description>
    public class PNMLChangeToSubnet : PNMLSelectSubnettable
    {
        /// <summary>
        /// Applies to a selection containing nodes.
        /// </summary>
        /// <param name="sel">Given selection.</param>
        /// <returns>True if the given selection contains at least one node.</returns>
        public override bool Applies(IPNMLSelectionRO sel)
        {
            return ! sel.Nodes.IsEmpty;
        }

        /// <summary>
        /// Changes the given selection into a subnet, i.e. a page.
        /// </summary>
        /// <param name="sel">Given selection.</param>
        /// <remarks>
        /// While doing this, places connected to elements outside the selection are kept,
        /// and the page refers to them through reference places.
        /// </remarks>
        public override void Apply(IPNMLSelection sel)
        {
            if (!Applies(sel))
                return;
            // The base call may change sel, so boundary places are collected only afterwards.
            base.Apply(sel);
            PNMLs<PNMLRefOrPlace> stillhas = new PNMLs<PNMLRefOrPlace>();
            // Places connected to anything outside the selection are kept in the outer net and are
            // referenced from the page.
            foreach (PNMLRefOrPlace node in sel.RefOrPlaces)
              if (! sel.Includes(node.ConnectedElements))
                stillhas.Add(node);
            
            PNMLPage net = new PNMLPage(sel.Center, PNMLNode.DefaultSize, sel.Net);
            // A page made from a single node takes over that node's position, name and
            // description.
            if (sel.Nodes.Count == 1) {
                PNMLNode node = sel.Nodes.One;
                net.Center = node.Center;
                net.Name = node.Name;
                net.Description = node.Description;
            } else {
                net.Name = sel.Net.Name;
                net.Description = sel.Net.Description;
            }
            IPNMLBijection<PNMLElement,PNMLElement> copyMap = net.net.CopyFrom(sel);
            foreach (PNMLRefOrPlace elem in stillhas)
            {
              // Every kept place must be mapped to a place in the page copy, since place is used
              // without a null check.
              PNMLPlace place = copyMap.Of(elem) as PNMLPlace;
              PNMLReferencePlace refPlace = new PNMLReferencePlace(place.Center, PNMLRefOrPlace.DefaultSize, elem, net.net);
              // The copied place is replaced by a reference place to the outer place, keeping its
              // arcs inside the page.
              PNMLMergeNodes.Swallow(refPlace, place);
            }
            // Selected nodes are deleted, apart from the kept boundary places.
            From<PNMLNode>.ToSelection(sel.Nodes).Except(From<PNMLRefOrPlace>.ToSelection(stillhas)).Delete();
            sel.Clear ();
            sel.Add (net);
        }
    }
}
