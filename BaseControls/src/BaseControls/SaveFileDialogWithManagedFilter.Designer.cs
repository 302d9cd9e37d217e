using System.Windows.Forms;
using System.ComponentModel;

namespace BaseControls {
	/// <summary> A file dialog wih managed filter for use when saving a file </summary>
	/// <remarks>
	/// Use this class when you want to show a file dialog, offer the user
	/// a choice of extensions and control the action to be taken once the file
	/// is chosen.
	/// </remarks>
	public class SaveFileDialogWithManagedFilter : BaseControls.FileDialogWithManagedFilter
	{
		#region designer code

		/// <summary> Required designer variable. </summary>
		private System.ComponentModel.IContainer components = null;
		private SaveFileDialog theFileDialog = null;
		
		/// <summary> Default save file dialog with managed filter. </summary>
		public SaveFileDialogWithManagedFilter()
		{
			InitializeComponent();
			Manage(theFileDialog);
		}
		/// <summary> Default save file dialog with managed filter. </summary>
		public SaveFileDialogWithManagedFilter(IContainer container)
		{
			container.Add(this);
			InitializeComponent();
			Manage(theFileDialog);
		}
		/// <summary> Clean up any resources being used. </summary>
		protected override void Dispose( bool disposing )
		{
			if(disposing)
			{
				if(components != null)
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}
		private void InitializeComponent()
		{
			this.theFileDialog = new SaveFileDialog();
		}
		#endregion

	}
}
