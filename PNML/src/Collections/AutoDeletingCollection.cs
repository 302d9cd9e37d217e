/*
 * Keeps a collection in step with its elements' deletion: Add subscribes to each element's
 * Deleting event so that a deleted element drops out by itself, and Remove and Clear unsubscribe
 * first.
 */
using PNML;

using PNMLUtilities;
namespace PNML.Collections
{
  public class AutoDeletingCollection<T> : PNMLs<T> where T : class, IDeletable
  {
	public override void Add(T elem)
	{
	  elem.Deleting += new DeletingEventHandler(
		removeDeletable);
	  base.Add(elem);
	}

	private void removeDeletable(IDeletable elem)
	{
	  if(elem is T)
		base.Remove(elem as T);
	}

	public override void Remove(T elem)
	{
	  elem.Deleting -= new DeletingEventHandler(
		removeDeletable);
	  base.Remove(elem);
	}

	public override void Clear()
	{
	  foreach (T elem in this)
		elem.Deleting -= new DeletingEventHandler(
		  removeDeletable);
	  base.Clear();
	}
  }
}
