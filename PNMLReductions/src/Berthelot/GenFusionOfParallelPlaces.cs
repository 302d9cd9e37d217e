using System;
using System.Collections.Generic;

using PNML;
using PNMLUtilities;
using PNML.Collections;
using PNMLModifiers;
using System.Collections;


namespace PNMLReductions.Berthelot
{
	/// <summary>
	/// Fusion/removal of parallel (identical) places.
	/// They are called <b>identical places</b> since<br/>
	/// they have the same pre and post transitions i.e invisible to other parts of the net.
	/// This net transformation is applied to places that  meet the following constraints:<br/>
	/// 1: the pre/post transitions of the places are the same, no other arcs of reset,inhibit.<br/>
	/// 2. no store places.<br/>
	/// 3. same arc weights.<br/>
	/// then remove one of the places and its connecting arcs!<br/>
	/// <i>What about read arcs (?) well this seems strange<br/>
	/// storage type of places can be selected not to be considered equal, since then the counting<br/>
	/// could/should be considered<br/>
	/// </i>
	/// </summary>
	public class GenFusionOfParallelPlaces : PNMLModifier
	{
		/// <summary>
		/// Returns an earlier place with the same pre and post bags, or null. Store places, places
		/// with inhibitor or reset arcs, and places already in pPrebags are skipped, so each place
		/// is compared at most once. A place without a match is added to earlierplaces and becomes
		/// a candidate for later places.
		/// </summary>
		private static PNMLPlace equalTo(PNMLPlace place, Hashtable pPrebags, Hashtable pPostbags, PNMLs<PNMLPlace> earlierplaces, bool stopAfterFirst)
		{
			PNMLPlace equalTo = null;
			if (!place.IsStore &&
				!pPrebags.ContainsKey(place) &&
				place.InhibitorBag.IsEmpty &&
				place.ResetBag.IsEmpty)
			{
				IPNMLBagRO<PNMLTransition> preBag = place.PreDerefBag;
				pPrebags.Add(place, preBag);
				IPNMLBagRO<PNMLTransition> postBag = place.PostDerefBag;
				pPostbags.Add(place, postBag);
				foreach (PNMLPlace p in earlierplaces)
				{
					// Places are treated as parallel only when both bags are equal, so arc weights
					// count. For example, weights 1 and 2 from the same transition make the places
					// differ.
					if (preBag.Equals(pPrebags[p]) &&
						postBag.Equals(pPostbags[p]))
					{
						equalTo = p;
						if (stopAfterFirst) return equalTo;
					}
				}
				if (equalTo == null)
				{
					earlierplaces.Add(place);
				}
			}
			return equalTo;
		}
		/// <summary>
		/// Maps each duplicate place to the earlier place it equals. Places are grouped first by
		/// the post places of shared pre transitions. A second pass over all places handles places
		/// that the first pass never reached.
		/// </summary>
		private static IPNMLMapping<PNMLNode, PNMLNode> compareAdjacency(
			IPNMLSelectionRO sel,
			bool stopAfterFirst)
		{
			IPNMLMapping<PNMLNode, PNMLNode> result = new PNMLMapping<PNMLNode, PNMLNode>();
			Hashtable pPrebags = new Hashtable();
			Hashtable pPostbags = new Hashtable();

			PNMLs<PNMLTransition> transitions = new PNMLs<PNMLTransition>();
			foreach (PNMLPlace place in sel.Places)
			{
				transitions.AddRange(place.PreDerefBag);
			}
			foreach (PNMLTransition trans in transitions)
			{
				IPNMLBagRO<PNMLPlace> postPlaces = trans.PostDerefBag;
				PNMLs<PNMLPlace> earlierplaces = new PNMLs<PNMLPlace>();
				foreach (PNMLPlace p in postPlaces)
				{
					// Post places outside the selection are never compared.
					if (sel.Contains(p))
					{
						PNMLPlace equalTo1 = equalTo(p, pPrebags, pPostbags, earlierplaces, stopAfterFirst);
						if (equalTo1 != null)
						{
							result.SetOf(p, equalTo1);
							if (stopAfterFirst) return result;
						}
					}
				}

			}
			// Places without pre transitions are handled only in this pass.
			PNMLs<PNMLPlace> earlierplacesnofront = new PNMLs<PNMLPlace>();
			foreach (PNMLPlace p in sel.Places)
			{
				PNMLPlace equalTo2 = equalTo(p, pPrebags, pPostbags, earlierplacesnofront, stopAfterFirst);
				if (equalTo2 != null)
				{
					result.SetOf(p, equalTo2);
					if (stopAfterFirst) return result;
				}
			}
			return result;

		}

		/// <summary>
		/// There needs to be atleast two places with the same
		/// pre and post given the Apply criterias.
		/// </summary>
		public override bool Applies(IPNMLSelectionRO sel)
		{
			return ! compareAdjacency(sel, true).Domain.IsEmpty;
		}

		public override void Apply(PNML.IPNMLSelection sel)
		{
			IPNMLMapping<PNMLNode, PNMLNode> mapping = compareAdjacency(sel, false);
			if (mapping.Domain.IsEmpty) return;
			foreach (PNMLNode p in mapping.Range)
			{
				// Each target is also mapped to itself, so the random choice can remove either
				// place of a pair.
				mapping.SetOf(p, p); // making range domain
			}
			{ // removing a place and its arcs from the one place of domain
				PNMLNode placetoremove = mapping.Domain.Any(PNMLModifier.rndGen);
				// Of the places parallel to it, the one with the most tokens goes, since the one with
				// fewer tokens bounds the net the more.
				foreach (PNMLNode p in mapping.Domain)
					if (mapping.Of(p) == mapping.Of(placetoremove) && ((PNMLPlace)p).Marking.Count > ((PNMLPlace)placetoremove).Marking.Count)
						placetoremove = p;
				// Iterates a clone, because removing arcs would change the collection of
				// connecting arcs.
				foreach (PNMLArc arc in placetoremove.ConnectingArcsWithVirtual.Clone())
				{
					sel.Remove(arc);
				}
				sel.Remove(placetoremove);
				// Only one place is removed per call; the other matches are left for the next
				// call.
				placetoremove.Delete();
			}
		}
	}
}
