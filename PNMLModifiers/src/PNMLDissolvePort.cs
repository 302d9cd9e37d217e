/*
 * Flattens a port by copying its subnet's contents into the enclosing container. Each reference
 * place that pointed at a subnet place is re-pointed at that place's copy. The port is then
 * deleted, and the copies are centred where the port was. Finally, the surrounding content is
 * pushed vertically so it clears them.
 */
using System;
using PNML;
using PNML.Collections;
using PNMLUtilities;

namespace PNMLModifiers
{
	public class PNMLDissolvePort : PNMLElementModifier
	{
		private static readonly IPNMLModifier 
			shifter = new PNMLModifiers.PNML1DStretcher(true,false);

		public override bool Applies(PNMLElement elem)
		{
			return elem is PNMLPort;
		}

		public override void Apply(PNMLElement elem)
		{
			PNMLPort by = elem as PNMLPort;
			if(by==null) return; 
			IPNMLSelection from = ((PNMLNet) by.net).ContentAsSelection;
			// c2c maps each subnet element to its copy in the container; its Range is the set of
			// copies.
			IPNMLBijection<PNMLElement,PNMLElement> c2c = by.Container.CopyFrom(from);

			// Loops run over clones of the place list and the referring set, because merging
			// reference places can change them.
			foreach(PNMLPlace op in ((PNMLNet) by.net).place.Clone())
			{
				PNMLPlace cp = c2c.Of(op) as PNMLPlace;
				if(cp==null) continue;
				foreach(PNMLReferencePlace orr in op.ReferringRefs.Clone())
				{
					PNMLReferencePlace crr = new PNMLReferencePlace(orr.Center,orr.Dimension,
						cp,orr.ContainerSubnet);
					// The old reference's arc route is read before the merge and put onto the new
					// reference's arc afterwards.
					Points linArrow = orr.Arc.SupportPoints;
					PNMLMergeNodes.Swallow(crr,orr);
					crr.Arc.SupportPoints.Clear(); crr.Arc.SupportPoints.AddRange(linArrow);
				}
			}
			by.Delete();

			IPNMLSelection stuff = new PNMLSelection(by.Container);
			stuff.AddRange(c2c.Range);
			stuff.Center = by.Center;
			shifter.Apply(stuff);
		}

	}
}
