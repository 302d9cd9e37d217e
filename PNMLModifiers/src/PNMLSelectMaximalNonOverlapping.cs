/*
 * Replaces the selection with a subset of its nodes whose bounds do not intersect, so arcs and
 * other non-node elements drop out. A greedy pass in enumeration order builds the subset, then a
 * second pass lets a larger node replace a kept node it encloses.
 */
using System.Collections.Generic;

using PNML;
using PNML.Collections;
using Drawing;

namespace PNMLModifiers
{
	public class PNMLSelectMaximalNonOverlapping : PNMLModifier
	{
		/// <summary>
		/// this chooses the largest subsets of nodes that don't overlap each other
		/// </summary>
		private static IPNMLs<PNMLNode> maximalNonOverlappingSubset(IPNMLEnumerable<PNMLNode> nodes)
		{
			PNMLs<PNMLNode> maximalPart = new PNMLs<PNMLNode>();
			PNMLs<PNMLNode> notSoFirstFit = new PNMLs<PNMLNode>();
			// First fit: a node joins if it intersects none already kept; otherwise it waits for
			// the second pass.
			foreach(var curNode in nodes)
				if(!overlapsWith(curNode, maximalPart))
					maximalPart.Add(curNode);
				else
					notSoFirstFit.Add(curNode);
			// For each rejected node enclosing a kept node, the kept node is taken out and the
			// larger node goes in only if it then intersects nothing; otherwise the kept node goes
			// back.
			foreach (var curNSFF in notSoFirstFit)
				foreach (var curMax in maximalPart.Clone())
					if (contains(curNSFF, curMax))
					{
						maximalPart.Remove(curMax);
						if (!overlapsWith(curNSFF, maximalPart))
							maximalPart.Add(curNSFF);
						else
							maximalPart.Add(curMax);
					}
			return maximalPart;
		}

		private static bool overlapsWith(PNMLNode b, IPNMLEnumerable<PNMLNode> blocks)
		{
			foreach (var curEl in blocks)
				if (b.Bounds.IntersectsWith(curEl.Bounds))
					return true;
			return false;
		}

		private static bool contains(PNMLNode bMajor, PNMLNode bMinor)
		{
			return MathByC.Within(bMinor.Bounds, bMajor.Bounds);
		}

		public override bool Applies(IPNMLSelectionRO sel)
		{
			return ! sel.IsEmpty;
		}

		public override void Apply(IPNMLSelection sel)
		{
			IPNMLSelectionRO maximalNonOverlapping = From<PNMLNode>.ToSelection(maximalNonOverlappingSubset(sel.Nodes));
			sel.Clear();
			sel.AddRange(maximalNonOverlapping);
		}
	}
}
