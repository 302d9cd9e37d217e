/*
 * Holds a delegate that names the primary element.
 */
using PNML;
using PNML.Collections;

namespace PNMLModifiers
{
	public abstract class PNMLModifierWithPrimarySelector : PNMLModifier, IPNMLModifierWithPrimarySelector  
	{ 
		private readonly PNMLProvider<PNMLElement> _primarySelector;
		protected PNMLModifierWithPrimarySelector(PNMLProvider<PNMLElement> primarySelector)
		{
			_primarySelector = primarySelector;
		}
		/// <summary>
		/// The selector is called on every use, so the result can change between calls; without a
		/// selector the result is null.
		/// </summary>
		public PNMLElement Primary() { return _primarySelector==null? null: _primarySelector(); }
	}
}
