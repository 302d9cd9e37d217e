using System;
using System.Collections.Generic;

using PNMLModifiers;
using PNMLProperties;
using PNML;
using PNMLUtilities;

namespace PNMLReductions.Murata
{
	/// <summary>
	/// A reduction step on nets that removes a self-loop transition.<br/>
	/// It applies when the selection holds at least 2 transitions and one of them has:<br/>
	///	1. exactly one pre place and one post place,<br/>
	///	2. the same place as pre and post place,<br/>
	///	3. only flow arcs, on both the transition and the place.<br/>
	/// The result (when applicable):<br/>
	/// the transition and its connecting arcs are removed from the selection,<br/>
	/// and the transition is deleted. One transition is removed per step.
	/// </summary>
	public class EliminationOfSelfLoopTransitionsStep : PNMLReduction
	{

		public override bool Applies(PNML.IPNMLSelectionRO sel)
		{
			// With fewer than two transitions the step never applies, so the last transition is
			// never removed.
			if (sel.Transitions.Count < 2) return false;
			foreach (PNMLTransition p in sel.Transitions)
			{
				if (p.PreDerefBag.TotalCount == 1 &&
					p.PostDerefBag.TotalCount == 1)
				{
					// The loop runs at most once, since the pre bag has a total count of one.
					foreach (PNMLPlace place in p.PreDerefSet)
					{
						if(p.PostDerefSet.Contains(place)&&
							place.HasOnlyFlowArcs && p.HasOnlyFlowArcs)
						{
							return true;
						}
					}
				}
			}
			return false;
		}

		/// <summary>
		/// Repeats the test in Applies and acts on the first match, so the two must be kept in
		/// step.
		/// </summary>
		public override StringToStringCollection Reduce(IPNMLSelection sel)
		{
			StringToStringCollection result = new StringToStringCollection();
			if (sel.Transitions.Count < 2) return result;
			foreach (PNMLTransition p in sel.Transitions)
			{
				if (p.PreDerefBag.TotalCount == 1 &&
					p.PostDerefBag.TotalCount == 1)
				{
					foreach (PNMLPlace place in p.PreDerefSet)
					{
						if (p.PostDerefSet.Contains(place)&& 
							place.HasOnlyFlowArcs && p.HasOnlyFlowArcs)
						{
							// Red
							sel.Remove(p);
							// The transition is removed from the selection before its arcs, and it
							// is deleted only after both removals.
							foreach (PNMLArc arc in p.ConnectingArcs)
							{
								sel.Remove(arc);
							}
							p.Delete();
							// Returns an empty collection, because removing a self-loop transition
							// merges no ids.
							return new StringToStringCollection();
						}
					}
				}
			}
			return result;
		}
	}
}
