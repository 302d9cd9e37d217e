/*
 * Lets the user edit a PNML document's roles in a grid and writes the changes back only when OK is
 * clicked. SetSubject loads one table row per role and stores the role's name twice, so that a
 * later rename can be matched to its role. While the user edits, the column-change handler keeps
 * each name unique and non-empty and each capacity at least 1. Every edit, row deletion and grid
 * resize also recomputes the width of the name column. On OK, each row renames, updates or creates
 * a role, and any role left without a row is deleted; Cancel leaves the document as it was.
 */
using System;
using System.Drawing;
using System.Collections.Specialized;
using System.Collections;
using System.ComponentModel;
using System.Windows.Forms;
using System.Data;

using PNML;
using PNML.Collections;

namespace Velvonix
{
	public class RoleEditorForm : System.Windows.Forms.Form
	{
		private System.ComponentModel.Container components = null;
		private System.Windows.Forms.Button btnOK;
		private System.Windows.Forms.Button btnCancel;
		private System.Windows.Forms.DataGrid dgRoleInfo;
		private System.Windows.Forms.DataGridTableStyle roleEditorStyle;
		private System.Windows.Forms.DataGridTextBoxColumn nameColumnStyle;
		private System.Windows.Forms.DataGridTextBoxColumn capacityColumnStyle;
		private System.Windows.Forms.GroupBox gbExtantRoles;
		private System.Data.DataSet dsRoles;
		private System.Data.DataTable dtRoles;
		private System.Data.DataColumn dcName;
		private System.Data.DataColumn dcCapacity;
        private DataColumn dcOrigName;

		private PNMLDocument _doc = new PNMLDocument();

		public RoleEditorForm()
		{
			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();
		}

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if (components != null) 
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}

