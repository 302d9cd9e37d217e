/*
 * Edits the tokens of a Petri net token bag through either a number box or a grid. LoadTable picks
 * the mode from the bag: an uncased bag is edited as a bare count in the number box, while any
 * other bag is copied into a private TokenTable shown in the grid, with the number box disabled.
 * CommitTo should follow LoadTable and writes the edits back, either by adding or removing tokens
 * to match the count or by rebuilding the bag from the table rows. Number box events push its
 * value into the table, and grid cell changes pull the table's row count back into the box.
 */
using System;
using System.ComponentModel;
using System.Windows.Forms;
using System.Drawing;
using System.Data;
using PNML;

namespace Velvonix.UserControls
{
	public class TokenEditor : System.Windows.Forms.UserControl
	{
		private System.ComponentModel.IContainer components;
		private System.Windows.Forms.NumericUpDown nudInitialMarking;
		private BaseControls.AutoResizingDataGrid dgTokenInfo;
		private System.Windows.Forms.GroupBox gbTokens;

		public TokenEditor()
		{
			// This call is required by the Windows.Forms Designer.
			InitializeComponent();
		}

		/// Clean up any resources being used.
		protected override void Dispose( bool disposing ) {
			if( disposing ) {
				if(components != null) {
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
		private void InitializeComponent() {
            this.components = new System.ComponentModel.Container();
            this.nudInitialMarking = new System.Windows.Forms.NumericUpDown();
            this.dgTokenInfo = new BaseControls.AutoResizingDataGrid(this.components);
            this.gbTokens = new System.Windows.Forms.GroupBox();
            ((System.ComponentModel.ISupportInitialize)(this.nudInitialMarking)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.dgTokenInfo)).BeginInit();
            this.gbTokens.SuspendLayout();
            this.SuspendLayout();
            // 
            // nudInitialMarking
            // 
            this.nudInitialMarking.Location = new System.Drawing.Point(16, 24);
            this.nudInitialMarking.Maximum = new decimal(new int[] {
            999999,
            0,
            0,
            0});
            this.nudInitialMarking.Name = "nudInitialMarking";
            this.nudInitialMarking.Size = new System.Drawing.Size(48, 20);
            this.nudInitialMarking.TabIndex = 21;
            this.nudInitialMarking.Value = new decimal(new int[] {
            1,
            0,
            0,
            0});
            this.nudInitialMarking.ValueChanged += new System.EventHandler(this.nudInitialMarking_ValueChanged);
            this.nudInitialMarking.MouseLeave += new System.EventHandler(this.nudInitialMarking_MouseLeave);
            this.nudInitialMarking.LostFocus += new System.EventHandler(this.nudInitialMarking_LostFocus);
            // 
            // dgTokenInfo
            // 
            this.dgTokenInfo.AllowNavigation = false;
            this.dgTokenInfo.AllowSorting = false;
            this.dgTokenInfo.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.dgTokenInfo.BackgroundColor = System.Drawing.SystemColors.Control;
            this.dgTokenInfo.BorderStyle = System.Windows.Forms.BorderStyle.None;
            this.dgTokenInfo.CaptionBackColor = System.Drawing.SystemColors.Control;
            this.dgTokenInfo.CaptionVisible = false;
            this.dgTokenInfo.DataMember = "";
            this.dgTokenInfo.HeaderForeColor = System.Drawing.SystemColors.WindowText;
            this.dgTokenInfo.ImeMode = System.Windows.Forms.ImeMode.NoControl;
            this.dgTokenInfo.Location = new System.Drawing.Point(80, 16);
            this.dgTokenInfo.Name = "dgTokenInfo";
            this.dgTokenInfo.Size = new System.Drawing.Size(264, 192);
            this.dgTokenInfo.TabIndex = 25;
            this.dgTokenInfo.CurrentCellChanged += new System.EventHandler(this.dgTokenInfo_CurrentCellChanged);
            // 
            // gbTokens
            // 
            this.gbTokens.Controls.Add(this.dgTokenInfo);
            this.gbTokens.Controls.Add(this.nudInitialMarking);
            this.gbTokens.Dock = System.Windows.Forms.DockStyle.Fill;
            this.gbTokens.Location = new System.Drawing.Point(0, 0);
            this.gbTokens.Name = "gbTokens";
            this.gbTokens.Size = new System.Drawing.Size(352, 216);
            this.gbTokens.TabIndex = 26;
            this.gbTokens.TabStop = false;
            this.gbTokens.Text = "tokens";
            // 
            // TokenEditor
            // 
            this.Controls.Add(this.gbTokens);
            this.Name = "TokenEditor";
            this.Size = new System.Drawing.Size(352, 216);
            ((System.ComponentModel.ISupportInitialize)(this.nudInitialMarking)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.dgTokenInfo)).EndInit();
            this.gbTokens.ResumeLayout(false);
            this.ResumeLayout(false);

        }
		#endregion
		/// <summary>
		/// Converts the decimal Value to int; the box's maximum of 999999 keeps the result in int
		/// range.
		/// </summary>
		private int nudCount {
			get { return System.Convert.ToInt32(nudInitialMarking.Value); }
			set { nudInitialMarking.Value = value; }
		}

		/// <summary>
		/// Example: an uncased bag of 2 tokens with the box at 5 gets three new tokens (i runs 3 to
		/// 5), and a bag of 5 with the box at 2 loses three (i runs 4 down to 2).
		/// </summary>
		public void CommitTo(IPNMLTokenBag tb) {
			if (tb is PNMLUncasedTokenBag && _tokenTable==null) {
				if (tb.Count<nudCount) {
					for (int i=tb.Count+1; i<=nudCount; i++) tb.Add ( new PNMLTokenContent());
				} else {
					if (tb.Count>nudCount) {
						for (int i=tb.Count-1; i>=nudCount; i--) tb.RemoveOne();
					}	
				}
			} else {
				if (_tokenTable!=null) _tokenTable.CommitTo(tb);
			}
		}

		/// <summary>
		/// Null while an uncased bag is loaded; otherwise it holds the rows shown in the grid, and
		/// it selects the branch CommitTo takes.
		/// </summary>
		private TokenTable _tokenTable = null;

		public void LoadTable(IPNMLTokenBag tb) {
			nudCount = tb.Count;
			if (tb is PNMLUncasedTokenBag) {
				_tokenTable = null;
				dgTokenInfo.Visible = false;
				nudInitialMarking.Enabled = true;
			} else {
				_tokenTable = new TokenTable();
				dgTokenInfo.Visible = true;
				dgTokenInfo.PreferredColumnWidth = 200;
				_tokenTable.Load(tb);
				dgTokenInfo.ResizeColumns();
				nudInitialMarking.Enabled = false;
				dgTokenInfo.DataSource = _tokenTable.DataTable;
			}
		}

		/// <summary>
		/// If setting the table count throws InvalidCastException, the box is reset to the table's
		/// row count so the two stay equal.
		/// </summary>
		private void setTableCountFromNud() {
			if (_tokenTable==null) return;
			try {
				_tokenTable.Count = nudCount;
			} catch (InvalidCastException) {
				nudCount = _tokenTable.Count;
			}
		}

		/// <summary>
		/// Pulls the table's row count into the box, since the count setter may refuse to add rows.
		/// </summary>
		private void dgTokenInfo_CurrentCellChanged(object sender, EventArgs e) {
			nudCount = _tokenTable.Count;
		}

		private void nudInitialMarking_ValueChanged(object sender, EventArgs e)	{
			setTableCountFromNud();
		}

		private void nudInitialMarking_LostFocus(object sender, EventArgs e) {
			setTableCountFromNud();
		}
		private void nudInitialMarking_MouseLeave(object sender, EventArgs e) {
			setTableCountFromNud();
		}

		/// <summary>
		/// Holds one row per token: the hidden "token" column keeps the token object, and the
		/// read-only "case id" column shows its case number.
		/// </summary>
		private class  TokenTable {
			public DataTable DataTable { get { return _dataTable; } }
			private readonly DataTable _dataTable = new DataTable();
			public TokenTable() {
				_dataTable.Columns.Add(new DataColumn("token",typeof(PNMLTokenContent)));
				_dataTable.Columns.Add(new DataColumn("case id",typeof(string)));
				_dataTable.Columns["token"].ColumnMapping = MappingType.Hidden;
				_dataTable.Columns["case id"].DefaultValue = "";
				_dataTable.Columns["case id"].ReadOnly = true;
			}
			private bool _canAddTokens = true;
			public void Load(IPNMLTokenBag tb) {
				_dataTable.Rows.Clear();
				// The case id column is read-only, so it is unlocked while rows are filled and
				// locked again after the loop.
				_dataTable.Columns["case id"].ReadOnly = false;
				if (tb is PNMLUncasedTokenBag) {
					_dataTable.Columns["case id"].ColumnMapping = MappingType.Hidden;
					_canAddTokens = true;
					_dataTable.DefaultView.AllowNew = true;
					_dataTable.DefaultView.AllowDelete = true;
					_dataTable.DefaultView.AllowEdit = true;
				} else {
					_dataTable.Columns["case id"].ColumnMapping = MappingType.Element;
					_canAddTokens = false;
					_dataTable.DefaultView.AllowNew = false;
					_dataTable.DefaultView.AllowDelete = false;
					_dataTable.DefaultView.AllowEdit = false;
				}
				foreach(PNMLTokenContent token in (IPNMLTokenEnumerable)tb) {
					DataRow dr = _dataTable.NewRow();
					_dataTable.Rows.Add(dr);
					dr["token"] = token;
					if (token.tokenCase != null) dr["case id"]=token.tokenCase.SeqNr.ToString();
				}
				_dataTable.Columns["case id"].ReadOnly = true;
			}
			public int Count {
				get { 
					return _dataTable.Rows.Count;
				}
				set {
					// Rows are removed from the end, so 5 rows set to 3 drops indexes 4 and then
					// 3. Blank rows are added only when adding is allowed, so a cased table can
					// shrink but not grow.
					while (value<_dataTable.Rows.Count) {
						int nr = _dataTable.Rows.Count-1;
						_dataTable.Rows.RemoveAt(nr);
					}
					if (_canAddTokens) {
						while (value>_dataTable.Rows.Count) _dataTable.Rows.Add(_dataTable.NewRow());
					}
				}
			}
			public void CommitTo(IPNMLTokenBag tb) {
				// The bag is cleared and rebuilt in row order; rows with no token object, such as
				// blank added rows, become new empty tokens.
				tb.Clear();
				foreach(DataRow dr in _dataTable.Rows) {
					PNMLTokenContent tc = null;
					if (dr["token"]!=System.DBNull.Value) 
						try	{
							tc = (PNMLTokenContent)dr["token"];
						} catch (InvalidCastException) {}
					if (tc==null) tc = new PNMLTokenContent(null,null);
					tb.Add(tc);
				}
			}
		}
	}
}
