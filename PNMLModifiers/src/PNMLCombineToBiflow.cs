/*
 * Merges selected transition-place arcs that join the same transition and place into the first
 * such arc met, summing consumed and produced token counts and combining their types. Applies runs
 * the same scan as Apply but stops at the first mergeable pair without changing anything, while
 * Apply removes each later duplicate from the selection and then deletes it.
 */
using System.Collections.Generic;

using PNML;
using PNML.Collections;

namespace PNMLModifiers
{
	public class PNMLCombineToBiflow : PNMLModifier
	{
		public override bool Applies(IPNMLSelectionRO sel)
		{
			// Maps each transition and place pair to the first selected arc touching both; a later
			// arc with the same transition and place is a candidate to merge.
			var firstTouched = new Dictionary<KeyValuePair<PNMLElement, PNMLElement>, PNMLTransPlaceArc>();
			foreach (var elem in sel.Clone())
				if (elem is PNMLTransPlaceArc)
				{
					var arc2Current = (PNMLTransPlaceArc)elem;
					var key = new KeyValuePair<PNMLElement, PNMLElement>(arc2Current.transNode, arc2Current.placeNode);
					PNMLTransPlaceArc arc1;
					if (!firstTouched.TryGetValue(key, out arc1))
						firstTouched[key] = arc2Current;
					else
					{
						if (canSwallow(arc1, arc2Current))
							return true;
					}
				}
			return false;
		}
		public override void Apply(IPNMLSelection sel)
		{
			var firstTouched = new Dictionary<KeyValuePair<PNMLElement, PNMLElement>, PNMLTransPlaceArc>();
			// Walking a clone lets the loop remove merged arcs from the selection while it
			// iterates.
			foreach (var elem in sel.Clone())
				if (elem is PNMLTransPlaceArc)
				{
					var arc2Current = (PNMLTransPlaceArc)elem;
					var key = new KeyValuePair<PNMLElement, PNMLElement>(arc2Current.transNode, arc2Current.placeNode);
					PNMLTransPlaceArc arc1;
					if (!firstTouched.TryGetValue(key, out arc1))
						firstTouched[key] = arc2Current;
					else
					{
						if (canSwallow(arc1, arc2Current))
						{
							// Taken out of the selection before swallow deletes it, so the
							// selection does not keep the deleted arc.
							sel.Remove(arc2Current);
							swallow(arc1, arc2Current);
						}
					}
				}
		}

		private static bool canSwallow(PNMLTransPlaceArc arc1, PNMLTransPlaceArc arc2)
		{
			if (arc2 == null)
				return false;
			if (arc2 == arc1)
				return false;
			if (arc2.transNode == arc1.transNode && arc2.placeNode == arc1.placeNode)
				return true;
			return false;
		}
		private static void swallow(PNMLTransPlaceArc arc1, PNMLTransPlaceArc arc2)
		{
			if (!canSwallow(arc1, arc2))
				return;
			// Example: arcs consuming 1 and 2 tokens leave arc1 consuming 3.
			arc1.SetNrTokensConsumed(arc1.NrTokensConsumed + arc2.NrTokensConsumed);
			arc1.SetNrTokensProduced(arc1.NrTokensProduced + arc2.NrTokensProduced);
			arc1.SetFullType(PNMLTransPlaceArc.CombinedTypes(arc2.FullType , arc1.FullType));
			// arc1 keeps its own route if it has one; arc2's support points are taken over only
			// when arc1 has none.
			if(arc1.SupportPoints.Count==0)
				arc1.SupportPoints.AddRange(arc2.SupportPoints);
			arc2.Delete();
		}

	}
}
