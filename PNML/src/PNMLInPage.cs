/*
 * Defines a rectangle node whose members are decided purely by geometry: every element in the same
 * container whose centre lies within its bounds. It holds no content of its own, so copying
 * recreates only its position, size, name and description in the target net, and visiting
 * dispatches to visitInPage.
 */
namespace PNML {
    using System.Drawing;
    using PNML.Collections;

    public class PNMLInPage : PNMLUnconnectedNode, IPNMLHollow {
        public
        PNMLInPage(
                   Point   center,
                   Size    dimension,
                   IPNMLNet parent 
                  ) : this(center, dimension, parent, "")
        { }

        public
        PNMLInPage(
                   Point   center,
                   Size    dimension,
                   IPNMLNet parent,
                   string id
                  ) : base(center, dimension, parent, id)
        { }

        public
        override void CopyToUsing(
                                  IPNMLNet                 net,
                                  PNMLBijection<PNMLElement,
                                  PNMLElement>           old2new
                                 )
        {
            // Skips the copy when this element already appears on either side of the mapping, so
            // repeated copy passes never create a second duplicate.
            if (old2new.Of(this)!=null || old2new.Original(this)!=null) return;
            PNMLInPage result = new PNMLInPage(this.Center, this.Dimension, net);
            old2new.SetOf(this, result);
            result.Name        = this.Name;
            result.Description = this.Description;
        }

        public override    void Accept(IVisitEPNML visitor)
        { visitor.visitInPage(this); }

        public override string IdPrefix {
            get { return "ip"; }
        }

        public override string kind {
            get { return "rectangle"; }
        }

        public
        IPNMLSelectionRO Members
        {
            get {
                // Computed fresh on each read, so moving an element changes membership at once;
                // Rectangle.Contains excludes points on the right and bottom edges.
                Rectangle r = this.Bounds;
                IPNMLSelection res = new PNMLSelection(this.Container);
                foreach (PNMLElement e in this.Container.ContentAsSelection) {
                    if (r.Contains(e.Center)) {
                        res.Add(e);
                    }
                }
                return res;
            }
        }
    }
}
