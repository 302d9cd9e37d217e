/*
 * Abstract base for net objects, giving them identity, naming, a visitor hook and a settable
 * Center that moving and copying build on.
 */
using System.Drawing;
using PNML.Collections;

namespace PNML
{
    public abstract class PNMLObject : Deletable, IPNMLObject
    {
        public abstract string IdPrefix { get; }
        public abstract string kind { get; }
        public abstract string Id { get; }
        public abstract string Name { get; set; }
        public abstract string Description { get; set; }
        public abstract PNMLDocument Document { get; }

        public abstract void Accept(IVisitEPNML visitor);

        public abstract Point Center { get; set; }

        public abstract void CopyToUsing(IPNMLNet net, PNMLBijection<PNMLElement, PNMLElement> old2new);

        /// <summary>
        /// Reads Center and writes it back shifted, so each subclass's Center setter decides what
        /// actually moves.
        /// </summary>
        public void Offset(Point dxy)
        {
            Point current = Center;
            Center = new Point(current.X + dxy.X, current.Y + dxy.Y);
        }

        public void CopyTo(IPNMLNet net)
        {
            // Starts a copy with an empty old-to-new map, which CopyToUsing fills.
            CopyToUsing(net, new PNMLBijection<PNMLElement, PNMLElement>());
        }

        public override string ToString()
        {
            if (string.IsNullOrEmpty(Name))
                return "(" + Id + ")";
            return Name;
        }
    }
}
