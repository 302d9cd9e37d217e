/*
 * Sets a transition's timed flag to the value given at construction.
 */
using PNML;
using PNML.Collections;

namespace PNMLModifiers
{
	public class PNMLSetTimedness : PNMLElementModifier
	{
		private readonly bool _timed;
		public PNMLSetTimedness(bool timed)
		{
			_timed = timed;
		}
		public override bool Applies(PNMLElement elem)
		{
			// The XOR makes it apply only when the flag differs, e.g. a timed transition when
			// _timed is false.
			return ( elem is PNMLTransition ) && ( ( (PNMLTransition)elem ).IsTimed ^ _timed );
		}

		public override void Apply(PNMLElement elem)
		{
			if (!Applies(elem))
				return;
			( (PNMLTransition)elem ).IsTimed = _timed;
		}
	}
}
