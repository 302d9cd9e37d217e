using System;
using System.Windows.Forms;
using System.Drawing;
using System.ComponentModel;
using System.Data;
using System.Text;
namespace BaseControls.UserControls
{
	/// <summary>
	/// A read-only data grid with a button that saves its table as a report file.
	/// </summary>
	public class DataGridWithSaving : System.Windows.Forms.UserControl
	{
		#region Designer generated code

		private System.ComponentModel.Container components = null;
		private System.Windows.Forms.Panel pnBottom;
		private System.Windows.Forms.Button btnSave;
		private System.Windows.Forms.DataGridTableStyle DataGridTableStyle1;
		private AutoResizingDataGrid.ClonableDataGridTextBoxColumn ClonableDataGridTextBoxColumn1;
		private AutoResizingDataGrid dg;
		private System.Windows.Forms.SaveFileDialog sfdSave;
		public DataGridWithSaving()
		{
			InitializeComponent();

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

		#region Component Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		[System.Diagnostics.DebuggerStepThrough]
		private void InitializeComponent()
		{
			this.components = new System.ComponentModel.Container();
			this.pnBottom = new System.Windows.Forms.Panel();
			this.btnSave = new System.Windows.Forms.Button();
			this.DataGridTableStyle1 = new System.Windows.Forms.DataGridTableStyle();
			this.dg = new AutoResizingDataGrid(components);
			this.ClonableDataGridTextBoxColumn1 = new AutoResizingDataGrid.ClonableDataGridTextBoxColumn();
			this.sfdSave = new System.Windows.Forms.SaveFileDialog();
			this.pnBottom.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.dg)).BeginInit();
			this.SuspendLayout();
			// 
			// pnBottom
			// 
			this.pnBottom.Controls.Add(this.btnSave);
			this.pnBottom.Dock = System.Windows.Forms.DockStyle.Bottom;
			this.pnBottom.Location = new System.Drawing.Point(0, 328);
			this.pnBottom.Name = "pnBottom";
			this.pnBottom.Size = new System.Drawing.Size(456, 40);
			this.pnBottom.TabIndex = 0;
			// 
			// btnSave
			// 
			this.btnSave.Location = new System.Drawing.Point(8, 8);
			this.btnSave.Name = "btnSave";
			this.btnSave.Size = new System.Drawing.Size(80, 24);
			this.btnSave.TabIndex = 0;
			this.btnSave.Text = "Save report";
			this.btnSave.Click += new System.EventHandler(this.btnSave_Click);
			// 
			// DataGridTableStyle1
			// 
			this.DataGridTableStyle1.DataGrid = this.dg;
			this.DataGridTableStyle1.GridColumnStyles.AddRange(new System.Windows.Forms.DataGridColumnStyle[] {
																												  this.ClonableDataGridTextBoxColumn1});
			this.DataGridTableStyle1.HeaderForeColor = System.Drawing.SystemColors.ControlText;
			this.DataGridTableStyle1.MappingName = "";
			this.DataGridTableStyle1.RowHeadersVisible = false;
			// 
			// dg
			// 
			this.dg.BackgroundColor = System.Drawing.SystemColors.Control;
			this.dg.BorderStyle = System.Windows.Forms.BorderStyle.None;
			this.dg.CaptionBackColor = System.Drawing.SystemColors.Control;
			this.dg.CaptionFont = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
			this.dg.CaptionForeColor = System.Drawing.SystemColors.ControlText;
			this.dg.CaptionText = "aggregated:";
			this.dg.CaptionVisible = false;
			this.dg.CausesValidation = false;
			this.dg.DataMember = "";
			this.dg.Dock = System.Windows.Forms.DockStyle.Fill;
			this.dg.HeaderForeColor = System.Drawing.SystemColors.ControlText;
			this.dg.Location = new System.Drawing.Point(0, 0);
			this.dg.Name = "dg";
			this.dg.ParentRowsVisible = false;
			this.dg.ReadOnly = true;
			this.dg.RowHeadersVisible = false;
			this.dg.Size = new System.Drawing.Size(456, 328);
			this.dg.TabIndex = 10;
			this.dg.TableStyles.AddRange(new System.Windows.Forms.DataGridTableStyle[] {
																							this.DataGridTableStyle1});
			// 
			// ClonableDataGridTextBoxColumn1
			// 
			this.ClonableDataGridTextBoxColumn1.Format = "#######0.##";
			this.ClonableDataGridTextBoxColumn1.FormatInfo = null;
			this.ClonableDataGridTextBoxColumn1.MappingName = "";
			this.ClonableDataGridTextBoxColumn1.Width = 90;
			this.Controls.Add(this.dg);
			this.Controls.Add(this.pnBottom);
			this.Name = "DataGridWithSaving";
			this.Size = new System.Drawing.Size(456, 368);
			this.pnBottom.ResumeLayout(false);
			((System.ComponentModel.ISupportInitialize)(this.dg)).EndInit();
			this.ResumeLayout(false);

		}
		#endregion
		private DataTable _datatable;
		public DataTable DataSource
		{
			get{return _datatable;}
			set
			{
				_datatable = value;
				if(value == null)
				{
					dg.DataSource = null;
					dg.Enabled = false;
				}
				else
				{
					dg.Enabled = true;
					dg.SuspendLayout();
					dg.DataSource = _datatable;
					dg.ResumeLayout();
				}
			}
		}
		private void btnSave_Click(object sender, System.EventArgs e)
		{
			if(DataSource == null)
				return;
			sfdSave.Filter ="Comma Separated Values Format (*.csv)|*.csv|All files (*.*)|*.*";
			sfdSave.Title = "Save report";
			
			DialogResult r = sfdSave.ShowDialog(this.ParentForm);
			if(r != DialogResult.OK)
				return;
			string filename = sfdSave.FileName;
			saveTable(filename);
			MessageBox.Show("Report saved to: "+filename, "Report saved", MessageBoxButtons.OK, MessageBoxIcon.Information);
		}
		private void saveTable(string filename)
		{
			System.IO.FileStream fs  = new System.IO.FileStream(filename, System.IO.FileMode.Create);
			System.IO.StreamWriter sw  = new System.IO.StreamWriter(fs);
			sw.Write(ToCSV());
			sw.Close();
			fs.Close();
		}
		
		/// <summary>
		///	Returns the DataTable as a semicolon separated string, one line per row after a header line.
		/// </summary>
		public string ToCSV()
		{
			StringBuilder sb = new StringBuilder("");
			int iColumn = 1;
			foreach (DataColumn dc in _datatable.Columns)
			{
				sb.Append(dc.ColumnName);
				if (iColumn < _datatable.Columns.Count) 
					sb.Append(";");
				iColumn++;
			}
			sb.Append(Environment.NewLine);
					
			foreach (DataRow dr in _datatable.Rows) 
			{
				object[] items = dr.ItemArray;
				int itemIndex = 1;
				foreach (object item in items)
				{
					sb.Append(item);
					if (itemIndex < items.Length)
						sb.Append(";");
					itemIndex++;
				}
				sb.Append(Environment.NewLine);
			}
			return sb.ToString();
		}
		#endregion
	}
}
