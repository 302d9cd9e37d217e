using System;
using System.Collections.Generic;

using PNML;
using PNMLModifiers;
using PNMLUtilities;

namespace PNMLReductions.Murata
{
	/// <summary>
	///	<i>> Find a transition and a place, satisfying the following conditions:<br/>
	/// (1) the transition has exactly one input place and one output place,<br/>
	/// (2) the transition is the only output of its input place,<br/>
	/// (3) the input place has input transitions, none of them being the transition itself.<br/>
	/// Then the transition is fused to the input transitions of the place.<br/>
	/// The place and the transition are removed.</i><br/>
	/// The tokens of the place are added to the output places of the transition.<br/>
	/// This net gets smaller.
	/// </summary>
	public class FusionOfSeriesPlaces : PNMLFixedPointModifier
	{
		public FusionOfSeriesPlaces():
			base(new FusionOfSeriesPlacesStep())
		{
		}
	}


	public class FusionOfSeriesPlacesStep : PNMLReduction
	{
		/// <summary>
		/// Applies and Reduce share the same test and must be kept in step.
		/// </summary>
		public override bool Applies(PNML.IPNMLSelectionRO sel)
		{
			foreach (PNMLTransition trans in sel.Transitions)
			{
				if (trans.PreDerefBag.TotalCount == 1 &&
					trans.PostDerefBag.TotalCount == 1)
				{
					// The transition has exactly one input, so One gives that input. MyPlace
					// resolves it when it is a reference.
					PNMLRefOrPlace p1 = ((PNMLRefOrPlace)trans.PreDerefSet.One);

					PNMLPlace mplace = p1.MyPlace;
					// If the place had the transition as its own input, fusing it would create a
					// loop. If the place had no inputs, no transition would take over its outputs.
					if (mplace.PostDerefBag.TotalCount == 1 &&
						!mplace.PreDerefBag.IsEmpty &&
						!mplace.PreDerefSet.Contains(trans) &&
						mplace.HasOnlyFlowArcs && trans.HasOnlyFlowArcs
						)
					{
						return true;
					}
				}
			}
			return false;
		}

		public override StringToStringCollection Reduce(PNML.IPNMLSelection sel)
		{
			StringToStringCollection result = new StringToStringCollection();
			foreach (PNMLTransition trans in sel.Transitions)
			{
				if (trans.PreDerefBag.TotalCount == 1 &&
					trans.PostDerefBag.TotalCount == 1)
				{
					PNMLRefOrPlace p1 = ((PNMLRefOrPlace)trans.PreDerefSet.One);

					PNMLPlace mplace = p1.MyPlace;
					if (mplace.PostDerefBag.TotalCount == 1 &&
						!mplace.PreDerefBag.IsEmpty &&
						!mplace.PreDerefSet.Contains(trans) &&
						mplace.HasOnlyFlowArcs && trans.HasOnlyFlowArcs
						)
					{ // remove it. now.

						//RED
						sel.Remove(mplace);
						// The arcs are removed from the selection only. The place and the
						// transition stay connected until they are deleted, so the pre and post
						// sets read below are still valid.
						foreach (PNMLArc arc in mplace.ConnectingArcs)
						{
							sel.Remove(arc);
						}
						sel.Remove(trans);
						foreach (PNMLArc arc in trans.ConnectingArcs)
						{
							sel.Remove(arc);
						}
						foreach (PNMLTransition pre in mplace.PreDerefSet)
						{
							foreach (PNMLPlace post in trans.PostDerefSet)
							{
								// Each input transition of the place gets an arc to each output
								// place of the transition, which gives the fused transition.
								sel.Add(PNMLConnectHereWithType.Connect(post, pre, "outflow").Arcs.One);
							}
							System.Collections.Specialized.StringCollection sc = new System.Collections.Specialized.StringCollection();
							sc.Add(pre.Id);
							sc.Add(trans.Id);

							// Records that the transition was merged into pre, keyed by the id of
							// pre.
							result[pre.Id] = sc;
						}

						foreach (PNMLPlace post in trans.PostDerefSet) // mark them with initial tokens
						{
							// Tokens move forward. For example, two tokens in the place and one in
							// the output place give three tokens in the output place.
							post.Marking.AddBag(mplace.Marking);
						}
						mplace.Delete();
						trans.Delete();
						// Only one fusion is done per step, because the enumeration changed.
						break;
					}
				}
			}
			return result;
		}
	}
}
