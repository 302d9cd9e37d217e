/*
 * Adds a self-loop transition below every selected place, joined by a "biflow" connection, then
 * runs apply_imod over the enlarged selection.
 */
using System.Linq;
using PNML;
using PNMLModifiers;
using System.Drawing;

namespace PNMLSynthesis.Murata
{
	public class PNMLLoopAddition : PNMLModifier
	{
		public override bool Applies(IPNMLSelectionRO sel)
		{
			return (sel.Places.Count() > 0);
		}

		public override void Apply(IPNMLSelection sel)
		{
			
			foreach (var p in sel.Places)
			{
				// Positioned 50 units below the place's centre.
				var t = new PNMLTransition(
					false, 
					new Point(p.cX, (p.cY + 50)),
					PNMLNode.DefaultSize,
					sel.Net);
				sel.Add(t);
				sel.AddRange(Connecting.Connect(p, t, "biflow"));
			}
			apply_imod.Apply(sel);
		}
	}
}
