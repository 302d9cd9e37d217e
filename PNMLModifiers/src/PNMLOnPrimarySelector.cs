using PNML;
using PNML.Collections;
using PNMLProperties;

namespace PNMLModifiers
{
  /// <summary>
  /// Applies a PNMLProperty to the exclusive selection containing the primary selection.
  /// Useful for applying properties when there is no selection.
  /// </summary>
  public class PNMLOnPrimarySelector : PNMLProperty
  {
    private readonly PNMLProvider<PNMLElement> _primarySelector;
    private readonly IPNMLProperty _property;

    public PNMLOnPrimarySelector(IPNMLProperty prop, PNMLProvider<PNMLElement> primarySelector)
    {
      _property = prop;
      _primarySelector = primarySelector;
    }

    /// <summary>
    /// Null when no selector is given; it is then added to the selection as is.
    /// </summary>
    protected PNMLElement Primary
    {
      get
      {
        if (_primarySelector == null)
          return null;
        return _primarySelector();
      }
    }

    /// <summary>
    /// The outcome depends only on the primary element, not on what sel contains.
    /// </summary>
    public override bool Applies(IPNMLSelectionRO sel)
    {
      IPNMLSelection primarySelection = new PNMLSelection(sel.Net);
      primarySelection.Add(Primary);
      return _property.Applies(primarySelection);
    }
  }
}
