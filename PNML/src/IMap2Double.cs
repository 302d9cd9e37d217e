using System.Collections;
using System.Collections.Generic;

namespace PNML
  {
  public delegate double DoubleOperationDelegate(double x, double y);
  /// <summary>
  /// A map is a general associative array (a store-to-value function).
  /// </summary>
  public interface IMap2Double
    { double DefaultValue  { get; }
      /// <summary>
      /// A key that was never set reads as DefaultValue.
      /// </summary>
      double this[object orig]
                     { get; set; }
      IMap2Double Clone { get; }
      /// <summary>
      /// Combines two maps key by key with op.
      /// </summary>
      IMap2Double ElementWise(DoubleOperationDelegate op,IMap2Double map);
      IEnumerable Domain { get; }
    }
  }
