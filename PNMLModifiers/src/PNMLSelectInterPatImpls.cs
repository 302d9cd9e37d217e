using PNML;
using PNML.Collections;

namespace PNMLModifiers
{
    /// <summary>
    /// A port has 4 sectors, each having its pair from the diagonally opposite
    /// </summary>
	public class PNMLSelectInterPatImpls : PNMLModifier
	{        
        /// <summary>
        /// a method to help out on port
        /// </summary>
        /// <param name="port"></param>
        /// <returns></returns>
        protected static IPNMLSelection interPatImpl (PNMLPort port) {
            // The contour is added four times, so the selection is grown ring by ring, reaching up
            // to four steps out from the port.
            PNMLSelection sel = new PNMLSelection(port);
			sel.AddRange(sel.Contour);
			sel.AddRange(sel.Contour);
			sel.AddRange(sel.Contour);
			sel.AddRange(sel.Contour);
            return sel;
        }


		/// <summary>
        /// checks if any of the ports in the net has a complement either within the selection or without.
		/// </summary>
		public override bool Applies(IPNMLSelectionRO sel)
		{
            if (sel.IsEmpty)
                return false;
            foreach (PNMLPort port in sel.Net.ContentAsSelection.Ports)
            {
                IPNMLSelection portSel = interPatImpl (port);
                // This applies when the selection overlaps the neighbourhood of any port in the
                // whole net, not only of selected ports.
                if (!sel.Only(portSel).IsEmpty)
                    return true;
            }
            return false;
		}

		/// <summary>
        /// selects interpattern implications inside the given selection, if any of which complemented.
		/// </summary>
		/// <param name="sel">Given selection.</param>
		public override void Apply(IPNMLSelection sel)
		{
            IPNMLSelection ret = new PNMLSelection(sel.Net);
            foreach (PNMLPort port in sel.Net.ContentAsSelection.Ports)            {
                IPNMLSelection portSel = interPatImpl(port);
                if ( !sel.Only(portSel).IsEmpty ) {
                    ret.AddRange(portSel); 
                }
			}
            // Without a match the selection is left unchanged.
            if (!ret.IsEmpty)
            {
                sel.Clear();
                sel.AddRange(ret);
            }
        }
	}
}
