/*
 * When the selection's net is a PNMLSubnetIn<PNMLPage> whose container node has a port arc,
 * replaces the selection with the end points of that arc's interaction pattern implementation.
 */
using System.Collections.Generic;

using PNML;
using PNML.Collections;
using Drawing;

namespace PNMLModifiers
{
	public class PNMLUpAndSelectEP : PNMLSelectInterPatImplEPs
	{
		public override bool Applies(IPNMLSelectionRO sel)
		{
			var containerSubnet = sel.Net as PNMLSubnetIn<PNMLPage>;
			if (containerSubnet == null)
				return false;
			PNMLPagePortArc portArc = aPortArcOn(containerSubnet.ContainerNode);
			return !(portArc == null);
		}
		public override void Apply(IPNMLSelection sel)
		{
			var containerSubnet = sel.Net as PNMLSubnetIn<PNMLPage>;
			if (containerSubnet == null)
				return;
			PNMLPagePortArc portArc = aPortArcOn(containerSubnet.ContainerNode);
			if (portArc == null)
				return;
			// Both conditions match those in Applies, so Apply changes nothing exactly when
			// Applies is false.
			sel.Clear();
			sel.AddRange(interPatImplEndPoint(portArc));
		}
	}
}
