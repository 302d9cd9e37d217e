/*
 * Shows a grid of name and file pairs, bound directly to the single table held in its data set,
 * inside a group box that fills the control.
 */
namespace Velvonix.UserControls {
	using System.ComponentModel;
	using System.Drawing;
	using System.Data;
	using System.Windows.Forms;

	using PNML;
	using PNMLManagers;
	using PNMLModifiers;
	using PNMLUtilities;

	using BaseControls;
	/// <summary>
	/// Summary description for NetAssignments.
	/// </summary>
	public class NetAssignments : System.Windows.Forms.UserControl {
		/// <summary>
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.Container components = null;
		/// <summary>
		/// Docked to fill the control; the grid inside is anchored on all four sides, so it resizes
		/// with the box.
		/// </summary>
		private System.Windows.Forms.GroupBox gbNetAssignments;
		/// <summary>
		/// Bound to the table itself rather than through the data set, so DataMember stays empty.
		/// </summary>
		private System.Windows.Forms.DataGrid dgNetAssignment;
		private System.Data.DataSet dsNetAssignment;
		/// <summary>
		/// Name and file are both required, and each may appear only once in the table. New rows
		/// get the name "c". The file column is read-only, so only code sets it.
		/// </summary>
		private System.Data.DataTable tNetAssignment;
		/// <summary>
		/// Its column name is "name", which the first unique constraint refers to, not the field
		/// name.
		/// </summary>
		private System.Data.DataColumn cname;
		private System.Data.DataColumn file;

		public NetAssignments() {
			// This call is required by the Windows.Forms Designer.
			InitializeComponent();
		}
		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing ) {
			if( disposing ) {
				if (components != null) {
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}
		#region Component Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent() {
			this.gbNetAssignments = new System.Windows.Forms.GroupBox();
			this.dgNetAssignment = new System.Windows.Forms.DataGrid();
			this.dsNetAssignment = new System.Data.DataSet();
			this.tNetAssignment = new System.Data.DataTable();
			this.cname = new System.Data.DataColumn();
			this.file = new System.Data.DataColumn();
			this.gbNetAssignments.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.dgNetAssignment)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.dsNetAssignment)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.tNetAssignment)).BeginInit();
			this.SuspendLayout();
			//
			// gbNetAssignments
			//
			this.gbNetAssignments.Controls.Add(this.dgNetAssignment);
			this.gbNetAssignments.Dock = System.Windows.Forms.DockStyle.Fill;
			this.gbNetAssignments.Location = new System.Drawing.Point(0, 0);
			this.gbNetAssignments.Name = "gbNetAssignments";
			this.gbNetAssignments.Size = new System.Drawing.Size(160, 216);
			this.gbNetAssignments.TabIndex = 0;
			this.gbNetAssignments.TabStop = false;
			this.gbNetAssignments.Text = "net assignments";
			//
			// dgNetAssignment
			//
			this.dgNetAssignment.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom)
				| System.Windows.Forms.AnchorStyles.Left)
				| System.Windows.Forms.AnchorStyles.Right)));
			this.dgNetAssignment.CaptionVisible = false;
			this.dgNetAssignment.DataMember = "";
			this.dgNetAssignment.DataSource = this.tNetAssignment;
			this.dgNetAssignment.HeaderForeColor = System.Drawing.SystemColors.ControlText;
			this.dgNetAssignment.Location = new System.Drawing.Point(8, 16);
			this.dgNetAssignment.Name = "dgNetAssignment";
			this.dgNetAssignment.RowHeadersVisible = false;
			this.dgNetAssignment.Size = new System.Drawing.Size(144, 192);
			this.dgNetAssignment.TabIndex = 0;
			//
			// dsNetAssignment
			//
			this.dsNetAssignment.DataSetName = "dsNetAssignment";
			this.dsNetAssignment.Locale = new System.Globalization.CultureInfo("en-US");
			this.dsNetAssignment.Tables.AddRange(new System.Data.DataTable[] {
			                                                                 	this.tNetAssignment});
			//
			// tNetAssignment
			//
			this.tNetAssignment.Columns.AddRange(new System.Data.DataColumn[] {
			                                                                   	this.cname,
			                                                                   	this.file});
			this.tNetAssignment.Constraints.AddRange(new System.Data.Constraint[] {
			                                                                      	new System.Data.UniqueConstraint("Constraint1", new string[] {
			                                                                      	                                                             	"name"}, false),
			                                                                      	new System.Data.UniqueConstraint("Constraint2", new string[] {
			                                                                      	                                                             	"file"}, false)});
			this.tNetAssignment.TableName = "tNetAssignment";
			//
			// cname
			//
			this.cname.AllowDBNull = false;
			this.cname.Caption = "cname";
			this.cname.ColumnName = "name";
			this.cname.DefaultValue = "c";
			//
			// file
			//
			this.file.AllowDBNull = false;
			this.file.Caption = "file";
			this.file.ColumnName = "file";
			this.file.DefaultValue = "";
			this.file.ReadOnly = true;
			//
			// NetAssignments
			//
			this.Controls.Add(this.gbNetAssignments);
			this.Name = "NetAssignments";
			this.Size = new System.Drawing.Size(160, 216);
			this.gbNetAssignments.ResumeLayout(false);
			((System.ComponentModel.ISupportInitialize)(this.dgNetAssignment)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.dsNetAssignment)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.tNetAssignment)).EndInit();
			this.ResumeLayout(false);

		}
		#endregion

	}

}
