using System;
using System.Collections.Generic;

using PNML;
using PNMLModifiers;
using PNMLUtilities;

namespace PNMLReductions.Murata
{
	/// <summary>
	/// <i> Find a place which has exactly one incoming arc and one outgoing arc,<br/>
	/// where the input transition and the output transition are the same and<br/>
	/// the place holds tokens in the current marking.</i><br/>
	/// The place and its arcs are removed.<br/>
	/// This is the same check and reduction as for self-loop transitions, but applied to places<br/>
	/// instead. The step is repeated until it no longer applies.
	/// </summary>
	public class EliminationOfSelfLoopPlaces : PNMLFixedPointModifier
	{
		/// <summary>
		/// Wraps the single step in a fixed-point modifier, so self-loop places are removed one per
		/// step until none is left.
		/// </summary>
		public EliminationOfSelfLoopPlaces() :
			base(
				new EliminationOfSelfLoopPlacesStep()
				)
		{

		}
	}

	public class EliminationOfSelfLoopPlacesStep : PNMLReduction
	{
		/// <summary>
		/// Checks<br/>
		/// 1a. one pre and post transition for a place<br/>
		/// 1b. same transition<br/>
		/// 2a. place has at least one token<br/>
		/// 3. the place and the transition only have connection from flow arcs.<br/>
		/// True when all is applyable<br/>
		/// Q. should we accept multiple connections?? atm only one arc each dir
		/// </summary>
		/// <param name="sel"></param>
		/// <returns></returns>
		public override bool Applies(PNML.IPNMLSelectionRO sel)
		{

			// With fewer than two places the step never applies, so at least one place always
			// remains.
			if (sel.Places.Count < 2) return false;
			foreach (PNMLPlace p in sel.Places)
			{
				// A self-loop place is removed only while it holds tokens, so removing it never
				// disables its transition.
				if (p.Marking.Count > 0 && //more tokens
					p.PreDerefBag.TotalCount == 1 &&
					p.PostDerefBag.TotalCount == 1)
				{
					// Iterates the pre bag here but the pre set in Reduce; with a total count of
					// one, both yield the same single transition.
					foreach (PNMLTransition trans in p.PreDerefBag)
					{
						if (p.PostDerefSet.Contains(trans) &&
							p.HasOnlyFlowArcs && trans.HasOnlyFlowArcs)
						{
							return true;
						}
					}
				}
			}
			return false;
		}

		public override StringToStringCollection Reduce(PNML.IPNMLSelection sel)
		{
			StringToStringCollection result = new StringToStringCollection();
			if (sel.Places.Count < 2) return result;
			foreach (PNMLPlace p in sel.Places)
			{
				if (p.Marking.Count>0 && //more tokens
					p.PreDerefBag.TotalCount == 1 &&
					p.PostDerefBag.TotalCount == 1)
				{
					foreach (PNMLTransition trans in p.PreDerefSet)
					{
						if (p.PostDerefSet.Contains(trans) &&
							p.HasOnlyFlowArcs && trans.HasOnlyFlowArcs)
						{
							//Red
							sel.Remove(p);
							// The arcs are removed from the selection while the place still
							// exists, and the place is deleted afterwards.
							foreach (PNMLArc arc in p.ConnectingArcs)
							{
								sel.Remove(arc);
							}
							p.Delete();
							// Returns an empty result, because removing the place merges no ids.
							return result;
						}
					}
				}
			}
			return result;
		}
	}
}
