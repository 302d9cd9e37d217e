using PNML;

namespace PNMLModifiers
{
  /// <summary>
  /// A PNMLModifier that wraps PNMLModifiers, mainly for debugging purposes
  /// outcommented at the app specification.
  /// </summary>
  public class PNMLWrapperModifier : PNMLModifier
  {
    /// <summary>
    /// Forwards both calls unchanged to the wrapped modifier.
    /// </summary>
    private readonly IPNMLModifier _elemModifier;

    public IPNMLModifier BaseModifier
    { get { return _elemModifier; } }

    public PNMLWrapperModifier(IPNMLModifier elemModifier) { _elemModifier = elemModifier; }

    public override bool Applies(IPNMLSelectionRO sel)
    {
      return BaseModifier.Applies(sel);
    }

    public override void Apply(IPNMLSelection sel)
    {
      BaseModifier.Apply(sel);
    }  
  }
}
