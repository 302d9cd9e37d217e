using System;

namespace PNMLModifiers
{
  /// <summary>
  /// Marks the constructor a modifier factory uses, with the number of its parameter set.
  /// </summary>
  [AttributeUsage(AttributeTargets.Constructor)]
  public class PNMLFactoryParameterAttribute : Attribute
  {
    public PNMLFactoryParameterAttribute(int parameterSet) {
    }
  }
}
