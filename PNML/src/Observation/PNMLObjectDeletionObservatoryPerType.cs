/*
 * Subscribes to the Deleting event of each object the base class reports as added, and on deletion
 * passes the object to update and then unsubscribes.
 */
namespace PNML.Observation
{
    public class PNMLObjectDeletionObservatoryPerType : PNMLObjectAdditionObservatoryPerType
	{
        public PNMLObjectDeletionObservatoryPerType(PNMLDocument doc, bool includeExistingObjects)
            : base(doc, includeExistingObjects)
        { }

		protected override void onAdding(PNMLObject obj)
		{
			obj.Deleting += new DeletingEventHandler(onDeleting);
		}

		protected override void onDeleting(IDeletable obj)
		{
			this.update((PNMLObject)obj);
			obj.Deleting -= new DeletingEventHandler(onDeleting);
		}
	}
}
