/*
 * A composite modifier holds an ordered list of member modifiers. The conditional-and variant runs
 * them in sequence and stops at the first one that does not apply.
 */
using PNML;
using PNML.Collections;

namespace PNMLModifiers
{
	public abstract class PNMLCompositeModifier : PNMLModifier
	{
		public IPNMLsRO<IPNMLModifier> Members { get { return _members; } }
		private readonly IPNMLs<IPNMLModifier> _members = new PNMLs<IPNMLModifier>();
		protected PNMLCompositeModifier(params IPNMLModifier[] members)
		{ foreach (IPNMLModifier m in members) _members.Add(m); }
	}

	public class PNMLConditionalAndModifier : PNMLCompositeModifier 
	{
		public PNMLConditionalAndModifier(params IPNMLModifier[] members) : base(members) {}

		/// <summary>
		/// The loop returns on its first pass, so only the first member is consulted; with no
		/// members the result is false.
		/// </summary>
		public override bool Applies(IPNMLSelectionRO sel)
		{
			foreach (IPNMLModifier modifier in Members)
			return modifier.Applies(sel);
			return false;
		}
		public override void Apply(IPNMLSelection sel)
		{
			foreach (IPNMLModifier modifier in Members)
			{
				// Each member is checked against the selection as the earlier members left it, and
				// the remaining members are skipped once one does not apply.
				if(!modifier.Applies(sel)) return;
				modifier.Apply(sel);
			}
		}
	}
}
