/*
 * Marks an object deleted once and raises Deleting only on the first Delete call; later calls,
 * including the finalizer's, do nothing.
 */
namespace PNML
{
    public abstract class Deletable : IDeletable
    {
        public event DeletingEventHandler Deleting;
        bool _deleted = false;

        public void Delete()
        {
            if (_deleted)
                return;

            _deleted = true;
            if (Deleting != null)
                Deleting(this);
        }

        public bool Deleted { get { return _deleted; } }

        ~Deletable()
        {
            Delete();
        }
    }
}
