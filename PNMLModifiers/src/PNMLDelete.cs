/*
 * Deletes every element of a non-empty selection and then empties the selection, so no deleted
 * element stays selected.
 */
using PNML;
using PNML.Collections;
using PNMLUtilities;

namespace PNMLModifiers
{
  public class PNMLDelete :  PNMLModifier
  {
    [PNMLFactoryParameter(1)]
    public PNMLDelete() {

    }

    public override bool Applies(IPNMLSelectionRO sel)
      => ! sel.IsEmpty ;

    public override void Apply(IPNMLSelection sel)
    {
      foreach(var n in sel) n.Delete();
      sel.Clear();
    }
  } // class PNMLDelete
}
