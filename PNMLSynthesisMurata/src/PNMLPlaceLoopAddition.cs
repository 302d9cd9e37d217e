/*
 * Adds a marked self-loop place below every selected transition, joined by a "biflow" connection,
 * then runs apply_imod over the enlarged selection.
 */
using System.Linq;
using PNML;
using PNMLModifiers;
using System.Drawing;

namespace PNMLSynthesis.Murata
{
	public class PNMLPlaceLoopAddition : PNMLModifier
	{
		public override bool Applies(IPNMLSelectionRO sel)
		{
			return (sel.Transitions.Count() > 0);
		}

		public override void Apply(IPNMLSelection sel)
		{
			foreach (var t in sel.Transitions)
			{
				var p = new PNMLPlace(
					false, false,
					new Point(t.cX, (t.cY + 50)),
					PNMLRefOrPlace.DefaultSize, 
					sel.Net);
				// One token content is added, so each new place starts marked with a single token.
				p.Marking.Add(new PNMLTokenContent());
				sel.Add(p);
				sel.AddRange(Connecting.Connect(p, t, "biflow"));
			}
			apply_imod.Apply(sel);
		}
	}
}
