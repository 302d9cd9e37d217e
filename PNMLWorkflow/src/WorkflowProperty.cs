using PNML;
using PNMLModifiers;

namespace PNMLWorkflow
{
  /// <summary>
  /// Returns true if a path in the workflow net (N) starts at a node defines as Input
  /// and ends at a node defines as Output
  /// </summary>
  public class WorkflowProperty : PathProperty
  {
    /// <summary>
    /// Passes true for both base flags; their meaning is defined in PathProperty.
    /// </summary>
    public WorkflowProperty() : base(true, true) { }

  } // WorkflowProperty
} // PNMLWorkflow
