/*
 * PNMLSetXorness sets the XOR flag of a transition to a fixed value. PNMLContainsArcAspect tests
 * whether a selection has an arc carrying a given aspect letter.
 */
using PNML;

namespace PNMLModifiers
{
	public class PNMLSetXorness : PNMLElementModifier
	{
		private readonly bool _mustBeXor;
		public PNMLSetXorness(bool mustBeXor) { _mustBeXor = mustBeXor; }

		public override bool Applies(PNMLElement elem)
		{ return (elem is PNMLTransition) 
				&& ((PNMLTransition) elem).IsXor ^ _mustBeXor; }
		public override void Apply(PNMLElement elem)
		{
			if( !Applies(elem) ) return;
			((PNMLTransition) elem).IsXor = _mustBeXor;
		}
	}

	public class PNMLContainsArcAspect : PNMLProperties.PNMLProperty
	{
		private readonly char _arcAspect;
		public PNMLContainsArcAspect(string spec)
		{
			// Only the first character of spec is used, upper-cased; ToCharArray(0,1) throws on an
			// empty string.
			_arcAspect = char.ToUpper(spec.ToCharArray(0,1)[0]);
		}

		public override bool Applies(IPNMLSelectionRO sel) 
		{
			foreach(PNMLElement elem in sel)
			if(elem is PNMLArc)
			{
				PNMLArc arc = (PNMLArc) elem;
				// An arc counts when WithAspect, given its type and this letter, returns that type
				// unchanged.
				if(PNMLTransPlaceArc.WithAspect
					( arc.FullType, _arcAspect, true ) == arc.FullType)
					return true;
			}

			return false;
		}	
	}
}
