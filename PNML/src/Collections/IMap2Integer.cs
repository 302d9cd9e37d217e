/*
 * Declares a map from arbitrary object keys to integers with a default value, cloning, a key
 * domain, and element-wise combination of two maps through a supplied integer operation.
 */
using System.Collections;

namespace PNML.Collections
  {
  public delegate int IntegerOperationDelegate(int x, int y);
  /// <summary>
  /// A map of objects to integers.
  /// </summary>
  public interface IMap2Integer
    { int DefaultValue  { get; }
      int this[object orig]
                     { get; set; }
      IMap2Integer Clone { get; }
      IMap2Integer ElementWise(IntegerOperationDelegate op,IMap2Integer map);
      IEnumerable Domain { get; }
      string ToString();
    }
  }
