/*
 * Connects the selection to a primary element chosen when the modifier runs. The kind of that
 * element decides which pair of typed connectors is used: inflow and U when it is a process,
 * outflow and R otherwise. Apply runs the two connectors on separate copies of the selection and
 * merges the results.
 */
using System.Collections.Generic;
using PNML;
using PNML.Collections;

namespace PNMLModifiers
{
	public class PNMLConnectHere : PNMLModifierWithPrimarySelector
	{
		private readonly IPNMLModifier
			_uModifier,
			_rModifier,
			_inflowModifier,
			_outflowModifier;

		public PNMLConnectHere(PNMLProvider<PNMLElement> primarySelector)
			: base(primarySelector)
		{
			_inflowModifier  = new PNMLConnectHereWithType(primarySelector,"inflow");
			_outflowModifier = new PNMLConnectHereWithType(primarySelector,"outflow");
			_rModifier		 = new PNMLConnectHereWithType(primarySelector,"R");
			_uModifier		 = new PNMLConnectHereWithType(primarySelector,"U");
		}
		
		public override bool Applies(IPNMLSelectionRO sel)
		{
			PNMLElement primary = Primary();
			// With no primary element, for example when the selector is null, the modifier never
			// applies.
			if(primary == null) return false;
			if(primary is PNMLProcess) 
				return	_inflowModifier.	Applies(sel)
					||	_uModifier.			Applies(sel);
			else
				return	 _outflowModifier.	Applies(sel)
					||		_rModifier.		Applies(sel);
		}
		public override void Apply(IPNMLSelection sel)
		{
			if(!Applies(sel)) return;

			// The clone is taken before the first connector changes sel, so the second connector
			// starts from the original contents.
			IPNMLSelection clone = sel.Clone();
			if(Primary() is PNMLProcess)
			{
					_inflowModifier.Apply(sel);
					_uModifier.		Apply(clone);
			} else
			{
					_outflowModifier.Apply(sel);
					_rModifier.		 Apply(clone);
			}
			// The clone's contents are merged into sel, so sel ends up with the output of both
			// connectors.
			sel.AddRange(clone);
		}
	}
}
