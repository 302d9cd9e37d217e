/*
 * Pushes the rest of the net apart along one axis so nothing overlaps the selection's margined
 * bounding box. Applies and Apply share shiftAside: with reallyDoIt false it only reports whether
 * a shift would happen, and with true it also moves the elements. The band of elements considered
 * is either the whole net except the selection, or, when compact, only the elements lying across
 * the box's span on the other axis. The band is split at the selection's center, and each half is
 * moved away by just enough to clear the box.
 */
using System;
using System.Drawing;

using PNML;

namespace PNMLModifiers
{
	public class PNML1DStretcher : PNMLHVAdjustment
    {
		private readonly bool m_compact;
		public PNML1DStretcher(bool vertically, bool compact) : base(vertically) {
			m_compact = compact;
		}

		public override bool Applies(IPNMLSelectionRO sel) { return shiftAside(sel,false); } 
		public override void Apply(  IPNMLSelection sel) { shiftAside(sel,true); } 

		private bool shiftAside(IPNMLSelectionRO sel, bool reallyDoIt)
		{
			if (!sel.HasPosition) return false;

			// Stays false unless one of the two halves needs a non-zero shift; this is what
			// Applies reports.
			bool moving;
			Rectangle box = sel.BoundingBoxMargined;
			IPNMLSelectionRO band;
			if(vertically)		
			{
				if(m_compact)
					band = sel.Net.ContentAsSelection.	LeftOf (box.Right).
													RightOf(box.Left).
													Except(sel);
				else
					band = sel.Net.ContentAsSelection.Except(sel);
					
				moving = false;
				IPNMLSelection above = band.Above(sel.Center.Y);
				if(above.HasPosition)
				{
					// Min with 0 keeps the shift zero or negative, so the upper group is only
					// pushed further up. For example, box.Top 100 and a group bottom of 120 give
					// -20; a group bottom of 90 gives 0, and nothing moves.
					int offset = Math.Min(0,box.Top - above.BoundingBox.Bottom);
					if(offset != 0) {
						moving = true; if(reallyDoIt) above.Offset(new Point(0,offset));
					}
				}
				// The lower group is everything in the band not in the upper group, so no element
				// is shifted twice.
				IPNMLSelection below = band.Except(above);
				if(below.HasPosition)
				{
					// Max with 0 keeps this shift zero or positive. For example, box.Bottom 200
					// and a group top of 180 move the group by +20.
					int offset = Math.Max(0,box.Bottom - below.BoundingBox.Top);
					if(offset != 0) {
						moving = true; if(reallyDoIt) below.Offset(new Point(0,offset));
					}
				}
			} else
			{
				if(m_compact)
					band = sel.Net.ContentAsSelection.	 Above(box.Bottom).
														 Below(box.Top).
														Except(sel);
				else
					band = sel.Net.ContentAsSelection.	     Except(sel);
					
				moving = false;
				IPNMLSelection left = band.LeftOf(sel.Center.X);
				if(left.HasPosition)
				{
					int offset = Math.Min(0,box.Left - left.BoundingBox.Right);
					if(offset != 0) {
						moving = true; if(reallyDoIt) left.Offset(new Point(offset,0));
					}
				}
				IPNMLSelection right = band.Except(left);
				if(right.HasPosition)
				{
					int offset = Math.Max(0,box.Right - right.BoundingBox.Left);
					if(offset != 0) {
						moving = true; if(reallyDoIt) right.Offset(new Point(offset,0));
					}
				}
			}
			return moving;
		}
	}
}
