/*
 * Base for elements inside a net. The constructor stores the container, registers the element with
 * it through a cast to PNMLNet, and then asks the container's document for an id based on the
 * requested one. Registration happens before the id is assigned, so Id is still empty while Add
 * runs.
 */
using PNML.Collections;

namespace PNML
{
    public abstract class PNMLElement : PNMLObject, IPNMLElement
    {
        string _name = null;
        string _description = null;
        private readonly IPNMLNet _container;
        private readonly string _id = "";

        public override string Name {
            get {
                // A null name becomes empty on first read, so Name never returns null, but
                // Description can.
                if (_name == null)
                    _name = "";
                return _name;
            }
            set { _name = value; }
        }

        public override string Description {
            get { return _description; }
            set { _description = value; }
        }

        public IPNMLNet Container { get { return _container; } }

        public override string Id { get { return _id; } }

        public override PNMLDocument Document {
            get {
                if (_container == null)
                    return null;
                return _container.Document;
            }
        }

        public abstract bool HasPosition { get; }
        public abstract IPNMLsRO<PNMLElement> ConnectedElements { get; }

        protected PNMLElement(IPNMLNet parent)
            : this(parent, "")
        {
        }

        protected PNMLElement(IPNMLNet parent, string id)
        {
            _container = parent;
            // If the parent is null or is not a PNMLNet, the cast yields null and Add throws; that
            // exception is rethrown as ApplicationException.
            try {
                (parent as PNMLNet).Add(this);
            } catch (System.NullReferenceException ex) {
                throw new System.ApplicationException("Oops, we didn't tell you but you actually have to pass a PNMLNet as the first argument.", ex);
            }
            _id = parent.Document.DocIDFor(this, id);
        }

        public override string ToString()
        {
            string s = "(" + Id + ")";
            // With id "p1" and name "Start" this gives "(p1) Start"; with no name it gives just
            // "(p1)".
            if (Name.Length > 0)
                s += " " + Name;
            return s;
        }
    }
}
