using System;
using System.Drawing;
using PNML;
using PNML.Collections;

namespace PNMLModifiers
{
	/// <summary>
  /// This modifier unoverlaps while theion rest stay in place.
	/// </summary>
	public class PNMLUnOverlapWithRest : PNMLModifier
	{
		public override bool Applies(IPNMLSelectionRO sel)
		{
			return shiftToAvoidOverlap (sel, false);
		}

		public override void Apply(IPNMLSelection sel)
		{
			shiftToAvoidOverlap (sel, true);
		}
		
        private static bool shiftToAvoidOverlap (IPNMLSelectionRO sel, bool reallyDoIt)
        {
			IPNMLNet net = sel.Net;
			if (net == null)
				return false;
		    PNMLs<PNMLNode> notForSchifting = new PNMLs<PNMLNode>();
			foreach (PNMLNode node in net.Nodes)
				if (!(node is IPNMLHollow) && !sel.Contains (node))
					notForSchifting.Add (node);
		    Point shift = new Point(0, 0);
		    foreach (PNMLNode node in sel.Nodes)
				if (!(node is IPNMLHollow))
					shift = node.ShiftFurtherDownRightRequiredToAvoidMoreThanHalfOverlapping (notForSchifting, shift);
			// Each selected non-hollow node passes the shift found so far to the next, so one
			// shared offset builds up; if it stays (0, 0), Applies reports false and Apply leaves
			// everything unmoved.
			if (shift.IsEmpty)
				return false;
			if (reallyDoIt)
			    foreach (PNMLElement elem in sel)
					elem.Offset (shift);
			return true;
        }
	}
}
