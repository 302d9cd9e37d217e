/*
 * Shows the output weights of an XOR transition's postset in a grid and lets the user edit them,
 * with each output's share of the total shown in percent. LoadTransition fills a DataTable with
 * one row per postset element, and hides the control for a null or non-XOR transition. Edits to
 * the weight column are checked in the ColumnChanging handler, which also keeps a running total up
 * to date. The ColumnChanged handler then recomputes every percentage. The transition is not
 * changed until Commit writes the weights and any edited names back.
 */
using System.Windows.Forms;
using System.Data;
using System;
using PNML;
using PNMLIO;

namespace Velvonix.UserControls
{
    public class OutputWeights : System.Windows.Forms.UserControl
    {
        private System.ComponentModel.Container components;
        private System.Windows.Forms.DataGrid dgXORWeights;
        private System.Windows.Forms.DataGridTextBoxColumn nameColumnStyle;
        private System.Windows.Forms.DataGridTextBoxColumn weightColumnStyle;
        private System.Windows.Forms.DataGridTableStyle outputWeightsTableStyle;
        private System.Windows.Forms.DataGridTableStyle myTableStyle;
        private System.Windows.Forms.DataGridTextBoxColumn myNameColumnStyle;
        private System.Windows.Forms.DataGridTextBoxColumn myWeightColumnStyle;
        private System.Windows.Forms.DataGridTextBoxColumn myPercentageColumnStyle;
		         
        private PNMLTransition _subject;
        private readonly DataTable _dt = new DataTable();

        /// <summary>
        /// Divisor for the percentage column: LoadTransition sets it from the transition, and each
        /// accepted weight edit adjusts it.
        /// </summary>
        private double _totalOutputWeight;

