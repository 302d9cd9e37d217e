/*
 * Declares a predicate delegate that tests a single transition.
 */
namespace PNML
  {
  public delegate bool PNMLTransitionProperty(PNMLTransition trans);
  }
