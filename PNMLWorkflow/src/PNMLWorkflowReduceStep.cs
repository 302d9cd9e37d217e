using PNML;

using PNMLModifiers;
using PNMLProperties;
using PNMLClassChecks;

namespace PNMLWorkflow
{
  /// <summary>
  /// As defined in PNMLModifiers
  /// PNMLModifier y = new PNMLModifierType1(x);
  /// Bool b = y.Applies(sel);
  /// if(b) z = y.Execute(sel);
  ///   or
  /// z = y.Execute(sel1, sel2); 
  /// </summary>
  public class PNMLWorkflowReduceStep : PNMLModifier
  {
    static private readonly PNMLWorkflowReduction apply_wfp = new PNMLWorkflowReduction();

    static readonly IPNMLModifier apply_SpecialArcs = new NodesWithSpecialArcs();

    #region PNMLModifier Members

    /// <summary>
    /// Always false, so a caller that checks Applies before Execute never changes the selection;
    /// Apply does nothing.
    /// </summary>
    public override bool Applies(IPNMLSelectionRO sel)
    {
      return false;
    }



    public override void Apply(IPNMLSelection sel)
    {
    }





    #endregion
  } // PNMLWorkflowreduceStep

} // namespace PNMLWorkflow (reduction)
