/*
 * Root of the selection modifiers. Subclasses define Applies and Apply.
 */
using PNMLProperties;
using PNML;
using PNMLUtilities;

namespace PNMLModifiers
{
	public abstract class PNMLModifier : IPNMLModifier, IPNMLProperty
	{
		private static readonly Uniform01RandomGenerator
			_rndGen = new Uniform01RandomGenerator();
		protected static IUniform01RandomGenerator rndGen { get { return _rndGen; } }

		public IPNMLSelection Execute( IPNMLSelectionRO sel )
		{
			// Execute works on a clone, so the caller's selection is left unchanged and the
			// changed copy is returned.
			IPNMLSelection r = sel.Clone();
			Apply(r);
			return r;
		}

		public PNMLDocument NetToDocument(IPNMLNet net)
		{
			// NetToDocument clones the whole net, returns null if the modifier does not apply, and
			// otherwise returns the changed copy as a document.
			IPNMLSelection sel = net.Clone().ContentAsSelection;
			if(!Applies(sel)) return null;

			Apply(sel);
			return sel.AsDocument;
		}

		public abstract bool Applies( IPNMLSelectionRO sel );
 		public abstract void Apply( IPNMLSelection sel );
	}
}
