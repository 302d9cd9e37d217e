using PNML;
using PNMLModifiers;
using PNMLProperties;
using PNMLUtilities;

namespace PNMLReductions.Murata
{
	/// <summary>
	/// Applies the IdenticalTransition rule to those transitions that consume one token
	/// from exactly one place and produce one token to exactly one place,
	/// using only directed channel arcs.<br/>
	/// The net will be smaller 
	/// </summary>
	public class FusionOfParallelTransitions : PNMLReduction
	{
		private readonly PNMLModifiers.IPNMLModifier onOneToOneTrans;
		public FusionOfParallelTransitions()
		{
			onOneToOneTrans = new PNMLSelectiveModifier // which modifier to apply, when elem select
				(new Berthelot.IdenticalTransition(), isOneToOneTransition);
		}

		/// <summary>
		/// Accepts a transition only if all of its arcs are directed channels, it consumes exactly
		/// one token from one place, and it produces exactly one token to one place.
		/// </summary>
		private static bool isOneToOne(PNMLTransition trans)
		{
			PNMLRefOrPlace isConsumedFrom = null,
							isProducedTo = null;
			foreach (PNMLTransPlaceArc arc in trans.ConnectingArcs)
			{
				if (!PNMLTransPlaceArc.IsDirectedChannelType(arc.FullType))
				{
					return false;
				}
				// A weight above one is rejected, so a transition that produces two tokens is
				// never one-to-one.
				if (arc.NrTokensProduced > 1) return false; // produced more than 1?
				if (arc.NrTokensProduced > 0)
				{
					if (isProducedTo != null) return false; // more than one place produced
					isProducedTo = arc.placeNode;
				}
				if (arc.NrTokensConsumed > 1) return false;
				if (arc.NrTokensConsumed > 0)
				{
					if (isConsumedFrom != null) return false; // multiple consumed place
					isConsumedFrom = arc.placeNode;
				}
			}
			if (isProducedTo == null) return false; // never produced
			return isConsumedFrom != null; // never consumed
		}

		private static bool isOneToOneTransition(PNMLElement elem)
		{
			return elem is PNMLTransition &&
				isOneToOne((PNMLTransition)elem);
		}

		public override bool Applies(IPNMLSelectionRO sel)
		{
			return onOneToOneTrans.Applies(sel);
		}


		/// <summary>
		/// Returns an empty result, so merged transition ids are not reported here.
		/// </summary>
		public override StringToStringCollection Reduce(IPNMLSelection sel)
		{
			onOneToOneTrans.Apply(sel);
			return new StringToStringCollection();
		}
	}
}
