using PNML;

namespace PNMLModifiers  {

  /// <summary>
  /// Lifts a modifier so it is also applied recusively into the subnets of the selected modes.
  /// </summary>
  public class PNMLRecursively : PNMLModifier
  {
    private readonly IPNMLModifier _modifier;
    private readonly bool _bottomUp;

    public PNMLRecursively(IPNMLModifier m, bool bottomUp)
    {
      _modifier = m;
      _bottomUp = bottomUp;
    }

    /// <summary>
    /// True if the modifier applies here or, recursively, anywhere inside the subnet of a selected
    /// port or page.
    /// </summary>
    public override bool Applies(IPNMLSelectionRO sel)
    {
      if(_modifier.Applies(sel)) return true;
      foreach (IPNMLSubnetContainer o in sel.PortsThenPages)
        if (Applies(o.Subnet.ContentAsSelection)) return true;
      return false;
    }

    public override void Apply(IPNMLSelection sel)
    {
      // A top-down run modifies the parent before descending, and a bottom-up run modifies the
      // subnets first.
      if(!_bottomUp) _modifier.Apply(sel);
      // Only pages are descended into here, while Applies also looks into ports.
      foreach (PNMLPage subnet in sel.Pages)
        Apply(subnet.net.ContentAsSelection);
      if(_bottomUp) _modifier.Apply(sel);
    }
  }
}
