/*
 * A net modifier that is offered only when the document has at least one role and at least one
 * transition, and opens a modal form on the selected net.
 */
using System.Windows.Forms;
using PNML;
using PNMLUtilities;


namespace Velvonix
{
	public class RoleAssigner : PNMLModifiers.PNMLModifier
	{
        public override bool Applies(IPNMLSelectionRO sel)
        {
            return
                (!sel.Net.Document.Roles.IsEmpty)
                && (!((PNMLNet)sel.Net.Document).AllTransitions().IsEmpty);
        }

        public override void Apply(IPNMLSelection sel)
        {
            RoleAssignerForm raf = new RoleAssignerForm();
            raf.SetSubject(sel.Net);
            raf.ShowDialog();
        }
 	}
}
