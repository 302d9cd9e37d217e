/*
 * A DataGrid that spreads the bound DataTable's visible columns evenly across its width, with the
 * last column taking whatever width is left. ResizeColumns does the work. It runs when the size or
 * DataSource changes, when the grid becomes visible, when the horizontal scrollbar is hidden, and
 * when a ColumnChanged event on the bound table finds a different visible-column count.
 * setMyTableStyles supplies a table style plus a template text column. Every column style added
 * later is cloned from that template.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Data;
using System.Windows.Forms;


namespace BaseControls {
  public class AutoResizingDataGrid : DataGrid {
    private System.ComponentModel.Container components;
    private DataGridTableStyle myTableStyle;
    private ClonableDataGridTextBoxColumn myTextBoxColumnStyle;
    private DataTable myDataTable;
    private HScrollBar myHScroll;

    public AutoResizingDataGrid(IContainer Container)  : this() {
      Container.Add(this);
    }

    public AutoResizingDataGrid() {
      InitializeComponent();
      myInitialize();
    }


		protected override void Dispose( bool disposing ) {
			if( disposing && components != null ) {
				components.Dispose();
			}
			base.Dispose( disposing );
		}

		[System.Diagnostics.DebuggerStepThrough]
		private void InitializeComponent() {
			this.components = new System.ComponentModel.Container();
      this.SizeChanged+=new System.EventHandler(me_SizeChanged);
      this.DataSourceChanged += new System.EventHandler(this.me_DataSourceChanged);
      this.ControlAdded += new System.Windows.Forms.ControlEventHandler(this.AutoResizingDataGrid_ControlAdded);
      this.VisibleChanged += new System.EventHandler(this.AutoResizingDataGrid_VisibleChanged);
		}


    /// <summary>
    /// Hooks a horizontal scrollbar that already exists at construction. One added later is hooked
    /// in AutoResizingDataGrid_ControlAdded instead.
    /// </summary>
    private void myInitialize() {
      foreach (Control c in this.Controls) {
        if (c is HScrollBar) {
          myHScroll = (HScrollBar)c;
          myHScroll.VisibleChanged+=new System.EventHandler(myHScroll_VisibleChanged);
        }
      }
    }


    /// <summary>
    /// Returns early once our style is TableStyles[0]. Otherwise it adopts the first existing
    /// style, or creates one when there is none.
    /// </summary>
    private void setMyTableStyles() {
      if (this.TableStyles.Count > 0) {
        if (this.myTableStyle == this.TableStyles[0]) {
          return;
        }
        this.myTableStyle = this.TableStyles[0];
      } else {
        this.myTableStyle = new DataGridTableStyle();
      }
      if (this.myTextBoxColumnStyle == null) {
        this.myTextBoxColumnStyle = new ClonableDataGridTextBoxColumn();
      } else {
        bool found = false;
        // Clears MappingName on text-box column styles that come before the template. A new
        // template is made if the template is not found in this style.
        foreach (DataGridColumnStyle cs in this.myTableStyle.GridColumnStyles) {
          if (cs == this.myTextBoxColumnStyle) {
            found = true;
            break;
          }
          if (cs is DataGridTextBoxColumn) {
            cs.MappingName = "";
          }
        }
        if (!found) {
          this.myTextBoxColumnStyle = new ClonableDataGridTextBoxColumn();
        }
      }
      this.TableStyles.AddRange(new DataGridTableStyle[] { this.myTableStyle });
      this.myTableStyle.DataGrid = this;
      this.myTableStyle.GridColumnStyles.AddRange(new DataGridColumnStyle[] { this.myTextBoxColumnStyle });
      this.myTableStyle.HeaderForeColor = SystemColors.ControlText;
      this.myTableStyle.MappingName = "";
      this.myTableStyle.RowHeadersVisible = false;

      this.myTextBoxColumnStyle.Format = "#######0.##";
      this.myTextBoxColumnStyle.FormatInfo = null;
      this.myTextBoxColumnStyle.MappingName = "";
      this.myTextBoxColumnStyle.Width = 90;
    }


    /// <summary>
    /// Auto Resizes column widths based on the DataSource and the grid width.
    /// </summary>
    public void ResizeColumns() {
      setMyTableStyles();
      // Unsubscribes from the previously bound table first, so a table that is no longer bound
      // stops triggering resizes.
      if (myDataTable != null) {
        myDataTable.ColumnChanged -= new DataColumnChangeEventHandler(me_ColumnChanged);
      }
      myDataTable = null;
      DataTable dt;
      // Accepts a DataTable, or a DataView through its Table. Any other DataSource type ends the
      // call without resizing.
      try {
        dt = (DataTable)this.DataSource;
      } catch (InvalidCastException) {
        try {
          dt = ((DataView)this.DataSource).Table;
        } catch (InvalidCastException) {
          return;
        } catch (NullReferenceException) {
          return;
        }
      } catch (NullReferenceException) {
        return;
      }
      if (dt == null) {
        return;
      }
      if (dt.Columns.Count == 0) {
        return;
      }
      int nrVisibleColumns = this.nrVisibleColumns(dt);
      if (nrVisibleColumns == 0) {
        return;
      }
      // The spare width is subtracted from the grid width, along with the visible scrollbar's
      // height and, when shown, the row header width.
      int effectiveSpareWidth = 3; // Empiriczl value to make scollbars disappear
      effectiveSpareWidth += this.effectiveHorizontalScrollbarWidth; 
      if (myTableStyle.RowHeadersVisible) {
        effectiveSpareWidth += this.RowHeaderWidth;
      }
      int dataTableWidth = this.Width - effectiveSpareWidth;
      // Example: Width 400, no scrollbar, row headers hidden gives dataTableWidth 397. With 3
      // visible columns, 397/3-2 = 130. The first two columns get 130 each, dataColumnsWidth
      // reaches 264, and the last gets 133.
      int columnWidth = dataTableWidth / nrVisibleColumns - 2;
      myTableStyle.MappingName = dt.TableName;
      int dataColumnsWidth = 0;
      foreach (DataColumn dc in dt.Columns) {
        // Lookup is by column name, so existing styles are kept and later calls only reset their
        // widths.
        if (!myTableStyle.GridColumnStyles.Contains(dc.ColumnName)) {
          ClonableDataGridTextBoxColumn newColumn = this.myTextBoxColumnStyle.Clone();
          newColumn.MappingName = dc.ColumnName;
          newColumn.HeaderText = dc.ColumnName;
          myTableStyle.GridColumnStyles.Add(newColumn);
        }
        // Hidden columns are kept as styles but get width 0. They add nothing to dataColumnsWidth.
        if (dc.ColumnMapping == MappingType.Hidden) {
          myTableStyle.GridColumnStyles[dc.ColumnName].Width = 0;
        } else {
          if ((dc == dc.Table.Columns[dc.Table.Columns.Count-1])) {
            // The last column exactly fills the required space, so that no extra scrollbars occur. 
            myTableStyle.GridColumnStyles[dc.ColumnName].Width = dataTableWidth - dataColumnsWidth;
          } else {
            myTableStyle.GridColumnStyles[dc.ColumnName].Width = columnWidth;
            dataColumnsWidth += columnWidth + 2;
          }
        }
      }
      this.myDataTable = dt;
      // The handler on the previous table was removed above, so only the current table holds one
      // ColumnChanged handler.
      this.myDataTable.ColumnChanged += new DataColumnChangeEventHandler(me_ColumnChanged);
    }


    /// <summary>
    /// Gives the scrollbar's height only when it exists and is visible, and 0 otherwise.
    /// </summary>
    private int effectiveHorizontalScrollbarWidth {
      get {
        if (this.myHScroll==null) {
          return 0;
        }
        if (!this.myHScroll.Visible) {
          return 0;
        }
        return this.myHScroll.Height;
      }
    }


    private int nrVisibleColumns(DataTable dt) {
      int i = 0;
      foreach (DataColumn dc in dt.Columns) {
        if (dc.ColumnMapping!=MappingType.Hidden) {
          i++;
        }
      }
      return i;
    }


    private void me_SizeChanged(object sender, EventArgs e) {
      this.ResizeColumns();
    }


    private void me_DataSourceChanged(object sender, EventArgs e) {
      this.ResizeColumns();
    }


    /// <summary>
    /// Holds the last visible-column count seen by me_ColumnChanged. It starts at 0.
    /// </summary>
    private int me_ColumnChanged_prevNrVisibleColumns;
    /// <summary>
    /// Recounts on every column change of the bound table and resizes only when the count differs
    /// from the previous one.
    /// </summary>
    private void me_ColumnChanged(object sender, DataColumnChangeEventArgs e) {
      int i = this.nrVisibleColumns(this.myDataTable);
      if (this.me_ColumnChanged_prevNrVisibleColumns == i) {
        return;
      }
      this.me_ColumnChanged_prevNrVisibleColumns = i;
      this.ResizeColumns();
    }



    private void AutoResizingDataGrid_ControlAdded(object sender, ControlEventArgs e) {
      if (e.Control is HScrollBar) {
        myHScroll = (HScrollBar)e.Control;
        myHScroll.VisibleChanged +=new System.EventHandler(this.myHScroll_VisibleChanged);
      }
    }

    /// <summary>
    /// A scrollbar that appears is hidden at once. Its hiding fires this handler again, which then
    /// resizes the columns.
    /// </summary>
    private void myHScroll_VisibleChanged(object sender, EventArgs e) {
      if (myHScroll.Visible) {
        myHScroll.Visible = false; // Empiric observation: this decreases the spare horizontal width by well over the hScroll's height...
      } else {
        this.ResizeColumns();
      }
    }


    private void AutoResizingDataGrid_VisibleChanged(object sender, EventArgs e) {
      if (this.Visible) {
        this.ResizeColumns();
      }
    }

    /// <summary>
    /// A clonable DataGridTextBoxColumn class
    /// </summary>
    public class ClonableDataGridTextBoxColumn : DataGridTextBoxColumn {
      public ClonableDataGridTextBoxColumn Clone() {
        ClonableDataGridTextBoxColumn new_c = new ClonableDataGridTextBoxColumn();
        new_c.Alignment = this.Alignment;
        new_c.Format = this.Format;
        new_c.FormatInfo = this.FormatInfo;
        new_c.HeaderText = this.HeaderText;
        new_c.Site = this.Site;
        new_c.Width = this.Width;
        return new_c;
      }

    }

  }
}
