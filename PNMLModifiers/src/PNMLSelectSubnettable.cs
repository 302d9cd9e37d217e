using System;
using System.Collections.Generic;
using PNML;
using PNML.Collections;
using PNMLProperties;

namespace PNMLModifiers
{
  /// <summary>
  /// On a PNML selection containing a PNMLProcess or PNMLPort: select the node with
  /// all its neighbours and related ports. 
  /// </summary>
  public class PNMLSelectSubnettable : PNMLModifier
  {
    private static IPNMLEnumerable<PNMLElement> withNeighboursIfProcessOrPort(PNMLElement elem)
    {
      // Two contour steps take in the neighbours and the ports related to them.
      var result = new PNMLSelection(elem);
      if (elem is PNMLProcess || elem is PNMLPort)
      {
        result.AddRange(result.Contour);
        result.AddRange(result.Contour);
      }
      return result;
    }

    private static void doApply(IPNMLSelection sel)
    {
      if (sel.Nodes.IsEmpty) return;
      // Works on a clone because elements are removed during the loop. Hatch arcs whose process
      // node is not selected are dropped.
      foreach (var elem in sel.ArcsWithVirtual.Clone())
      {
        if (elem is PNMLProcessHatchArc &&
          !sel.Contains((elem as PNMLProcessHatchArc).processNode))
          sel.Remove(elem);
      }
      // The closure repeats the expansion until no new process or port is reached.
      sel.AddRange(sel.Closure(withNeighboursIfProcessOrPort));
    }

    /// <summary>
    /// Applies when there is a PNMLProcess or PNMLPort in the selection 
    /// and it is connected to neighbours or related ports that are not in selection.
    /// </summary>
    /// <param name="sel">the selection</param>
    /// <returns></returns>
    public override bool Applies(IPNMLSelectionRO sel)
    {
      // Runs the expansion on a copy, and applies only if that copy would differ from the
      // selection.
      var seltest = sel.Clone();
      doApply(seltest);
      return !seltest.HasSameElementsAs(sel);
    }

    /// <summary>
    /// Select the node with all its neighbours and related ports. 
    /// </summary>
    /// <param name="sel">the selection</param>
    public override void Apply(IPNMLSelection sel)
    {
      if (!Applies(sel)) return;
      doApply(sel);
    }
  }
}
