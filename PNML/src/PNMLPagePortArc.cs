/*
 * Page arc whose hatch end is a port. It keeps the port typed and uses "ia" as its id prefix
 * instead of the inherited one.
 */
namespace PNML
{
    public class PNMLPagePortArc : PNMLPageHatchArc, IPNMLPortArc
    {
        private readonly PNMLPort _port;

        public PNMLPagePortArc(PNMLPage page, PNMLPort port)
            : base(page, port)
        {
            _port = port;
        }

        public override string kind
        {
            get {
                return FullType + " arc";
            }
        }

        public override string IdPrefix {
            get { return "ia"; }
        }

        public PNMLPort portNode { get { return _port; } }
    }
}
