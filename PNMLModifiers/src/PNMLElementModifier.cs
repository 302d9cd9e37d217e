/*
 * Base for modifiers that act on a single element rather than on a selection. It gives subclasses
 * one shared uniform random generator.
 */
using PNML;
using PNMLUtilities;

namespace PNMLModifiers
{
	public abstract class PNMLElementModifier
	{
		private static readonly Uniform01RandomGenerator
			_rndGen								 = new Uniform01RandomGenerator();
		protected static IUniform01RandomGenerator rndGen { get { return _rndGen; } }

		public abstract bool Applies(PNMLElement     elem );
		public abstract void Apply  (PNMLElement     elem );
	}
}
