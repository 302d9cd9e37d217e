using PNML;
using System;

namespace PNMLModifiers  {
  public class PNMLChangeStoreArcAspect : PNMLElementModifier
  {
    /// <summary>
    /// A spec starting with "non" turns the aspect off, e.g. "nonX" gives aspect 'X' with wanted
    /// false. A spec without that prefix, however short, turns the aspect on.
    /// </summary>
    public PNMLChangeStoreArcAspect(string spec)
    {
      if (spec.StartsWith("non", StringComparison.Ordinal))
      {
	_wanted = false;
	spec = spec.Substring(3);
      }
      _aspect = char.ToUpper((spec.ToCharArray(0, 1))[0]);
    }

    public override bool Applies(PNMLElement elem)
    {
      if (!(elem is PNMLArc))
	return false;
      PNMLArc arc = (PNMLArc)elem;

      if (!PNMLTransPlaceArc.IsStoreType(arc.FullType))
	return false;
      // Applies only when setting the aspect would actually change the full type.
      return arc.FullType != PNMLTransPlaceArc.WithAspect(
      arc.FullType, _aspect, _wanted);
    }

    public override void Apply(PNMLElement elem)
    {
      if (!Applies(elem))
	return;

      if (elem is PNMLTransPlaceArc)
      {
	PNMLTransPlaceArc arc = (PNMLTransPlaceArc)elem;
	arc.SetFullType(PNMLTransPlaceArc.WithAspect(
	arc.FullType, _aspect, _wanted));
      }
      else if (elem is PNMLPageHatchArc)
      {
        // A hatch arc has no type of its own, so the aspect is applied to every trans-place arc of
        // each of its pins.
        foreach (PNMLReferencePlace pin in
          (elem as PNMLPageHatchArc).Pins)
        {
          foreach (PNMLTransPlaceArc arc in
            pin.ConnectingArcsInclRefs)
          {
            arc.SetFullType(PNMLTransPlaceArc.WithAspect(
              arc.FullType, _aspect, _wanted));
          }
        }
      }
    }

    private readonly char _aspect;
    private readonly bool _wanted = true;
  }
}
