using System.Collections.Generic;

using PNML;
using PNML.Collections;

namespace PNMLModifiers
{
	/// <summary>
	/// A transition interjection is a pattern where a transition TWI
	/// provides or reads off an Interaction Place PIoWI. For each
	/// non-store place PIoWI, a copy PIi of PIoWI without marking is created,
	/// and PIi takes the place of PIoWI in the input arcs to the transitions.
	/// Finally PIoWI gets connected to PIi.
	/// </summary>
	public class PNMLTransitionInterjection : PNMLModifier
	{
		private static IPNMLsRO<PNMLPlace> allChannels(IPNMLSelection sel)
		{
			PNMLs<PNMLPlace> ipnmlNodes = new PNMLs<PNMLPlace>();
			foreach (var current in sel.Places) {
				// Store places are skipped; only non-store places are treated as channels.
				if (current.IsStore)
					continue;
				ipnmlNodes.Add(current);
			}
			return ipnmlNodes;
		}

		public override bool Applies(IPNMLSelectionRO sel)
		{
			foreach (var current in sel.Places)
			{
				if (current.IsStore)
					continue;
				return true;
			}
			return false;
		}

		public override void Apply(IPNMLSelection sel)
		{
			foreach (var node in allChannels(sel))
			{
				var temp = new PNMLs<PNMLElement>();
				temp.Add(node);
				// The copy is made in the same container and holds no tokens.
				var node2 = (PNMLPlace)node.Container.CopyFrom(temp).Of(node);
				node2.Marking.Clear();
				sel.Add(node2);
				var arcsToDelete = new PNMLs<PNMLTransPlaceArc>();
				foreach (var arc in node.OutputArcsWithVirtual)
				{
					var arc2 = (PNMLTransPlaceArc)arc;
					var arcBetween
						= PNMLConnectHereWithType.Connect(node2, arc2.transNode, "inflow").Arcs.One;
					sel.Add(arcBetween);
					// The copy now feeds the transition with the same consumed weight as the old
					// arc.
					arcBetween.SetNrTokensConsumed(arc2.NrTokensConsumed);
					// An arc that only consumed is removed; one that also produced keeps its
					// production with consumption set to zero.
					if (arc2.NrTokensProduced == 0)
						arcsToDelete.Add(arc2);
					else
						arc2.SetNrTokensConsumed(0);
				}
				// Deletion is deferred so the arc collection is not changed while being iterated.
				foreach (var arcDel in arcsToDelete)
					arcDel.Delete();
				// The original place finally feeds its copy.
				sel.AddRange(PNMLConnectHereWithType.Connect(node, node2, "outflow"));
			}
		}
	}
}
