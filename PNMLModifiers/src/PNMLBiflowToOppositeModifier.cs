/*
 * Replaces each biflow transition-place arc in the selection with two arcs. A new inflow arc takes
 * over the tokens the biflow arc consumed, and the original arc keeps zero consumed tokens.
 */
using PNML;

namespace PNMLModifiers
{
	public class PNMLBiflowToOppositeModifier : PNMLModifier
	{
		public override bool Applies(IPNMLSelectionRO sel)
		{
			foreach (PNMLElement elem in sel)
				if(elem is PNMLTransPlaceArc && ((PNMLTransPlaceArc)elem).FullType=="biflow")
					return true;
			return false;
		}

		public override void Apply(IPNMLSelection sel)
		{
			// The loop runs over a clone because the body adds the new arcs to sel.
			foreach (PNMLElement elem in sel.Clone())
			if (elem is PNMLTransPlaceArc)
			{
				PNMLTransPlaceArc arc = (PNMLTransPlaceArc) elem;
				if(arc.FullType == "biflow")
					sel.Add( splitArc(arc) );
			}
		}

		private static PNMLTransPlaceArc splitArc(PNMLTransPlaceArc arc)
		{
			// The new arc links the same transition and place, and gets the original's name,
			// description and support-point route.
			PNMLTransPlaceArc split = new    PNMLTransPlaceArc ( "inflow", arc.transNode, arc.placeNode);
			split.Name 				= arc.Name;
			split.Description 		= arc.Description;
			split.SupportPoints.Clear(); 
			split.SupportPoints.AddRange(arc.SupportPoints);
			split.SetNrTokensConsumed(arc.NrTokensConsumed);
			// Consumption moves to the new arc, so the total consumed is unchanged: 3 consumed
			// becomes 3 on the inflow arc and 0 on the original.
			arc.	   SetNrTokensConsumed(0);
			return split;
		}
	}
}
