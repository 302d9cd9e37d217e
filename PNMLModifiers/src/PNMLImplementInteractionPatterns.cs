using System.Collections.Generic;

using PNML;
using PNML.Collections;

namespace PNMLModifiers
{
	/// <summary>
	/// arranges for a block to have a PNMLSubnetIn instance and for
	/// an interacting place to have a PNMLPort instance, retaining interface contract
	/// </summary>
	public class PNMLImplementInteractionPatterns : PNMLSelectInteractionPatterns
	{
		private static readonly PNMLModifier
			pageWrapper = new PNMLChangeToSubnet(),
			portWrapper = new PNMLChangeToPort();
		public override void Apply(IPNMLSelection sel)
		{
			var ipP1 = interactionPatternsDirectlyIn(sel);
			if( ipP1.Domain.IsEmpty )
				return;
			foreach (var ip1 in ipP1.Domain)
			{
				var blocks = ipP1.Of(ip1).Domain;
				foreach(var b in blocks)
				{
					// The block itself leads the selection, followed by only those of its members
					// that were already selected, so the page wrapper sees the block plus its
					// selected content.
					var blockSelection = new PNMLSelection(b);
					blockSelection.AddRange(b.Members.Only(sel));
					pageWrapper.Apply(blockSelection);

					var resultPage = blockSelection.One as PNMLPage;
					if (resultPage != null)
					{
						// The new page takes over the block's name and description so the
						// interface stays recognisable.
						resultPage.Name = b.Name;
						resultPage.Description = b.Description;
					}
				}
				var sel1 = From<PNMLPlace>.ToSelection(ip1);
				portWrapper.Apply(sel1);
				var resultPort = sel1.One as PNMLPort;
				if (resultPort != null)
				{
					resultPort.Name = resultPort.Container.Name;
					resultPort.Description = resultPort.Container.Description;

					//portWrapper arranges to have the new port equal to the old place, so
					//we need to replace the place with the port in the selection
					sel.Clear();
					sel.Add(resultPort);
					// Adding the contour twice pulls in the port's arcs and then the nodes at
					// their far ends.
					sel.AddRange(sel.Contour);
					sel.AddRange(sel.Contour);
				}
			}
		}
	}
}
