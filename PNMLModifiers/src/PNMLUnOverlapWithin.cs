  /*
   * Moves overlapping nodes of a positioned selection apart. It visits the non-hollow nodes sorted
   * by cX, then cY, and offsets each one by the shift that the node computes against that set.
   * Applies runs the same pass without moving anything and reports whether any node would move.
   */
  using System;

using PNML;
using PNML.Collections;

using Drawing;
using System.Drawing;

namespace PNMLModifiers
{
	public class PNMLUnOverlapWithin : PNMLModifier
	{
		public PNMLUnOverlapWithin()
		{
			_nodesByCxThenCy = new PNMLSorter<PNMLNode>(cXThencY);
		}

		public override bool Applies(IPNMLSelectionRO sel)
		{
			return shiftToAvoidOverlap(sel, false);
		}

		public override void Apply(IPNMLSelection sel)
		{
			shiftToAvoidOverlap(sel, true);
		}

		/// <summary>
		/// Static, yet reassigned on every constructor call with the same comparer.
		/// </summary>
		private static PNMLSorter<PNMLNode> _nodesByCxThenCy;

		private static int cXThencY(PNMLNode n1, PNMLNode n2)
		{
			int result = n1.cX.CompareTo(n2.cX);
			if (result == 0)
				result = n1.cY.CompareTo(n2.cY);
			return result;
		}

		private static bool shiftToAvoidOverlap(IPNMLSelectionRO sel, bool reallyDoIt)
		{
			if (!sel.HasPosition) return false;
			var firstTouched = new PNMLs<PNMLNode>();
			foreach (var n in sel.Nodes)
				if (!(n is IPNMLHollow))
					firstTouched.Add(n);
			bool stuffChanged = false;
			// Nodes moved earlier in this loop are already at their new place when later nodes
			// compute their shift.
			foreach (var curr in _nodesByCxThenCy.Sorted(firstTouched))
			{
				Point shifted = curr.ShiftFurtherDownRightRequiredToAvoidMoreThanHalfOverlapping(firstTouched, Point.Empty);
				if (!shifted.IsEmpty)
					if (reallyDoIt)
					{
						curr.Offset(shifted);
						stuffChanged = true;
					}
					else
						return true;
			}
			return stuffChanged;
		}
	}
}
