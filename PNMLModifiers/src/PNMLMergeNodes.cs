using PNML;
using PNML.Collections;
using PNMLProperties;

namespace PNMLModifiers
{
  /// <summary>
  /// When there is a PNMLNode specified as primary selection
  /// and there is another PNMLNode selected of the same type, in a subnet,
  /// then all incoming and outgoing arcs of the latter are added to
  /// the PNMLNode. Thereafter the latter node is deleted. 
  /// </summary>
  public class PNMLMergeNodes : PNMLModifierWithPrimarySelector
  {
    /// <summary>
    /// Only two distinct nodes of the same exact type in the same container qualify. Places must
    /// also agree on store and transitions on Xor. Comments, blocks, pages and ports never qualify.
    /// </summary>
    public static bool CanSwallow(PNMLNode eater, PNMLNode food)
    {
      if (eater == null || food == null)
	return false;
      if (food == eater)
	return false;
      if (food.Container != eater.Container)
	return false;
      if (food.GetType() != eater.GetType())
	return false;
      if (food is PNMLRefOrPlace && 
	  (food as PNMLRefOrPlace).MyPlace.IsStore
	  !=
	  (eater as PNMLRefOrPlace).MyPlace.IsStore)
	return false;
      if (food is PNMLTransition &&
	  (food as PNMLTransition).IsXor
	  !=
	  (eater as PNMLTransition).IsXor)
	return false;

      if (food is PNMLComment)
	return false;
      if (food is PNMLBlock)
	return false;
      if (food is PNMLPage)
	return false;
      if (food is PNMLPort)
	return false;

      return true;
    }
		   
    public static void Swallow(PNMLNode eater, PNMLNode food)
    {
      // Endpoints map to themselves so that copied arcs keep their other end, and only food is
      // redirected to eater.
      PNMLBijection<PNMLElement, PNMLElement> old2New = new PNMLBijection<PNMLElement,PNMLElement>();
      foreach (var a in food.ConnectingArcsWithVirtual)
      {
        old2New.SetOf(a.sourceNode, a.sourceNode);
        old2New.SetOf(a.targetNode, a.targetNode);
      }
      old2New.SetOf(food, eater);
      
      PNMLSelection newArcs = new PNMLSelection(eater.Container);
      // Iterates over a clone because copying adds arcs to the nodes involved.
      foreach (PNMLArc a in food.ConnectingArcsWithVirtual.Clone())
      {
        a.CopyToUsing(a.Container, old2New);
        PNMLArc a2 = old2New.Of(a) as PNMLArc;
        if (a2.Container == eater.Container)
          newArcs.Add(a2);
      }
      // Deleting food also removes its old arcs, leaving just the copies on eater.
      food.Delete();
    }

    /// <summary>
    /// Returns only the arcs on eater that were not on it before the merge.
    /// </summary>
    public static IPNMLsRO<PNMLArc> SwallowAndNew(PNMLNode eater, PNMLNode food)
    {
      IPNMLsRO<PNMLArc> result1 = eater.ConnectingArcsWithVirtual.Clone();
      Swallow(eater, food);
      IPNMLsRO<PNMLArc> result2 = eater.ConnectingArcsWithVirtual;
      PNMLs<PNMLArc> result = new PNMLs<PNMLArc>();
      foreach (PNMLArc a in result2)
      {
        if (!result1.Contains(a))
          result.Add(a);
      }
      return result;
    }

    public PNMLMergeNodes(PNMLProvider<PNMLElement> primarySelector) : base(primarySelector) { }

    /// <summary>
    /// When there is a PNMLNode specified as primary selection
    /// and there is another PNMLNode selected of the same type, in a subnet:
    /// applies.
    /// </summary>
    /// <param name="sel">the selection</param>
    /// <returns></returns>
    public override bool Applies(IPNMLSelectionRO sel)
    {
      PNMLNode eater = Primary() as PNMLNode;
      if (eater == null) return false;
      // A clone is used because swallowing deletes nodes from the net.
      foreach (PNMLNode food in sel.Nodes.Clone())
      {
        if (CanSwallow(eater, food))
	  return true;
      }
      return false;
    }

    /// <summary>
    /// New arcs from/to the eater node are added for all incoming and outgoing
    /// arcs of the other node, and the other node is deleted.
    /// </summary>
    /// <param name="sel">the selection</param>
    public override void Apply(IPNMLSelection sel)
    {
      PNMLNode eater = Primary() as PNMLNode;
      if (eater == null) return;
      foreach (PNMLNode food in sel.Nodes.Clone())
      {
        if (CanSwallow(eater, food))
        {
	  foreach (PNMLArc a in SwallowAndNew(eater, food))
	  {
            sel.Add(a);
	  }
	}
      }
      // The eater is always selected at the end, while the deleted food nodes are removed.
      sel.Add(eater);
      sel.RemoveDeleted();
    }
  }
}