        public OutputWeights()
        {
            InitializeComponent();
            myInitialize();
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        [System.Diagnostics.DebuggerStepThrough]
        private void InitializeComponent()
        {
            this.dgXORWeights = new System.Windows.Forms.DataGrid();
            this.dgXORWeights.SizeChanged += new System.EventHandler(this.dgXORWeights_SizeChanged);
            this.myTableStyle = new System.Windows.Forms.DataGridTableStyle();
            this.myNameColumnStyle = new System.Windows.Forms.DataGridTextBoxColumn();
            this.myWeightColumnStyle = new System.Windows.Forms.DataGridTextBoxColumn();
            this.myPercentageColumnStyle = new System.Windows.Forms.DataGridTextBoxColumn();
            this.outputWeightsTableStyle = new System.Windows.Forms.DataGridTableStyle();
            this.nameColumnStyle = new System.Windows.Forms.DataGridTextBoxColumn();
            this.weightColumnStyle = new System.Windows.Forms.DataGridTextBoxColumn();
            ((System.ComponentModel.ISupportInitialize)(this.dgXORWeights)).BeginInit();
            this.SuspendLayout();
            // 
            // dgXORWeights
            // 
            this.dgXORWeights.AllowNavigation = false;
            this.dgXORWeights.BackgroundColor = System.Drawing.SystemColors.Control;
            this.dgXORWeights.BorderStyle = System.Windows.Forms.BorderStyle.None;
            this.dgXORWeights.CaptionText = "Output weights:";
            this.dgXORWeights.CaptionVisible = false;
            this.dgXORWeights.DataMember = "";
            this.dgXORWeights.Dock = System.Windows.Forms.DockStyle.Fill;
            this.dgXORWeights.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.dgXORWeights.Location = new System.Drawing.Point(0, 0);
            this.dgXORWeights.Name = "dgXORWeights";
            this.dgXORWeights.PreferredColumnWidth = 200;
            this.dgXORWeights.RowHeadersVisible = false;
            this.dgXORWeights.Size = new System.Drawing.Size(152, 160);
            this.dgXORWeights.TabIndex = 48;
            this.dgXORWeights.TableStyles.AddRange(new System.Windows.Forms.DataGridTableStyle[] {
            this.myTableStyle});
            // 
            // myTableStyle
            // 
            this.myTableStyle.DataGrid = this.dgXORWeights;
            this.myTableStyle.GridColumnStyles.AddRange(new System.Windows.Forms.DataGridColumnStyle[] {
            this.myNameColumnStyle,
            this.myWeightColumnStyle,
            this.myPercentageColumnStyle});
            this.myTableStyle.HeaderForeColor = System.Drawing.SystemColors.ControlText;
            this.myTableStyle.MappingName = "";
            this.myTableStyle.RowHeadersVisible = false;
            // 
            // myNameColumnStyle
            // 
            this.myNameColumnStyle.Format = "";
            this.myNameColumnStyle.FormatInfo = null;
            this.myNameColumnStyle.HeaderText = "output";
            this.myNameColumnStyle.MappingName = "name";
            this.myNameColumnStyle.NullText = "";
            this.myNameColumnStyle.Width = 30;
            // 
            // myWeightColumnStyle
            // 
            this.myWeightColumnStyle.Format = "";
            this.myWeightColumnStyle.FormatInfo = null;
            this.myWeightColumnStyle.HeaderText = "weight";
            this.myWeightColumnStyle.MappingName = "weight";
            this.myWeightColumnStyle.Width = 40;
            // 
            // myPercentageColumnStyle
            // 
            this.myPercentageColumnStyle.Format = "#0.##";
            this.myPercentageColumnStyle.FormatInfo = null;
            this.myPercentageColumnStyle.HeaderText = "in %";
            this.myPercentageColumnStyle.MappingName = "percentage";
            this.myPercentageColumnStyle.NullText = "";
            this.myPercentageColumnStyle.ReadOnly = true;
            this.myPercentageColumnStyle.Width = 35;
            // 
            // outputWeightsTableStyle
            // 
            this.outputWeightsTableStyle.DataGrid = this.dgXORWeights;
            this.outputWeightsTableStyle.GridColumnStyles.AddRange(new System.Windows.Forms.DataGridColumnStyle[] {
            this.nameColumnStyle,
            this.weightColumnStyle});
            this.outputWeightsTableStyle.HeaderForeColor = System.Drawing.SystemColors.ControlText;
            this.outputWeightsTableStyle.MappingName = "";
            this.outputWeightsTableStyle.RowHeadersVisible = false;
            // 
            // nameColumnStyle
            // 
            this.nameColumnStyle.Format = "";
            this.nameColumnStyle.FormatInfo = null;
            this.nameColumnStyle.HeaderText = "output";
            this.nameColumnStyle.MappingName = "name";
            this.nameColumnStyle.Width = 50;
            // 
            // weightColumnStyle
            // 
            this.weightColumnStyle.Format = "";
            this.weightColumnStyle.FormatInfo = null;
            this.weightColumnStyle.HeaderText = "weight";
            this.weightColumnStyle.MappingName = "weight";
            this.weightColumnStyle.Width = 50;
            // 
            // OutputWeights
            // 
            this.Controls.Add(this.dgXORWeights);
            this.Name = "OutputWeights";
            this.Size = new System.Drawing.Size(152, 160);
            ((System.ComponentModel.ISupportInitialize)(this.dgXORWeights)).EndInit();
            this.ResumeLayout(false);
        }

        private PNMLTransition subject
        {
            get { return _subject; }
        }

        private DataTable dt
        {
            get { return _dt; }
        }

        /// <summary>
        /// Type for the hidden reference column; if resolving PNMLRefOrPlace throws, the column
        /// falls back to string.
        /// </summary>
        private static Type GetPNMLRefOrPlaceType()
        {
            try
            {
                return typeof(PNMLRefOrPlace);
            }
            catch (Exception)
            {
                return typeof (string);
            }
        }

        private void myInitialize()
        {
            dt.Columns.Add(new DataColumn("reforplace", GetPNMLRefOrPlaceType()));
            dt.Columns.Add(new DataColumn("name", typeof (string)));
            dt.Columns.Add(new DataColumn("weight", typeof (double)));
            dt.Columns.Add(new DataColumn("percentage", typeof (double)));
            dt.Columns["weight"].DefaultValue = 1;
            // Hidden keeps the postset element out of the grid, but each row still carries it so
            // Commit can find its target.
            dt.Columns["reforplace"].ColumnMapping = MappingType.Hidden;
            dt.ColumnChanging += dt_ColumnChanging;
            dt.ColumnChanged += dt_ColumnChanged;
            dt.DefaultView.AllowDelete = false;
            dt.DefaultView.AllowNew = false;
            dgXORWeights.DataSource = dt;
            ResizeRedraw = true;
        }

        public void LoadTransition(PNMLTransition trans)
        {
            _subject = trans;
            if (trans != null && trans.IsXor)
            {
                Visible = true;
                dt.Clear();
                foreach (PNMLRefOrPlace p in subject.Postset)
                {
                    DataRow newRow = dt.NewRow();
                    newRow["reforplace"] = p;
                    newRow["name"] = p.Name;
                    newRow["weight"] = subject.OutputWeight(p);
                    dt.Rows.Add(newRow);
                }
                // Takes the total from the transition instead of summing the loaded rows.
                _totalOutputWeight = subject.TotalOutputWeight;
                updatePercentages();                                                        
            }
            else
                Visible = false;
        }

        public void Commit()
        {
            // Commit does nothing unless an XOR transition was loaded.
            if (_subject != null && _subject.IsXor)
            {
                RegisterWeights();
                RegisterPlaceNames();
            }
        }

        private void RegisterWeights()
        {
            foreach (DataRow r in ((DataTable)dgXORWeights.DataSource).Rows)
            {
                PNMLRefOrPlace p = (PNMLRefOrPlace) r["reforplace"];
                subject.SetOutputWeight(p, Convert.ToDouble(r["weight"]));
            }
        }

        private void RegisterPlaceNames()
        {
            foreach (DataRow r in ((DataTable)dgXORWeights.DataSource).Rows)
            {
                PNMLRefOrPlace p = (PNMLRefOrPlace)r["reforplace"];

                string name;
                // A null name cell is treated as an empty name.
                if (r["name"] == DBNull.Value)
                    name = "";
                else
                    name = r["name"].ToString();

                // Writes the name only when it differs from the displayed name, so rows the user
                // did not touch leave p.Name as it is.
                if (PNMLImaging.Features.NameToDisplay(p) != name)
                    p.Name = name;
            }
        }

        private void updatePercentages()
        {
            foreach (DataRow r in dt.Rows)
                r["percentage"] = 100*Convert.ToDouble(r["weight"])/_totalOutputWeight;
        }
		
		private void dgXORWeights_SizeChanged(object obj, EventArgs e)
		{
			// The name column takes the width left after the weight (40) and percentage (35)
			// columns and 6 more, e.g. a 152-wide grid gives 71.
			myNameColumnStyle.Width = dgXORWeights.Width - myWeightColumnStyle.Width - myPercentageColumnStyle.Width - 6;
		}
		
        private void dt_ColumnChanging(object obj, DataColumnChangeEventArgs e)
        {
            if (e.Column.ColumnName != "weight") return;
            double ip = Convert.ToDouble(e.ProposedValue);
            // A zero or negative weight is replaced by the current value, so the stored weight and
            // the total stay as they were.
            if (ip <= 0)
            {
                e.ProposedValue = e.Row["weight"];
                return;
            }
            // Applies the difference before the new value is stored, e.g. changing 2 to 5 with a
            // total of 4 gives 7.
            _totalOutputWeight += ip - Convert.ToDouble(e.Row["weight"]);            
        }

        private void dt_ColumnChanged(object obj, DataColumnChangeEventArgs e)
        {
            if (e.Column.ColumnName != "weight") return;
            // Every row is recomputed because one edit changes the total that each share depends
            // on.
            updatePercentages();
        }


  }
}
