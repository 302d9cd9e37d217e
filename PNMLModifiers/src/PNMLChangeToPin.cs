using System;
using PNML;
using PNML.Collections;
using PNMLProperties;

namespace PNMLModifiers  {

  /// <summary>
  /// A PNMLModifier that, when there are places selected on a PNML Page,
  ///  replaces the places with Pins, i.e. ReferencePlaces, and adds them to the interface of the Page . 
  /// </summary>
  public class PNMLChangeToPin : PNMLModifier
  {

    static readonly IPNMLModifier unOverlapper = 
      new PNMLSequentialModifier(
				 new PNMLUnOverlapWithin(), 
				 new PNMLUnOverlapWithRest()
				 );

    /// <summary>
    /// Applies to a selection that consists of places in a network that is a PNMLSubnet.
    /// </summary>
    /// <param name="sel">the selection</param>
    /// <returns></returns>
    public override bool Applies(IPNMLSelectionRO sel)
    {
      // Both a place in the selection and a net nested in a page are needed, because the copies go
      // to the container of that page.
      return !sel.Places.IsEmpty &&
	sel.Net is PNMLSubnetIn<PNMLPage>;
    }

    /// <summary>
    /// Replaces Places by Pins.
    /// </summary>
    /// <param name="sel">the selection</param>
    public override void Apply(IPNMLSelection sel)
    {
      // Guards direct calls, since the cast to the subnet type below would otherwise yield null.
      if (!Applies(sel)) return;
      PNMLSubnetIn<PNMLPage> net = sel.Net as PNMLSubnetIn<PNMLPage>;
      PNMLPage innerPage = net.ContainerNode;
      IPNMLSelection selIn = new PNMLSelection(innerPage.Container);
      foreach (var place in sel.Places) selIn.Add(place);

      //Copy selected places to the container net
      var old2New = innerPage.Container.CopyFrom(selIn);

      //Make a selection of the new versions, for layouting
      IPNMLSelection selNew = new PNMLSelection(innerPage.Container);
      // The range holds only copies of places because only places were added to selIn, which makes
      // the cast safe.
      foreach (var elem in old2New.Range)
      {
        PNMLPlace place = (PNMLPlace)elem;
        selNew.Add(place);
      }
      // The copies are gathered at the page's center and then spread out, so they neither overlap
      // each other nor the rest of the container net.
      selNew.Center = innerPage.Center;
      unOverlapper.Apply(selNew);

      //Replace the selected places by refererence pins 
      foreach (PNMLPlace place in selIn)
      {
        PNMLPlace newPlace = old2New.Of(place) as PNMLPlace;
        PNMLReferencePlace  pin =
          new PNMLReferencePlace(place.Center, PNMLRefOrPlace.DefaultSize, newPlace, net);

        // The pin takes over the arcs of the place, after which the place is deleted.
        PNMLMergeNodes.Swallow(pin, place);
		   
        sel.Add(pin);
      }
      // Drops the deleted places so the selection keeps only the new pins and the elements that
      // were already live.
      sel.RemoveDeleted();
    }
  }
}
