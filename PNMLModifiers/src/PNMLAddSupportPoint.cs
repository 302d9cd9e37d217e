/*
 * Inserts the point from the point provider into an arc's support points, just after the support
 * point the segment provider picks for that arc and point.
 */
using PNML;
using PNML.Collections;
using System.Drawing;

namespace PNMLModifiers
{
	public class PNMLAddSupportPoint : PNMLElementModifier
	{
		private readonly PointProvider _pointer;
		private readonly SegmentProvider _segmentSelector;
		public PNMLAddSupportPoint(PointProvider pointer, SegmentProvider segmentSelector)
		{
			_pointer = pointer;
			_segmentSelector = segmentSelector;
		}
		public override bool Applies(PNMLElement elem)
		{
			if (! (elem is PNMLArc))
				return false;
			return true;
		}
		public override void Apply(PNMLElement elem)
		{
			if (!Applies(elem)) return;
			PNMLArc arc = (PNMLArc)elem;
			Point clicked = _pointer();
			int segmentStartSupportPoint = _segmentSelector(arc, clicked);
			// A result of -1 or less leaves the arc unchanged; 0 puts the point at index 1, after
			// the first support point.
			if (segmentStartSupportPoint > -1)
				arc.SupportPoints.Insert(segmentStartSupportPoint+1, clicked);
		}
	}
}
