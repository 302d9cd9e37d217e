/*
 * Wraps a modifier that has a primary element and runs that modifier on the selection without its
 * primary element.
 */
using PNML;
using PNML.Collections;
using PNMLUtilities;

namespace PNMLModifiers {
  public class PNMLWithDeselectedPrimaryModifier
    : PNMLModifierWithPrimarySelector {

    private readonly IPNMLModifier _modifier ;

    /// <summary>
    /// Passing the wrapped modifier's Primary to the base makes Primary() here return the same
    /// element.
    /// </summary>
    public PNMLWithDeselectedPrimaryModifier
      (IPNMLModifierWithPrimarySelector m)
      : base(new PNMLProvider<PNMLElement>(m.Primary))
      => _modifier = m;

    public override bool Applies
      (IPNMLSelectionRO sel) {
      // A clone is tested, so the caller's selection stays as it was.
      var primarySel = sel.Clone();
      primarySel.Remove(Primary());
      return _modifier.Applies(primarySel);
    } // Applies()

    public override void Apply(IPNMLSelection sel) {
      if (!Applies(sel)) return;
      sel.Remove(Primary());
      _modifier.Apply(sel);
    } // Apply()

    } // class PNMLWithDeselectedPrimaryModifier
}
