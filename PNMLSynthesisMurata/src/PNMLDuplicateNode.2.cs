using PNML;
using PNMLClassChecks;
using PNMLModifiers;
using PNMLProperties;

namespace PNMLSynthesis.Murata
{
	public class PNMLDuplicateNode : PNMLModifier
	{
		public override bool Applies(IPNMLSelectionRO sel)
		{
			// There should not be any special arcs
			if (hasSpecialArcs.Applies(sel)) return (false);
			// There should not be any pages in selection
			if (!sel.Pages.IsEmpty()) return (false);
			// There should be a single node
			return (sel.Nodes.IsSingleton());
		}

		public override void Apply(IPNMLSelection sel)
		{
			// Apply rechecks Applies itself, so calling it on a selection with special arcs, pages
			// or more than one node changes nothing.
			if (!Applies(sel)) return;
			duplicator.Apply(sel);
		}

	}
}
