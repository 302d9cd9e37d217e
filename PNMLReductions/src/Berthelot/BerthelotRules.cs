using PNMLModifiers;

namespace PNMLReductions.Berthelot
{
	/// <summary>
	/// Applies the rules IdenticalTransition and IdentityTransition,<br/>
	/// with the inherited functionality applied until the selection no longer changes.<br/>
	/// The effect is a smaller net.
	/// </summary>
	public class BerthelotRules : PNMLUntilSameSelectionModifier
	{
		/// <summary>
		/// The order matters: IdenticalTransition runs before IdentityTransition on each round,
		/// until the selection stops changing.
		/// </summary>
		public BerthelotRules()
			: base
				(
					new IdenticalTransition(),
					new IdentityTransition()
				)
		{
		}
	}
}
