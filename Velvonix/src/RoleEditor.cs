/*
 * Offers a modifier that applies to every selection and, when applied, opens a modal role editor
 * dialog for the document of the selection's net.
 */
namespace Velvonix {
	using System.Windows.Forms;

	using PNMLUtilities;
	using PNML;
	using PNMLIO;
	using PNMLManagers;
	using PNMLModifiers;
	using PNMLProperties;
	using Drawing;
	using BririBex;

	public class RoleEditor:PNMLModifier {
		#region IPNMLModifier Members

		public override bool Applies(IPNMLSelectionRO sel) {
			return true;
		}

		public override void Apply(IPNMLSelection sel) {
			RoleEditorForm form = new RoleEditorForm();
			form.SetSubject(sel.Net.Document);
			form.ShowDialog();
		}

		#endregion
	}
}
