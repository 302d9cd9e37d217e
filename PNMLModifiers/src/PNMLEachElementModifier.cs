using PNML;

namespace PNMLModifiers
{
  /// <summary>
  /// A modifier built from other business logic.
  /// </summary>
  /// <remarks>
  /// There will arise a need of a common malleable business logic.
  /// For this, something like PNMLSetMarking[From] is needed.
  /// </remarks>
  public class PNMLEachElementModifier : PNMLModifier
    {

        /// <summary>
        /// They element modifier chosen to build the new modifier.
        /// </summary>
        private readonly PNMLElementModifier _elemModifier;

        /// <summary>
        /// Returns a modifier, where modifications done are non-standard with respect to any malleable business logic.
        /// </summary>
        /// <param name="elemModifier">The modifier applied to each element.</param>
        public PNMLEachElementModifier(PNMLElementModifier elemModifier)
        {
          _elemModifier = elemModifier;
        }

		/// <summary>
		/// Applies to a selection, if the underlying business logic applies to an element of the selection.
		/// </summary>
		/// <param name="sel">Given selection.</param>
		public override bool Applies(IPNMLSelectionRO sel)
		{
			// Applies is true if one element fits, even though Apply visits them all.
			foreach (PNMLElement elem in sel)
			  if (_elemModifier.Applies(elem))
			    return true;
      return false;
		}

        /// <summary>
        /// Applies to each element of a selection, if the underlying business logic applies.
        /// </summary>
        /// <param name="sel">Given selection.</param>
        public override void Apply (IPNMLSelection sel)
        {
			// Applies is checked per element just before applying, so elements the modifier cannot
			// handle are skipped.
			foreach (PNMLElement elem in sel)
			  if (_elemModifier.Applies (elem))
			    _elemModifier.Apply (elem);
        }
	}

}
