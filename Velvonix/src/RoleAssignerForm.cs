/*
 * Shows every transition of the subject's document as a row, with one checkbox column per role,
 * and writes the checked roles back to the transitions when OK is clicked. SetSubject stores the
 * net and filters dvInNet to it, and it has to run before the form loads, because Me_Load rebuilds
 * the table from the subject through updateTable. updateTable uses addColumnFor for the role
 * columns and addRowForTransition for the rows, then sizes the columns. The radio buttons switch
 * the grid between two views of the same table, and mouse clicks toggle role cells. btnOK_Click
 * compares each row with the transition's current roles and adds or removes roles to match.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;
using System.Data;
using PNML;
using YasForms;

namespace Velvonix
{
	public class RoleAssignerForm : System.Windows.Forms.Form
	{
		private System.ComponentModel.Container components = null;
        private DataGrid dgAssignRoles;
        private DataGridTextBoxColumn dgTransitionNameColumnStyle;
        /// <summary>
        /// Template column style: addColumnFor copies its settings into each new role column, and
        /// it maps to "role" rather than to any role id.
        /// </summary>
        private DataGridBoolColumn dgRoleColumnStyle;
        private RadioButton rbAllTasks;
        private RadioButton rbTasksInCurrentNet;
        private DataGridTableStyle dgTaskAssignmentTableStyle;
        private GroupBox gbTransitionsShown;
        private Button btnOK;
        private Button btnCancel;
        /// <summary>
        /// dtRoleAssignment holds the designer columns _name, _net and _id, with _id as the primary
        /// key, and the role columns are added to it at runtime.
        /// </summary>
        private DataSet dsRoleAssignment;
        private DataTable dtRoleAssignment;
        /// <summary>
        /// dvInNet is filtered by SetSubject and dvAll shows the table unfiltered, so an edit made
        /// in either view changes the same rows.
        /// </summary>
        private DataView dvInNet;
        private DataColumn dcTransition;
        private DataColumn net;
        private DataColumn transId;
        private DataView dvAll;

		public RoleAssignerForm()
		{
			InitializeComponent();
		}

        /// <summary>
        /// Assigned only through SetSubject and read through the subject property.
        /// </summary>
        private PNML.IPNMLNet _subject = null;

        public void SetSubject(PNML.IPNMLNet net)
        {
            _subject = net;
            // dvInNet keeps only rows whose _net equals this net's id.
            dvInNet.RowFilter= "_net = '"+net.Id+"'";
        }

        PNML.IPNMLNet subject
        {
            get
            {
                // Without a subject, each access yields a new PNMLDocument.
                if (_subject == null) return new PNMLDocument();
                else return _subject;
            }
        }

        /// <summary>
        /// Rebuilds the table from scratch: rows and role columns are cleared, then role columns
        /// are added before rows so that each row can fill its role cells. Widths are computed
        /// last.
        /// </summary>
        private void updateTable()
        {
            dgAssignRoles.SuspendLayout();
            // Load mode suspends change notifications and index upkeep until EndLoadData.
            dtRoleAssignment.BeginLoadData();
            dtRoleAssignment.Clear();
            while (dtRoleAssignment.Columns.Count > 3) dtRoleAssignment.Columns.RemoveAt(dtRoleAssignment.Columns.Count - 1);
            // Columns.Count - 3 counts the role columns: the first three (_name, _net, _id) come
            // from the designer and survive the rebuild, and every role column after them is
            // dropped and re-added.
            foreach (PNMLRole role in (PNML.Collections.IPNMLEnumerable<PNMLRole>)subject.Document.Roles)
                addColumnFor(role);
            // Rows cover every transition in the document; only dvInNet narrows them to one net.
            foreach (PNMLTransition trans in ((PNMLNet)subject.Document).AllTransitions())
                addRowForTransition(trans);
            dtRoleAssignment.EndLoadData();
            // Measured after EndLoadData because the width depends on the loaded names, and
            // resizeRoleColumns reads this width next.
            dgTransitionNameColumnStyle.Width = properColumnSize(dtRoleAssignment.Columns["_name"]);
            resizeRoleColumns();
            dgAssignRoles.ResumeLayout();
        }

        private void addColumnFor(PNMLRole role)
        {
            DataGridBoolColumn ts;
            // A column style outlives the rebuild, so a role whose id already has one keeps it,
            // while its data column is always re-created.
            if (!dgTaskAssignmentTableStyle.GridColumnStyles.Contains(role.Id))
            {
                ts = new DataGridBoolColumn();
                dgTaskAssignmentTableStyle.GridColumnStyles.Add(ts);
                ts.MappingName = role.Id;
                ts.HeaderText = role.Name;
                // New role columns copy the designer's template bool column so all checkboxes
                // behave alike.
                ts.AllowNull = dgRoleColumnStyle.AllowNull;
                ts.FalseValue = dgRoleColumnStyle.FalseValue;
                ts.TrueValue = dgRoleColumnStyle.TrueValue;
                ts.NullValue = dgRoleColumnStyle.NullValue;
                ts.ReadOnly = dgRoleColumnStyle.ReadOnly;
            }

            // Naming the data column by role id ties it to the column style whose MappingName is
            // that id.
            DataColumn dc = new DataColumn(role.Id, typeof(bool));
            dtRoleAssignment.Columns.Add(dc);
            // Role cells never hold DBNull, which keeps the (bool) casts on OK and on click valid.
            dc.AllowDBNull = false; dc.DefaultValue = true;
            dc.Caption = role.Name;
        }

                
        private void addRowForTransition(PNMLTransition trans)
        {
            DataRow dr = dtRoleAssignment.NewRow();
            // The row joins the table before its fields are set, so a transition id already in _id
            // makes the assignment below throw.
            dtRoleAssignment.Rows.Add(dr);
            dr["_name"] = trans.ToString();
            dr["_id"] = trans.Id;
            dr["_net"] = trans.Container.Id;
            // Role cells for trans.Document's roles are set from PossibleRoles, which overrides
            // the column default of true.
            foreach (PNMLRole role in (PNML.Collections.IPNMLEnumerable<PNMLRole>)trans.Document.Roles)
                dr[role.Id] = trans.PossibleRoles.Contains(role);
        }

        private void resizeRoleColumns()
        {
            // With no role columns there is nothing to share out.
            if (dtRoleAssignment.Columns.Count <= 3)
                return;
            int totalRolesColWidth = 10 + dgAssignRoles.Width - dgTaskAssignmentTableStyle.RowHeaderWidth - dgTransitionNameColumnStyle.Width;
            // Role columns share the width left after the name column. With 214 pixels left and 4
            // roles, floor(214 / 4) + 1 = 54 each, never below 2. The guard above rules out
            // dividing by zero roles.
            int newRolesColWidth = Math.Max((  2),1+Convert.ToInt32(Math.Floor( totalRolesColWidth / ((dtRoleAssignment.Columns.Count- 3)* 1f))));
            DataGridColumnStyle gcs;
            foreach (DataColumn dc in dtRoleAssignment.Columns)
            {
                // _net and _id have no column style, so this lookup returns null for them.
                gcs = dgTaskAssignmentTableStyle.GridColumnStyles[dc.ColumnName];
                // Only bool columns are resized; the task column keeps its measured width.
                if ((gcs != null) && (gcs is DataGridBoolColumn))
                    gcs.Width = newRolesColWidth;
                }

        }

        /// <summary>
        /// Returns the pixel width of the widest text in the column, measured in the grid's font.
        /// The column name itself is measured first, so the width is never less than the width of
        /// "_name".
        /// </summary>
        private int properColumnSize(DataColumn dc)
        {
            string colName = dc.ColumnName;
            Graphics g = Graphics.FromHwnd(dgAssignRoles.Handle);
            SizeF maxSizeF = g.MeasureString(colName, dgAssignRoles.Font);
            double maxWith = maxSizeF.Width;

            if (dc.DataType == typeof(string))
            {
                string val;
                foreach (DataRow dr in dc.Table.Rows)
                {
                    val = dr[colName].ToString();
                    if (!Convert.IsDBNull(val))
                    {
                        maxSizeF= g.MeasureString(val, dgAssignRoles.Font);
                        if (maxSizeF.Width > maxWith) maxWith = maxSizeF.Width;
                    }
                }
            }
            // Releases the Graphics object created from the grid handle.
            g.Dispose();
            // Adds 3 pixels of padding: a widest text of 57.2 gives 58 + 3 = 61.
            return Convert.ToInt32(Math.Ceiling(maxWith))+3;
        }

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if(components != null)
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
		private void InitializeComponent()
		{
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(RoleAssignerForm));
            this.dgAssignRoles = new System.Windows.Forms.DataGrid();
            this.dvAll = new System.Data.DataView();
            this.dtRoleAssignment = new System.Data.DataTable();
            this.dcTransition = new System.Data.DataColumn();
            this.net = new System.Data.DataColumn();
            this.transId = new System.Data.DataColumn();
            this.dgTaskAssignmentTableStyle = new System.Windows.Forms.DataGridTableStyle();
            this.dgTransitionNameColumnStyle = new System.Windows.Forms.DataGridTextBoxColumn();
            this.dgRoleColumnStyle = new System.Windows.Forms.DataGridBoolColumn();
            this.btnOK = new System.Windows.Forms.Button();
            this.btnCancel = new System.Windows.Forms.Button();
            this.rbAllTasks = new System.Windows.Forms.RadioButton();
            this.rbTasksInCurrentNet = new System.Windows.Forms.RadioButton();
            this.gbTransitionsShown = new System.Windows.Forms.GroupBox();
            this.dsRoleAssignment = new System.Data.DataSet();
            this.dvInNet = new System.Data.DataView();
            ((System.ComponentModel.ISupportInitialize)(this.dgAssignRoles)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.dvAll)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.dtRoleAssignment)).BeginInit();
            this.gbTransitionsShown.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.dsRoleAssignment)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.dvInNet)).BeginInit();
            this.SuspendLayout();
            // 
            // dgAssignRoles
            // 
            this.dgAssignRoles.AccessibleName = "DataGrid";
            this.dgAssignRoles.AccessibleRole = System.Windows.Forms.AccessibleRole.Table;
            this.dgAssignRoles.AllowSorting = false;
            this.dgAssignRoles.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom)
                        | System.Windows.Forms.AnchorStyles.Left)
                        | System.Windows.Forms.AnchorStyles.Right)));
            this.dgAssignRoles.BackgroundColor = System.Drawing.SystemColors.Control;
            this.dgAssignRoles.BorderStyle = System.Windows.Forms.BorderStyle.None;
            this.dgAssignRoles.CaptionFont = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.dgAssignRoles.CaptionVisible = false;
            this.dgAssignRoles.DataMember = "";
            this.dgAssignRoles.DataSource = this.dvAll;
            this.dgAssignRoles.FlatMode = true;
            this.dgAssignRoles.HeaderForeColor = System.Drawing.SystemColors.ControlText;
            this.dgAssignRoles.Location = new System.Drawing.Point(12, 64);
            this.dgAssignRoles.Name = "dgAssignRoles";
            this.dgAssignRoles.PreferredColumnWidth = 30;
            this.dgAssignRoles.RowHeadersVisible = false;
            this.dgAssignRoles.Size = new System.Drawing.Size(304, 124);
            this.dgAssignRoles.TabIndex = 0;
            this.dgAssignRoles.TableStyles.AddRange(new System.Windows.Forms.DataGridTableStyle[] {
            this.dgTaskAssignmentTableStyle});
            this.dgAssignRoles.CurrentCellChanged += new System.EventHandler(this.dgAssignRoles_CurrentCellChanged);
            this.dgAssignRoles.SizeChanged += new System.EventHandler(this.dgAssignRoles_SizeChanged);
            this.dgAssignRoles.MouseUp += new System.Windows.Forms.MouseEventHandler(this.dgAssignRoles_MouseUp);
            // 
            // dvAll
            // 
            this.dvAll.AllowDelete = false;
            this.dvAll.AllowNew = false;
            this.dvAll.Table = this.dtRoleAssignment;
            // 
            // dtRoleAssignment
            // 
            this.dtRoleAssignment.Columns.AddRange(new System.Data.DataColumn[] {
            this.dcTransition,
            this.net,
            this.transId});
            this.dtRoleAssignment.Constraints.AddRange(new System.Data.Constraint[] {
            new System.Data.UniqueConstraint("Constraint1", new string[] {
                        "_id"}, true)});
            this.dtRoleAssignment.PrimaryKey = new System.Data.DataColumn[] {
        this.transId};
            this.dtRoleAssignment.TableName = "roleXtask";
            // 
            // dcTransition
            // 
            this.dcTransition.AllowDBNull = false;
            this.dcTransition.Caption = "transition";
            this.dcTransition.ColumnName = "_name";
            this.dcTransition.DefaultValue = "";
            // 
            // net
            // 
            this.net.AllowDBNull = false;
            this.net.Caption = "_net";
            this.net.ColumnMapping = System.Data.MappingType.Hidden;
            this.net.ColumnName = "_net";
            this.net.DefaultValue = "";
            // 
            // transId
            // 
            this.transId.AllowDBNull = false;
            this.transId.ColumnMapping = System.Data.MappingType.Hidden;
            this.transId.ColumnName = "_id";
            this.transId.DefaultValue = "";
            // 
            // dgTaskAssignmentTableStyle
            // 
            this.dgTaskAssignmentTableStyle.DataGrid = this.dgAssignRoles;
            this.dgTaskAssignmentTableStyle.GridColumnStyles.AddRange(new System.Windows.Forms.DataGridColumnStyle[] {
            this.dgTransitionNameColumnStyle,
            this.dgRoleColumnStyle});
            this.dgTaskAssignmentTableStyle.HeaderForeColor = System.Drawing.SystemColors.ControlText;
            this.dgTaskAssignmentTableStyle.MappingName = "roleXtask";
            this.dgTaskAssignmentTableStyle.RowHeadersVisible = false;
            // 
            // dgTransitionNameColumnStyle
            // 
            this.dgTransitionNameColumnStyle.Alignment = System.Windows.Forms.HorizontalAlignment.Right;
            this.dgTransitionNameColumnStyle.Format = "";
            this.dgTransitionNameColumnStyle.FormatInfo = null;
            this.dgTransitionNameColumnStyle.HeaderText = "task";
            this.dgTransitionNameColumnStyle.MappingName = "_name";
            this.dgTransitionNameColumnStyle.NullText = "(-)";
            this.dgTransitionNameColumnStyle.ReadOnly = true;
            this.dgTransitionNameColumnStyle.Width = 20;
            // 
            // dgRoleColumnStyle
            // 
            this.dgRoleColumnStyle.Alignment = System.Windows.Forms.HorizontalAlignment.Center;
            this.dgRoleColumnStyle.AllowNull = false;
            this.dgRoleColumnStyle.HeaderText = "role";
            this.dgRoleColumnStyle.MappingName = "role";
            this.dgRoleColumnStyle.NullText = "(-)";
            this.dgRoleColumnStyle.NullValue = null;
            this.dgRoleColumnStyle.Width = 20;
            // 
            // btnOK
            // 
            this.btnOK.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.btnOK.DialogResult = System.Windows.Forms.DialogResult.OK;
            this.btnOK.Font = new System.Drawing.Font("Microsoft Sans Serif", 10F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.btnOK.ForeColor = System.Drawing.SystemColors.ControlText;
            this.btnOK.Location = new System.Drawing.Point(148, 198);
            this.btnOK.Name = "btnOK";
            this.btnOK.Size = new System.Drawing.Size(75, 23);
            this.btnOK.TabIndex = 1;
            this.btnOK.Text = "OK";
            this.btnOK.Click += new System.EventHandler(this.btnOK_Click);
            // 
            // btnCancel
            // 
            this.btnCancel.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.btnCancel.Font = new System.Drawing.Font("Microsoft Sans Serif", 10F);
            this.btnCancel.ForeColor = System.Drawing.SystemColors.ControlText;
            this.btnCancel.Location = new System.Drawing.Point(236, 198);
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.Size = new System.Drawing.Size(75, 23);
            this.btnCancel.TabIndex = 5;
            this.btnCancel.Text = "Cancel";
            // 
            // rbAllTasks
            // 
            this.rbAllTasks.Checked = true;
            this.rbAllTasks.Font = new System.Drawing.Font("Microsoft Sans Serif", 8F);
            this.rbAllTasks.ForeColor = System.Drawing.SystemColors.ControlText;
            this.rbAllTasks.Location = new System.Drawing.Point(24, 16);
            this.rbAllTasks.Name = "rbAllTasks";
            this.rbAllTasks.Size = new System.Drawing.Size(112, 24);
            this.rbAllTasks.TabIndex = 32;
            this.rbAllTasks.TabStop = true;
            this.rbAllTasks.Text = "in whole model";
            // 
            // rbTasksInCurrentNet
            // 
            this.rbTasksInCurrentNet.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.rbTasksInCurrentNet.Font = new System.Drawing.Font("Microsoft Sans Serif", 8F);
            this.rbTasksInCurrentNet.ForeColor = System.Drawing.SystemColors.ControlText;
            this.rbTasksInCurrentNet.Location = new System.Drawing.Point(184, 16);
            this.rbTasksInCurrentNet.Name = "rbTasksInCurrentNet";
            this.rbTasksInCurrentNet.Size = new System.Drawing.Size(112, 24);
            this.rbTasksInCurrentNet.TabIndex = 33;
            this.rbTasksInCurrentNet.Text = "in present view";
            this.rbTasksInCurrentNet.CheckedChanged += new System.EventHandler(this.rbTasksInCurrentNet_CheckedChanged);
            // 
            // gbTransitionsShown
            // 
            this.gbTransitionsShown.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left)
                        | System.Windows.Forms.AnchorStyles.Right)));
            this.gbTransitionsShown.Controls.Add(this.rbTasksInCurrentNet);
            this.gbTransitionsShown.Controls.Add(this.rbAllTasks);
            this.gbTransitionsShown.Location = new System.Drawing.Point(8, 8);
            this.gbTransitionsShown.Name = "gbTransitionsShown";
            this.gbTransitionsShown.Size = new System.Drawing.Size(304, 48);
            this.gbTransitionsShown.TabIndex = 34;
            this.gbTransitionsShown.TabStop = false;
            this.gbTransitionsShown.Text = "tasks shown:";
            // 
            // dsRoleAssignment
            // 
            this.dsRoleAssignment.DataSetName = "role assignments";
            this.dsRoleAssignment.Locale = new System.Globalization.CultureInfo("en-US");
            this.dsRoleAssignment.Tables.AddRange(new System.Data.DataTable[] {
            this.dtRoleAssignment});
            // 
            // dvInNet
            // 
            this.dvInNet.AllowDelete = false;
            this.dvInNet.AllowNew = false;
            this.dvInNet.Table = this.dtRoleAssignment;
            // 
            // RoleAssignerForm
            // 
            this.AcceptButton = this.btnOK;
            this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
            this.CancelButton = this.btnCancel;
            this.ClientSize = new System.Drawing.Size(320, 229);
            this.ControlBox = false;
            this.Controls.Add(this.gbTransitionsShown);
            this.Controls.Add(this.btnCancel);
            this.Controls.Add(this.btnOK);
            this.Controls.Add(this.dgAssignRoles);
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "RoleAssignerForm";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "Assign roles to tasks";
            this.Load += new System.EventHandler(this.Me_Load);
            ((System.ComponentModel.ISupportInitialize)(this.dgAssignRoles)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.dvAll)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.dtRoleAssignment)).EndInit();
            this.gbTransitionsShown.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.dsRoleAssignment)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.dvInNet)).EndInit();
            this.ResumeLayout(false);

        }
        #endregion

        private void Me_Load(object sender, System.EventArgs e)
        {
            // Turns the filter buttons back on after dgAssignRoles_CurrentCellChanged turned them
            // off.
            rbTasksInCurrentNet.Enabled = true;
            rbAllTasks.Enabled = true;
            updateTable();
            // Binding again makes the grid take up the role columns and rows just built (Mono's grid
            // keeps the shape it had when bound and fails when it first edits a cell).
            object shown = dgAssignRoles.DataSource;
            dgAssignRoles.DataSource = null;
            dgAssignRoles.DataSource = shown;
        }

        /// <summary>
        /// The button's DialogResult closes the form after this handler runs.
        /// </summary>
        private void btnOK_Click(object sender, System.EventArgs e)
        {
            DataRow dr;
            PNMLTransition trans;
            bool assign;
            bool hasRole;
            // Loops over the table rather than the grid's view, so rows hidden by the net filter
            // are written back too.
            foreach (DataRow dr0 in dtRoleAssignment.Rows)
            {
                dr = (DataRow) dr0;
                try
                {
                    // Rows whose id no longer resolves to a transition are skipped.
                    trans = (PNMLTransition)subject.Document.NetElementByID((string)dr["_id"]);
                } catch (Exception)
                {
                    trans = null;
                }
                if (trans != null)
                    foreach (PNMLRole role in (PNML.Collections.IPNMLEnumerable<PNMLRole>)subject.Document.Roles)
                        try
                        {
                            // A role created after the table was built has no column, so this
                            // indexer throws and the empty catch skips that role; other roles on
                            // the row are still processed.
                            assign = (bool)dr[role.Id];
                            hasRole = trans.PossibleRoles.Contains(role);
                            // Roles change only where the checkbox and the current state differ.
                            if ((assign) && (!hasRole))
                                trans.AddRole(role);
                            else
                                if (!assign)
                                    if (hasRole)
                                        trans.RemoveRole(role);
                        } catch
                        {
                        }
            }
        }

        /// <summary>
        /// Only the grid's binding changes; both views share one table, so checkbox edits survive a
        /// switch.
        /// </summary>
        private void rbTasksInCurrentNet_CheckedChanged(object sender, System.EventArgs e)
        {
            if (rbTasksInCurrentNet.Checked)
                dgAssignRoles.DataSource = dvInNet;
            else
                dgAssignRoles.DataSource = dvAll;
        }

        private void dgAssignRoles_CurrentCellChanged(object sender, System.EventArgs e)
        {
            // Once a cell has been current, the task filter can't be switched again until the form
            // loads anew.
            rbTasksInCurrentNet.Enabled = false;
            rbAllTasks.Enabled = false;
            
        }


        /// <summary>
        /// The grid is anchored on all four sides, so resizing the form resizes it, and the role
        /// columns are spread over the new width. Any exception is ignored.
        /// </summary>
        private void dgAssignRoles_SizeChanged(object sender, System.EventArgs e)
        {
            // SizeChanged fires during InitializeComponent, before the form exists.
            if (!this.Created)
                return;
            dgAssignRoles.SuspendLayout();
            try
            {
                resizeRoleColumns();
            } catch(Exception)
            {
            } finally
            {
                dgAssignRoles.ResumeLayout();
            }
        }

        private void dgAssignRoles_MouseUp(object sender, MouseEventArgs e)
        {
            // HitTest maps the click point to a grid row and column. Clicks on headers or empty
            // space return other types and do nothing.
            DataGrid.HitTestInfo htInfo = dgAssignRoles.HitTest(e.X, e.Y);
            if (htInfo.Type == DataGrid.HitTestType.Cell)
                try
                {
                    // The cast fails on the task-name column, so only role cells toggle.
                    dgAssignRoles[htInfo.Row, htInfo.Column] = (!(bool)dgAssignRoles[htInfo.Row, htInfo.Column]);
                } catch (InvalidCastException)
                {
                    return;
                }
        }
    }
}