		#region Windows Form Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		[System.Diagnostics.DebuggerStepThrough]
		void InitializeComponent()
		{
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(RoleEditorForm));
            this.btnOK = new System.Windows.Forms.Button();
            this.btnCancel = new System.Windows.Forms.Button();
            this.dgRoleInfo = new System.Windows.Forms.DataGrid();
            this.dtRoles = new System.Data.DataTable();
            this.dcName = new System.Data.DataColumn();
            this.dcCapacity = new System.Data.DataColumn();
            this.dcOrigName = new System.Data.DataColumn();
            this.roleEditorStyle = new System.Windows.Forms.DataGridTableStyle();
            this.nameColumnStyle = new System.Windows.Forms.DataGridTextBoxColumn();
            this.capacityColumnStyle = new System.Windows.Forms.DataGridTextBoxColumn();
            this.gbExtantRoles = new System.Windows.Forms.GroupBox();
            this.dsRoles = new System.Data.DataSet();
            ((System.ComponentModel.ISupportInitialize)(this.dgRoleInfo)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.dtRoles)).BeginInit();
            this.gbExtantRoles.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.dsRoles)).BeginInit();
            this.SuspendLayout();
            // 
            // btnOK
            // 
            this.btnOK.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right))));
            this.btnOK.DialogResult = System.Windows.Forms.DialogResult.OK;
            this.btnOK.Font = new System.Drawing.Font("Microsoft Sans Serif", 10F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.btnOK.ForeColor = System.Drawing.SystemColors.ControlText;
            this.btnOK.Location = new System.Drawing.Point(56, 184);
            this.btnOK.Name = "btnOK";
            this.btnOK.Size = new System.Drawing.Size(75, 23);
            this.btnOK.TabIndex = 2;
            this.btnOK.Text = "OK";
            this.btnOK.Click += new System.EventHandler(this.btnOK_Click);
            // 
            // btnCancel
            // 
            this.btnCancel.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right))));
            this.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.btnCancel.Font = new System.Drawing.Font("Microsoft Sans Serif", 10F);
            this.btnCancel.ForeColor = System.Drawing.SystemColors.ControlText;
            this.btnCancel.Location = new System.Drawing.Point(140, 184);
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.Size = new System.Drawing.Size(75, 23);
            this.btnCancel.TabIndex = 6;
            this.btnCancel.Text = "Cancel";
            // 
            // dgRoleInfo
            // 
            this.dgRoleInfo.AccessibleName = "DataGrid";
            this.dgRoleInfo.AccessibleRole = System.Windows.Forms.AccessibleRole.Table;
            this.dgRoleInfo.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.dgRoleInfo.BackgroundColor = System.Drawing.SystemColors.Control;
            this.dgRoleInfo.BorderStyle = System.Windows.Forms.BorderStyle.None;
            this.dgRoleInfo.CaptionBackColor = System.Drawing.SystemColors.Control;
            this.dgRoleInfo.CaptionVisible = false;
            this.dgRoleInfo.DataMember = "";
            this.dgRoleInfo.DataSource = this.dtRoles;
            this.dgRoleInfo.HeaderForeColor = System.Drawing.SystemColors.WindowText;
            this.dgRoleInfo.ImeMode = System.Windows.Forms.ImeMode.NoControl;
            this.dgRoleInfo.Location = new System.Drawing.Point(8, 20);
            this.dgRoleInfo.Name = "dgRoleInfo";
            this.dgRoleInfo.RowHeadersVisible = false;
            this.dgRoleInfo.Size = new System.Drawing.Size(196, 144);
            this.dgRoleInfo.TabIndex = 26;
            this.dgRoleInfo.TableStyles.AddRange(new System.Windows.Forms.DataGridTableStyle[] {
            this.roleEditorStyle});
            this.dgRoleInfo.SizeChanged += new System.EventHandler(this.dgRoleInfo_SizeChanged);
            // 
            // dtRoles
            // 
            this.dtRoles.Columns.AddRange(new System.Data.DataColumn[] {
            this.dcName,
            this.dcCapacity,
            this.dcOrigName});
            this.dtRoles.Constraints.AddRange(new System.Data.Constraint[] {
            new System.Data.UniqueConstraint("Constraint1", new string[] {
                        "rolename"}, true)});
            this.dtRoles.PrimaryKey = new System.Data.DataColumn[] {
        this.dcName};
            this.dtRoles.TableName = "roles";
            this.dtRoles.ColumnChanging += new System.Data.DataColumnChangeEventHandler(this.dtRoles_ColumnChanging);
            this.dtRoles.RowDeleted += new System.Data.DataRowChangeEventHandler(this.dtRoles_RowDeleted);
            // 
            // dcName
            // 
            this.dcName.AllowDBNull = false;
            this.dcName.ColumnName = "rolename";
            this.dcName.DefaultValue = "";
            // 
            // dcCapacity
            // 
            this.dcCapacity.ColumnName = "capacity";
            this.dcCapacity.DataType = typeof(uint);
            // 
            // dcOrigName
            // 
            this.dcOrigName.AllowDBNull = false;
            this.dcOrigName.ColumnMapping = System.Data.MappingType.Hidden;
            this.dcOrigName.ColumnName = "origname";
            this.dcOrigName.DefaultValue = "";
            // 
            // roleEditorStyle
            // 
            this.roleEditorStyle.DataGrid = this.dgRoleInfo;
            this.roleEditorStyle.GridColumnStyles.AddRange(new System.Windows.Forms.DataGridColumnStyle[] {
            this.nameColumnStyle,
            this.capacityColumnStyle});
            this.roleEditorStyle.HeaderForeColor = System.Drawing.SystemColors.ControlText;
            this.roleEditorStyle.MappingName = "roles";
            // 
            // nameColumnStyle
            // 
            this.nameColumnStyle.Format = "";
            this.nameColumnStyle.FormatInfo = null;
            this.nameColumnStyle.HeaderText = "role";
            this.nameColumnStyle.MappingName = "rolename";
            this.nameColumnStyle.NullText = "";
            this.nameColumnStyle.Width = 75;
            // 
            // capacityColumnStyle
            // 
            this.capacityColumnStyle.Format = "";
            this.capacityColumnStyle.FormatInfo = null;
            this.capacityColumnStyle.HeaderText = "capacity";
            this.capacityColumnStyle.MappingName = "capacity";
            this.capacityColumnStyle.NullText = "";
            this.capacityColumnStyle.Width = 75;
            // 
            // gbExtantRoles
            // 
            this.gbExtantRoles.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right));
            this.gbExtantRoles.Controls.Add(this.dgRoleInfo);
            this.gbExtantRoles.Location = new System.Drawing.Point(8, 8);
            this.gbExtantRoles.Name = "gbExtantRoles";
            this.gbExtantRoles.Size = new System.Drawing.Size(208, 168);
            this.gbExtantRoles.TabIndex = 23;
            this.gbExtantRoles.TabStop = false;
            this.gbExtantRoles.Text = "roles";
            // 
            // dsRoles
            // 
            this.dsRoles.DataSetName = "roles";
            this.dsRoles.Locale = new System.Globalization.CultureInfo("en-US");
            this.dsRoles.Tables.AddRange(new System.Data.DataTable[] {
            this.dtRoles});
            // 
            // RoleEditorForm
            // 
            this.AcceptButton = this.btnOK;
            this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
            this.AutoScroll = true;
            this.CancelButton = this.btnCancel;
            this.ClientSize = new System.Drawing.Size(224, 213);
            this.ControlBox = false;
            this.Controls.Add(this.gbExtantRoles);
            this.Controls.Add(this.btnCancel);
            this.Controls.Add(this.btnOK);
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "RoleEditorForm";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.Text = "Edit roles";
            this.Load += new System.EventHandler(this.editRoles_Load);
            ((System.ComponentModel.ISupportInitialize)(this.dgRoleInfo)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.dtRoles)).EndInit();
            this.gbExtantRoles.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.dsRoles)).EndInit();
            this.ResumeLayout(false);

		}
		#endregion

		/// <summary>
		/// Replaces the empty default document and reloads the grid from its roles, so call it
		/// before the dialog is shown.
		/// </summary>
		public void SetSubject(PNMLDocument doc)
		{
			_doc = doc;
			initializeWithExistingRoles();
		}
		private PNMLDocument subject
		{
			get { return _doc;}
		}

		private void initializeWithExistingRoles()
		{
			this.SuspendLayout();
			dtRoles.BeginLoadData();
			// Clearing first means a second call to SetSubject replaces the rows instead of adding
			// to them.
			dtRoles.Rows.Clear();
			DataRow dr;
			for (var ie=subject.Roles.GetEnumerator(); ie.MoveNext();)
			{
				PNMLRole role = (PNMLRole) ie.Current;
				dr = dtRoles.NewRow();
                // origname keeps the name the role had in the model. A row added in the grid keeps
                // the empty default, which tells OK to create the role.
                dr["origname"] = role.Name;
                dr["rolename"] = role.Name;
				dr["capacity"] = role.Count;
				dtRoles.Rows.Add(dr);
			}
			dtRoles.EndLoadData();
			this.ResumeLayout();			
		}

		private void adjustDatagridLayout()
		{
			// The name column takes the width left over after the capacity column, the row headers
			// and a visible vertical scrollbar.
			int width = dgRoleInfo.Width
				- capacityColumnStyle.Width
				- roleEditorStyle.RowHeaderWidth;
			foreach (System.Windows.Forms.Control c in dgRoleInfo.Controls)
			{
				// The horizontal scrollbar is hidden because the columns are sized to fill the
				// grid's width.
				if (c is System.Windows.Forms.HScrollBar)
				{
					c.Visible = false;
				}
				else if (c is System.Windows.Forms.VScrollBar && c.Visible)
				{
					width -= c.Width;
				}
			}
			// Example: with width 196, capacity column 75, a row header width of 0 and no visible
			// scrollbar, the name column gets 196 - 75 - 0 - 2 = 119.
			nameColumnStyle.Width = width - 2;
		}
		private void editRoles_Load(object sender, System.EventArgs e)
		{
			this.SuspendLayout();
			// Runs on Load, after SetSubject has filled the rows, so a vertical scrollbar shown
			// for many roles is already counted.
			adjustDatagridLayout();
			this.ResumeLayout();
		}

		private void dtRoles_ColumnChanging(object sender, System.Data.DataColumnChangeEventArgs e)
		{
			switch (e.Column.ColumnName)
			{
				case "rolename":
					StringCollection names = new StringCollection();
					foreach (DataRow jr in dtRoles.Rows)
					{
						// The edited row is left out, so confirming a row's current name is not
						// taken as a clash with itself.
						if (jr != e.Row)
						{
                            names.Add(jr["rolename"].ToString());
						}
					}
					// The proposed name is checked against the names of every other row. This
					// keeps the rolename primary key from rejecting the edit.
					e.ProposedValue = PNMLRole.UniqueNonEmptyAmong(e.ProposedValue.ToString(), names);
					try
					{
						// A new row's capacity is DBNull, so converting it throws
						// InvalidCastException. Any row whose name is set therefore ends up with a
						// positive capacity, at least 1.
						if (Convert.ToInt32(e.Row["capacity"]) > 0)
						{
							e.Row["capacity"] = e.Row["capacity"];
						}
						else
						{
							// A capacity of zero or less is replaced with 1.
							e.Row["capacity"] = 1;
						}
					}
					catch (System.InvalidCastException)
					{
						e.Row["capacity"] = 1;
					}
					break;
				case "capacity":
					try
					{
						// A zero capacity is refused: the old positive value is kept, or 1 if
						// there is none.
						if (Convert.ToInt32(e.ProposedValue) <= 0)
						{
							if (Convert.ToInt32(e.Row["capacity"]) > 0)
							{
								// The row still holds its old value here, because the proposed
								// value is only committed after this handler returns.
								e.ProposedValue = e.Row["capacity"];
							}
							else
							{
								e.ProposedValue = 1;
							}
						}
					}
					catch (System.InvalidCastException)
					{
						// This catch is reached when the cell was cleared (DBNull) or the old
						// value is DBNull; in both cases the capacity becomes 1.
						e.ProposedValue = 1;
					}
					break;
				default:
					return;
			}
			// Added or renamed rows can make the vertical scrollbar appear, which changes the
			// space left for the name column.
			adjustDatagridLayout();
		}

		private void dtRoles_RowDeleted(object sender, DataRowChangeEventArgs e)
		{
			adjustDatagridLayout();
		}

		private void dgRoleInfo_SizeChanged(object sender, System.EventArgs e)
		{
			adjustDatagridLayout();
		}

		private void btnOK_Click(object sender, System.EventArgs e)
		{
			// Starts as every model role. Each role matched by a row is taken out, so what is left
			// was deleted in the grid.
			IPNMLs<PNMLRole> toDelete = subject.Roles.Clone();
            string origName, newName;
            PNMLRole role;
            // The map is built before any row renames a role, so a row still finds its role after
            // an earlier row has taken or changed that name.
            Hashtable byOrigName = new Hashtable();
            foreach (PNMLRole r in subject.Roles)
            {
                byOrigName[r.Name] = r;
            }
			foreach (DataRow dr in dtRoles.Rows)
			{
                origName = (string)dr["origname"];
                newName = (string)dr["rolename"];
                role = null;
				if (origName == string.Empty)
				{
					// A grid-added row reuses a role that already has that name or creates a new
					// one; removing it from toDelete keeps it.
					role = subject.ExistingOrNewRoleNamed(newName);
					toDelete.Remove(role);
				}
				else
				{
					// Look up by the original name before renaming, or a renamed role would not be
					// found.
					role = byOrigName.Contains(origName) ? (PNMLRole)byOrigName[origName] : subject.ExistingOrNewRoleNamed(origName);
                    role.Name = newName;
					toDelete.Remove(role);
				}
				// Convert.ToInt32 throws OverflowException for a capacity above int.MaxValue.
				role.Count =  Convert.ToInt32((UInt32)dr["capacity"]);
			}
			// Deletion runs only after every row has been matched, so a role is never deleted
			// while a later row still refers to it.
			foreach (PNMLRole anyRole in toDelete)
			{
				anyRole.Delete();
			}
		}
	}
}
