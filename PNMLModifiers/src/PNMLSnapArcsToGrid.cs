/*
 * Snaps every arc support point in the selection, including virtual arcs, to the current grid.
 * Applies is a dry run of the same loop.
 */
using PNML;
using Drawing;

namespace PNMLModifiers
{
	public class PNMLSnapArcsToGrid : PNMLGridBasedModifier
	{
		public PNMLSnapArcsToGrid(GridProvider g) : base(g){}

		public override bool Applies(IPNMLSelectionRO sel)
		{ return _snapArcsToGrid(sel,false); }

		public override void Apply(IPNMLSelection sel)
		{ _snapArcsToGrid(sel,true); }

		private bool _snapArcsToGrid(IPNMLSelectionRO sel, bool reallyDoIt)
		{
			bool hit = false; 
			foreach (PNMLArc arc in sel.ArcsWithVirtual)
				for (int i=1; i<=arc.SupportPoints.Count; i++)
				{
					System.Drawing.Point 
						p = arc.SupportPoints[i],
						q = Grid.Snapped(p);
					
					if (!q.Equals(p))
					{
						// In check mode the first point that is off the grid settles the answer,
						// so the scan stops there.
						if(!reallyDoIt) return true; // antedate return
						// In apply mode every off-grid point is replaced, and the result reports
						// whether any point changed.
						hit = true; arc.SupportPoints[i] = q;
					}
				}
			return hit;
		}
	}
}
