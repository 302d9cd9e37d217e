/*
 * Combines member modifiers as an ordered choice: it applies when any member applies, and Apply
 * runs only the first member that applies to the selection.
 */
using PNML;
using PNML.Collections;

namespace PNMLModifiers
{
  public class PNMLConditionalOrModifier
    : PNMLCompositeModifier
  {

    public PNMLConditionalOrModifier
      (params IPNMLModifier[] members)
      : base(members)
    {
      // empty

    }
    public override bool
      Applies(IPNMLSelectionRO sel)
    {
      foreach(var m in Members)
        if(m.Applies(sel))
          return true;
      return false;
    }

    public override void
      Apply(IPNMLSelection sel)
    {
      foreach(var m in Members)
        if(m.Applies(sel))
        {
          m.Apply(sel);
          return;
        }
    }
  } // class PNMLConditionalOrModifier
}
