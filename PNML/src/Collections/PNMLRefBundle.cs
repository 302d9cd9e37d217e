using PNML;

using PNMLUtilities;

namespace PNML.Collections
{
  // the references to the first compartment as references
  // to a place in the page with the references, which are
  // NOT yet the bundling of those references as one mediating
  // arc. But we can obtain the mediating arc from one of them,
  // if there are any left in the bundle.
  public class PNMLRefBundle : AutoDeletingCollection<PNMLReferencePlace>
  {
	public PNMLPageHatchArc Arc
	{
	  get
	  {
		PNMLReferencePlace first = One;
		return (first == null) ? null : first.Arc;
	  }
	}

	public override void Clear()
	{
	  // Removes each element via Remove so the arc-deleting rule below applies, instead of the
	  // base Clear.
	  this.RemoveRange(this);
	}

	public override void Remove(PNMLReferencePlace elem)
	{
	  base.Remove(elem);
	  // Bundles should be maximal if possible:
	  // if invariant is broken then delete bundling medarc
	  // medarc cannot exist anymore without all references thru
	  // and to original place and transition
	  if(IsEmpty)
		elem.Arc.Delete();
	}

  }
}
