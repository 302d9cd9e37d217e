/*
 * Edits a transition's properties in a tabbed form. On Load the subject's values fill the
 * controls, and groups or tabs the transition cannot have are hidden; commit writes the controls
 * back and then calls the base commit. The mean and deviation boxes correct their input through
 * one shared distribution object, and commit copies the stored values from that object rather than
 * from the boxes. Each invalid number is offered a correction in a dialog, and cancelling it ends
 * the commit part way. Editing the mean re-corrects the deviation shown.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using PNML.Collections;

namespace Velvonix
{
	public class transitionProperties : PNMLObjectPropertyForm
	{
		private System.ComponentModel.Container components;

		#region Controls
		private CheckedListBox clbRoles;

		private BaseControls.CorrectingDoubleTextBox tbProcessingTimeDeviation;
		private BaseControls.CorrectingDoubleTextBox tbProcessingTimeMean;
		private System.Windows.Forms.TabPage tpAdvanced;
		private BaseControls.CorrectingDoubleTextBox tbCostFixed;
		private BaseControls.CorrectingDoubleTextBox tbCostVariable;
		private System.Windows.Forms.Label lblVarCost;
		private System.Windows.Forms.Label lblFixedCost;
		private System.Windows.Forms.Label lblMean;
		private System.Windows.Forms.Label lblDeviation;
		private System.Windows.Forms.GroupBox gbCost;
		private System.Windows.Forms.GroupBox gbProcTime;
		private System.Windows.Forms.GroupBox gbRoles;
		private System.Windows.Forms.GroupBox gbOutputWeights;
		private System.Windows.Forms.TabPage tpArcs;
		private System.Windows.Forms.GroupBox gbResetters;
		private System.Windows.Forms.GroupBox gbInhibitors;
		private Velvonix.UserControls.NodeListEditor ucResetterArcEditor;
		private Velvonix.UserControls.NodeListEditor ucInhibitorArcEditor;
		private Velvonix.UserControls.OutputWeights ucOutputWeights;
		private Velvonix.UserControls.TextEditor tePreQuery;
		private System.Windows.Forms.Splitter splBetweenQueries;
		private Velvonix.UserControls.TextEditor tePostQuery;
		private System.Windows.Forms.GroupBox gbWeight;
		private BaseControls.CorrectingDoubleTextBox tbWeight;
		private System.Windows.Forms.TabPage tpSqlData;
		private System.Windows.Forms.TabPage tpMcrl2Data;
		private Velvonix.UserControls.TextEditor teMcrl2Predicate;
		private System.Windows.Forms.GroupBox gbForm;
		private System.Windows.Forms.TextBox tbForm;
		#endregion Controls

		/// <summary>
		/// Holds the last values passed through correctMean and correctDeviation. commit copies the
		/// mean and deviation from here, not from the text boxes.
		/// </summary>
		private readonly PNMLUtilities.GammaDistribution _processingTime = new PNMLUtilities.GammaDistribution();

		#region Creation
		public transitionProperties()
		{
			InitializeComponent();
			// Runs after InitializeComponent, because the boxes it configures exist only from then
			// on.
			myInitialize();
		}

		protected override void Dispose( bool disposing )
		{
			if ( disposing && components != null) { components.Dispose(); }
			base.Dispose( disposing );
		}
		#endregion Creation

		#region FormItems
		[System.Diagnostics.DebuggerStepThrough]
		private void InitializeComponent()
		{
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(transitionProperties));
			this.clbRoles = new System.Windows.Forms.CheckedListBox();
			this.tbCostFixed = new BaseControls.CorrectingDoubleTextBox();
			this.tbCostVariable = new BaseControls.CorrectingDoubleTextBox();
			this.lblVarCost = new System.Windows.Forms.Label();
			this.lblFixedCost = new System.Windows.Forms.Label();
			this.lblMean = new System.Windows.Forms.Label();
			this.lblDeviation = new System.Windows.Forms.Label();
			this.tbProcessingTimeDeviation = new BaseControls.CorrectingDoubleTextBox();
			this.tbProcessingTimeMean = new BaseControls.CorrectingDoubleTextBox();
			this.tpSqlData = new System.Windows.Forms.TabPage();
			this.tePostQuery = new Velvonix.UserControls.TextEditor();
			this.splBetweenQueries = new System.Windows.Forms.Splitter();
			this.tePreQuery = new Velvonix.UserControls.TextEditor();
			this.tpAdvanced = new System.Windows.Forms.TabPage();
			this.gbForm = new System.Windows.Forms.GroupBox();
			this.tbForm = new System.Windows.Forms.TextBox();
			this.gbOutputWeights = new System.Windows.Forms.GroupBox();
			this.ucOutputWeights = new Velvonix.UserControls.OutputWeights();
			this.gbRoles = new System.Windows.Forms.GroupBox();
			this.gbProcTime = new System.Windows.Forms.GroupBox();
			this.gbCost = new System.Windows.Forms.GroupBox();
			this.gbWeight = new System.Windows.Forms.GroupBox();
			this.tbWeight = new BaseControls.CorrectingDoubleTextBox();
			this.tpArcs = new System.Windows.Forms.TabPage();
			this.gbInhibitors = new System.Windows.Forms.GroupBox();
			this.ucInhibitorArcEditor = new Velvonix.UserControls.NodeListEditor();
			this.gbResetters = new System.Windows.Forms.GroupBox();
			this.ucResetterArcEditor = new Velvonix.UserControls.NodeListEditor();
			this.tpMcrl2Data = new System.Windows.Forms.TabPage();
			this.teMcrl2Predicate = new Velvonix.UserControls.TextEditor();
			this.tcPropertyCategories.SuspendLayout();
			this.tpSqlData.SuspendLayout();
			this.tpAdvanced.SuspendLayout();
			this.gbForm.SuspendLayout();
			this.gbOutputWeights.SuspendLayout();
			this.gbRoles.SuspendLayout();
			this.gbProcTime.SuspendLayout();
			this.gbCost.SuspendLayout();
			this.gbWeight.SuspendLayout();
			this.tpArcs.SuspendLayout();
			this.gbInhibitors.SuspendLayout();
			this.gbResetters.SuspendLayout();
			this.tpMcrl2Data.SuspendLayout();
			this.SuspendLayout();
			// 
			// tcPropertyCategories
			// 
			this.tcPropertyCategories.Controls.Add(this.tpMcrl2Data);
			this.tcPropertyCategories.Controls.Add(this.tpAdvanced);
			this.tcPropertyCategories.Controls.Add(this.tpSqlData);
			this.tcPropertyCategories.Controls.Add(this.tpArcs);
			this.tcPropertyCategories.HotTrack = true;
			this.tcPropertyCategories.Controls.SetChildIndex(this.tpArcs, 0);
			this.tcPropertyCategories.Controls.SetChildIndex(this.tpSqlData, 0);
			this.tcPropertyCategories.Controls.SetChildIndex(this.tpAdvanced, 0);
			this.tcPropertyCategories.Controls.SetChildIndex(this.tpMcrl2Data, 0);
			// 
			// clbRoles
			// 
			this.clbRoles.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
			this.clbRoles.CheckOnClick = true;
			this.clbRoles.Location = new System.Drawing.Point(16, 16);
			this.clbRoles.Name = "clbRoles";
			this.clbRoles.Size = new System.Drawing.Size(136, 94);
			this.clbRoles.TabIndex = 26;
			// 
			// tbCostFixed
			// 
			this.tbCostFixed.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
			this.tbCostFixed.CharacterCasing = System.Windows.Forms.CharacterCasing.Lower;
			this.tbCostFixed.Font = new System.Drawing.Font("Microsoft Sans Serif", 10F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
			this.tbCostFixed.ForeColor = System.Drawing.SystemColors.WindowText;
			this.tbCostFixed.Location = new System.Drawing.Point(88, 24);
			this.tbCostFixed.Name = "tbCostFixed";
			this.tbCostFixed.Size = new System.Drawing.Size(64, 23);
			this.tbCostFixed.TabIndex = 36;
			this.tbCostFixed.Text = "0";
			this.tbCostFixed.Value = 0;
			// 
			// tbCostVariable
			// 
			this.tbCostVariable.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
			this.tbCostVariable.CharacterCasing = System.Windows.Forms.CharacterCasing.Lower;
			this.tbCostVariable.Font = new System.Drawing.Font("Microsoft Sans Serif", 10F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
			this.tbCostVariable.ForeColor = System.Drawing.SystemColors.WindowText;
			this.tbCostVariable.Location = new System.Drawing.Point(88, 56);
			this.tbCostVariable.Name = "tbCostVariable";
			this.tbCostVariable.Size = new System.Drawing.Size(64, 23);
			this.tbCostVariable.TabIndex = 39;
			this.tbCostVariable.Text = "0";
			this.tbCostVariable.Value = 0;
			// 
			// lblVarCost
			// 
			this.lblVarCost.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
			this.lblVarCost.Font = new System.Drawing.Font("Microsoft Sans Serif", 8F);
			this.lblVarCost.ForeColor = System.Drawing.SystemColors.ControlText;
			this.lblVarCost.Location = new System.Drawing.Point(16, 56);
			this.lblVarCost.Name = "lblVarCost";
			this.lblVarCost.Size = new System.Drawing.Size(72, 24);
			this.lblVarCost.TabIndex = 40;
			this.lblVarCost.Text = "per time unit:";
			this.lblVarCost.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// lblFixedCost
			// 
			this.lblFixedCost.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
			this.lblFixedCost.Font = new System.Drawing.Font("Microsoft Sans Serif", 8F);
			this.lblFixedCost.ForeColor = System.Drawing.SystemColors.ControlText;
			this.lblFixedCost.Location = new System.Drawing.Point(16, 24);
			this.lblFixedCost.Name = "lblFixedCost";
			this.lblFixedCost.Size = new System.Drawing.Size(56, 24);
			this.lblFixedCost.TabIndex = 41;
			this.lblFixedCost.Text = "fixed:";
			this.lblFixedCost.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// lblMean
			// 
			this.lblMean.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
			this.lblMean.Font = new System.Drawing.Font("Microsoft Sans Serif", 8F);
			this.lblMean.ForeColor = System.Drawing.SystemColors.ControlText;
			this.lblMean.Location = new System.Drawing.Point(16, 24);
			this.lblMean.Name = "lblMean";
			this.lblMean.Size = new System.Drawing.Size(72, 24);
			this.lblMean.TabIndex = 45;
			this.lblMean.Text = "mean:";
			this.lblMean.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// lblDeviation
			// 
			this.lblDeviation.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
			this.lblDeviation.Font = new System.Drawing.Font("Microsoft Sans Serif", 8F);
			this.lblDeviation.ForeColor = System.Drawing.SystemColors.ControlText;
			this.lblDeviation.Location = new System.Drawing.Point(16, 56);
			this.lblDeviation.Name = "lblDeviation";
			this.lblDeviation.Size = new System.Drawing.Size(72, 24);
			this.lblDeviation.TabIndex = 44;
			this.lblDeviation.Text = "deviation:";
			this.lblDeviation.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// tbProcessingTimeDeviation
			// 
			this.tbProcessingTimeDeviation.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
			this.tbProcessingTimeDeviation.CharacterCasing = System.Windows.Forms.CharacterCasing.Lower;
			this.tbProcessingTimeDeviation.Font = new System.Drawing.Font("Microsoft Sans Serif", 10F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
			this.tbProcessingTimeDeviation.ForeColor = System.Drawing.SystemColors.WindowText;
			this.tbProcessingTimeDeviation.Location = new System.Drawing.Point(88, 56);
			this.tbProcessingTimeDeviation.Name = "tbProcessingTimeDeviation";
			this.tbProcessingTimeDeviation.Size = new System.Drawing.Size(64, 23);
			this.tbProcessingTimeDeviation.TabIndex = 43;
			this.tbProcessingTimeDeviation.Text = "0";
			this.tbProcessingTimeDeviation.Value = 0;
			// 
			// tbProcessingTimeMean
			// 
			this.tbProcessingTimeMean.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
			this.tbProcessingTimeMean.CharacterCasing = System.Windows.Forms.CharacterCasing.Lower;
			this.tbProcessingTimeMean.Font = new System.Drawing.Font("Microsoft Sans Serif", 10F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
			this.tbProcessingTimeMean.ForeColor = System.Drawing.SystemColors.WindowText;
			this.tbProcessingTimeMean.Location = new System.Drawing.Point(88, 24);
			this.tbProcessingTimeMean.Name = "tbProcessingTimeMean";
			this.tbProcessingTimeMean.Size = new System.Drawing.Size(64, 23);
			this.tbProcessingTimeMean.TabIndex = 42;
			this.tbProcessingTimeMean.Text = "0";
			this.tbProcessingTimeMean.Value = 0;
			this.tbProcessingTimeMean.TextChanged += new System.EventHandler(this.tbProcessingTimeMean_TextChanged);
			// 
			// tpSqlData
			// 
			this.tpSqlData.Controls.Add(this.tePostQuery);
			this.tpSqlData.Controls.Add(this.splBetweenQueries);
			this.tpSqlData.Controls.Add(this.tePreQuery);
			this.tpSqlData.Location = new System.Drawing.Point(4, 25);
			this.tpSqlData.Name = "tpSqlData";
			this.tpSqlData.Size = new System.Drawing.Size(368, 303);
			this.tpSqlData.TabIndex = 3;
			this.tpSqlData.Text = "SQL";
			// 
			// tePostQuery
			// 
			this.tePostQuery.Dock = System.Windows.Forms.DockStyle.Fill;
			this.tePostQuery.Location = new System.Drawing.Point(0, 152);
			this.tePostQuery.Multiline = true;
			this.tePostQuery.Name = "tePostQuery";
			this.tePostQuery.Size = new System.Drawing.Size(368, 151);
			this.tePostQuery.TabIndex = 2;
			this.tePostQuery.TabStop = false;
			this.tePostQuery.TextFont = new System.Drawing.Font("Courier New", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
			this.tePostQuery.Title = "post-query";
			// 
			// splBetweenQueries
			// 
			this.splBetweenQueries.Dock = System.Windows.Forms.DockStyle.Top;
			this.splBetweenQueries.Location = new System.Drawing.Point(0, 144);
			this.splBetweenQueries.Name = "splBetweenQueries";
			this.splBetweenQueries.Size = new System.Drawing.Size(368, 8);
			this.splBetweenQueries.TabIndex = 1;
			this.splBetweenQueries.TabStop = false;
			// 
			// tePreQuery
			// 
			this.tePreQuery.Dock = System.Windows.Forms.DockStyle.Top;
			this.tePreQuery.Location = new System.Drawing.Point(0, 0);
			this.tePreQuery.Multiline = true;
			this.tePreQuery.Name = "tePreQuery";
			this.tePreQuery.Size = new System.Drawing.Size(368, 144);
			this.tePreQuery.TabIndex = 0;
			this.tePreQuery.TabStop = false;
			this.tePreQuery.TextFont = new System.Drawing.Font("Courier New", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
			this.tePreQuery.Title = "pre-query";
			// 
			// tpAdvanced
			// 
			this.tpAdvanced.Controls.Add(this.gbForm);
			this.tpAdvanced.Controls.Add(this.gbOutputWeights);
			this.tpAdvanced.Controls.Add(this.gbRoles);
			this.tpAdvanced.Controls.Add(this.gbProcTime);
			this.tpAdvanced.Controls.Add(this.gbCost);
			this.tpAdvanced.Controls.Add(this.gbWeight);
			this.tpAdvanced.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
			this.tpAdvanced.Location = new System.Drawing.Point(4, 25);
			this.tpAdvanced.Name = "tpAdvanced";
			this.tpAdvanced.Size = new System.Drawing.Size(368, 303);
			this.tpAdvanced.TabIndex = 1;
			this.tpAdvanced.Text = "Advanced";
			// 
			// gbForm
			// 
			this.gbForm.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
			this.gbForm.Controls.Add(this.tbForm);
			this.gbForm.ForeColor = System.Drawing.SystemColors.ControlText;
			this.gbForm.Location = new System.Drawing.Point(8, 248);
			this.gbForm.Name = "gbForm";
			this.gbForm.Size = new System.Drawing.Size(168, 64);
			this.gbForm.TabIndex = 53;
			this.gbForm.TabStop = false;
			this.gbForm.Text = "performed using form";
			// 
			// tbForm
			// 
			this.tbForm.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
			this.tbForm.Location = new System.Drawing.Point(16, 24);
			this.tbForm.Name = "tbForm";
			this.tbForm.Size = new System.Drawing.Size(136, 20);
			this.tbForm.TabIndex = 0;
			// 
			// gbOutputWeights
			// 
			this.gbOutputWeights.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left)));
			this.gbOutputWeights.Controls.Add(this.ucOutputWeights);
			this.gbOutputWeights.ForeColor = System.Drawing.SystemColors.ControlText;
			this.gbOutputWeights.Location = new System.Drawing.Point(192, 168);
			this.gbOutputWeights.Name = "gbOutputWeights";
			this.gbOutputWeights.Size = new System.Drawing.Size(168, 144);
			this.gbOutputWeights.TabIndex = 52;
			this.gbOutputWeights.TabStop = false;
			this.gbOutputWeights.Text = "output weights";
			// 
			// ucOutputWeights
			// 
			this.ucOutputWeights.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
			this.ucOutputWeights.Location = new System.Drawing.Point(8, 16);
			this.ucOutputWeights.Name = "ucOutputWeights";
			this.ucOutputWeights.Padding = new System.Windows.Forms.Padding(5);
			this.ucOutputWeights.Size = new System.Drawing.Size(152, 125);
			this.ucOutputWeights.TabIndex = 0;
			// 
			// gbRoles
			// 
			this.gbRoles.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left)));
			this.gbRoles.Controls.Add(this.clbRoles);
			this.gbRoles.ForeColor = System.Drawing.SystemColors.ControlText;
			this.gbRoles.Location = new System.Drawing.Point(8, 112);
			this.gbRoles.Name = "gbRoles";
			this.gbRoles.Size = new System.Drawing.Size(168, 128);
			this.gbRoles.TabIndex = 51;
			this.gbRoles.TabStop = false;
			this.gbRoles.Text = "performed by role(s)";
			// 
			// gbProcTime
			// 
			this.gbProcTime.Controls.Add(this.lblMean);
			this.gbProcTime.Controls.Add(this.lblDeviation);
			this.gbProcTime.Controls.Add(this.tbProcessingTimeDeviation);
			this.gbProcTime.Controls.Add(this.tbProcessingTimeMean);
			this.gbProcTime.ForeColor = System.Drawing.SystemColors.ControlText;
			this.gbProcTime.Location = new System.Drawing.Point(8, 8);
			this.gbProcTime.Name = "gbProcTime";
			this.gbProcTime.Size = new System.Drawing.Size(168, 96);
			this.gbProcTime.TabIndex = 50;
			this.gbProcTime.TabStop = false;
			this.gbProcTime.Text = "work time";
			// 
			// gbCost
			// 
			this.gbCost.Controls.Add(this.lblFixedCost);
			this.gbCost.Controls.Add(this.tbCostFixed);
			this.gbCost.Controls.Add(this.tbCostVariable);
			this.gbCost.Controls.Add(this.lblVarCost);
			this.gbCost.ForeColor = System.Drawing.SystemColors.ControlText;
			this.gbCost.Location = new System.Drawing.Point(192, 8);
			this.gbCost.Name = "gbCost";
			this.gbCost.Size = new System.Drawing.Size(168, 96);
			this.gbCost.TabIndex = 49;
			this.gbCost.TabStop = false;
			this.gbCost.Text = "processing cost";
			// 
			// gbWeight
			// 
			this.gbWeight.Controls.Add(this.tbWeight);
			this.gbWeight.ForeColor = System.Drawing.SystemColors.ControlText;
			this.gbWeight.Location = new System.Drawing.Point(192, 112);
			this.gbWeight.Name = "gbWeight";
			this.gbWeight.Size = new System.Drawing.Size(168, 48);
			this.gbWeight.TabIndex = 27;
			this.gbWeight.TabStop = false;
			this.gbWeight.Text = "weight";
			// 
			// tbWeight
			// 
			this.tbWeight.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
			this.tbWeight.ForeColor = System.Drawing.SystemColors.WindowText;
			this.tbWeight.Location = new System.Drawing.Point(88, 16);
			this.tbWeight.Name = "tbWeight";
			this.tbWeight.Size = new System.Drawing.Size(64, 20);
			this.tbWeight.TabIndex = 0;
			this.tbWeight.Text = "0";
			this.tbWeight.Value = 0;
			// 
			// tpArcs
			// 
			this.tpArcs.Controls.Add(this.gbInhibitors);
			this.tpArcs.Controls.Add(this.gbResetters);
			this.tpArcs.Location = new System.Drawing.Point(4, 25);
			this.tpArcs.Name = "tpArcs";
			this.tpArcs.Size = new System.Drawing.Size(368, 303);
			this.tpArcs.TabIndex = 2;
			this.tpArcs.Text = "Connections";
			// 
			// gbInhibitors
			// 
			this.gbInhibitors.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
			this.gbInhibitors.Controls.Add(this.ucInhibitorArcEditor);
			this.gbInhibitors.Location = new System.Drawing.Point(192, 16);
			this.gbInhibitors.Name = "gbInhibitors";
			this.gbInhibitors.Size = new System.Drawing.Size(168, 288);
			this.gbInhibitors.TabIndex = 55;
			this.gbInhibitors.TabStop = false;
			this.gbInhibitors.Text = "Places that block firing:";
			// 
			// ucInhibitorArcEditor
			// 
			this.ucInhibitorArcEditor.AutoScroll = true;
			this.ucInhibitorArcEditor.Dock = System.Windows.Forms.DockStyle.Fill;
			this.ucInhibitorArcEditor.Location = new System.Drawing.Point(3, 16);
			this.ucInhibitorArcEditor.Name = "ucInhibitorArcEditor";
			this.ucInhibitorArcEditor.Size = new System.Drawing.Size(162, 269);
			this.ucInhibitorArcEditor.TabIndex = 0;
			// 
			// gbResetters
			// 
			this.gbResetters.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
			this.gbResetters.Controls.Add(this.ucResetterArcEditor);
			this.gbResetters.Location = new System.Drawing.Point(8, 16);
			this.gbResetters.Name = "gbResetters";
			this.gbResetters.Size = new System.Drawing.Size(168, 288);
			this.gbResetters.TabIndex = 54;
			this.gbResetters.TabStop = false;
			this.gbResetters.Text = "Places flushed by firing:";
			// 
			// ucResetterArcEditor
			// 
			this.ucResetterArcEditor.AutoScroll = true;
			this.ucResetterArcEditor.Dock = System.Windows.Forms.DockStyle.Fill;
			this.ucResetterArcEditor.Location = new System.Drawing.Point(3, 16);
			this.ucResetterArcEditor.Name = "ucResetterArcEditor";
			this.ucResetterArcEditor.Size = new System.Drawing.Size(162, 269);
			this.ucResetterArcEditor.TabIndex = 0;
			// 
			// tpMcrl2Data
			// 
			this.tpMcrl2Data.Controls.Add(this.teMcrl2Predicate);
			this.tpMcrl2Data.Location = new System.Drawing.Point(4, 25);
			this.tpMcrl2Data.Name = "tpMcrl2Data";
			this.tpMcrl2Data.Size = new System.Drawing.Size(368, 303);
			this.tpMcrl2Data.TabIndex = 4;
			this.tpMcrl2Data.Text = "mCRL2";
			// 
			// teMcrl2Predicate
			// 
			this.teMcrl2Predicate.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
			this.teMcrl2Predicate.Location = new System.Drawing.Point(0, 0);
			this.teMcrl2Predicate.Multiline = true;
			this.teMcrl2Predicate.Name = "teMcrl2Predicate";
			this.teMcrl2Predicate.Size = new System.Drawing.Size(368, 312);
			this.teMcrl2Predicate.TabIndex = 1;
			this.teMcrl2Predicate.TabStop = false;
			this.teMcrl2Predicate.TextFont = new System.Drawing.Font("Courier New", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
			this.teMcrl2Predicate.Title = "firing predicate";
			// 
			// transitionProperties
			// 
			this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
			this.ClientSize = new System.Drawing.Size(392, 373);
			this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
			this.Name = "transitionProperties";
			this.Load += new System.EventHandler(this.transitionProperties_Load);
			this.tcPropertyCategories.ResumeLayout(false);
			this.tpSqlData.ResumeLayout(false);
			this.tpAdvanced.ResumeLayout(false);
			this.gbForm.ResumeLayout(false);
			this.gbForm.PerformLayout();
			this.gbOutputWeights.ResumeLayout(false);
			this.gbRoles.ResumeLayout(false);
			this.gbProcTime.ResumeLayout(false);
			this.gbProcTime.PerformLayout();
			this.gbCost.ResumeLayout(false);
			this.gbCost.PerformLayout();
			this.gbWeight.ResumeLayout(false);
			this.gbWeight.PerformLayout();
			this.tpArcs.ResumeLayout(false);
			this.gbInhibitors.ResumeLayout(false);
			this.gbResetters.ResumeLayout(false);
			this.tpMcrl2Data.ResumeLayout(false);
			this.ResumeLayout(false);

		}
		#endregion FormItems

		#region Properties
		/// <summary>
		/// Null when there is no subject or it is not a transition. Load and commit then do
		/// nothing.
		/// </summary>
		private PNML.PNMLTransition mySubject
		{
			get
			{
				// A null subject and a subject of another type give the same null result, so
				// callers test only once.
				if ( Subject == null ) { return null; }
				if ( !(Subject is PNML.PNMLTransition) ) { return null; }
				return (PNML.PNMLTransition)Subject;
			}
		}
		#endregion Properties

		#region Methods
		private void myInitialize()
		{
			// Hooks the correction functions below into the three boxes. The cost boxes get none
			// here.
			tbProcessingTimeMean.   SetCorrected(this.correctMean);
			tbProcessingTimeDeviation.SetCorrected(this.correctDeviation);
			tbWeight.                                 SetCorrected(this.correctWeight);
		}

		/// <summary>
		/// Writes into the shared distribution and reads the value back, so the distribution's
		/// setter decides the corrected value. commit later reads the stored mean from here.
		/// </summary>
		private double correctMean(double v)
		{
			_processingTime.Mean = v;
			return _processingTime.Mean;
		}

		/// <summary>
		/// Uses the same write-then-read pattern as correctMean, on the same object, so the
		/// deviation stored there is the one commit later copies.
		/// </summary>
		private double correctDeviation(double v)
		{
			_processingTime.Deviation = v;
			return _processingTime.Deviation;
		}

		private double correctWeight(double w)
		{
			// A negative weight becomes 1, not 0. For example, -2 gives 1, and 0 stays 0.
			return (w>=0) ? w : 1;
		}

		/// <summary>
		/// Returns true if the box is valid or the user accepts the corrected value, which is then
		/// written back. Cancel returns false.
		/// </summary>
		private static bool continueWithCorrectedValue(BaseControls.CorrectingDoubleTextBox tb, string name)
		{
			if ( tb.IsValid ) { return true; }
			// The question shows the corrected value as the proposal, and the title shows the
			// current value. OK overwrites the box, so the caller then reads the corrected value.
			if ( MessageBox.Show("The " + name + " is invalid; correct it to " + tb.CorrectedValue + " ?", "Incorrect " + name + " " + tb.Value, MessageBoxButtons.OKCancel, MessageBoxIcon.Question) == DialogResult.OK ) 
			{ 
				tb.Value = tb.CorrectedValue; 
				return true; 
			}
			return false;
		}
		#endregion Methods
		
		private void transitionProperties_Load(object sender, System.EventArgs e)
		{
			// Without a transition subject every box keeps its designer value of 0.
			if ( mySubject == null ) { return; }
			tbWeight.Value                  = mySubject.Weight;
			// Cost values are loaded only when the group is shown, and commit reads them back
			// under the same CanHaveCost test.
			gbCost.Visible                    = mySubject.CanHaveCost;
			if ( mySubject.CanHaveCost ) { 
				tbCostFixed.Value             = mySubject.ProcessingCostFixed;
				tbCostVariable.Value          = mySubject.ProcessingCostPerTimeUnit;
			}
			tbProcessingTimeMean.Value      = mySubject.ProcessingTimeMean;
			tbProcessingTimeDeviation.Value = mySubject.ProcessingTimeDeviation;
			// Output weights are loaded only for an XOR transition; commit calls
			// ucOutputWeights.Commit under the same test.
			gbOutputWeights.Visible = mySubject.IsXor;
			if ( mySubject.IsXor ) {
				ucOutputWeights.LoadTransition(mySubject);
			}
			gbRoles.Visible = mySubject.CanHaveRoles;
			if ( mySubject.CanHaveRoles ) {
				// Adds one item per document role, checked if the transition already allows it.
				foreach ( PNML.PNMLRole role in mySubject.Document.Roles ) { 
					if ( mySubject.PossibleRoles.Contains(role) ) { 
						clbRoles.Items.Add(role,true);
					}
					else { 
						clbRoles.Items.Add(role,false); 
					}
				}
			}
			// Both arc groups and the Connections tab show only for transitions that can have
			// special arcs.
			gbInhibitors.Visible = mySubject.CanHaveSpecialArcs;
			gbResetters.Visible = mySubject.CanHaveSpecialArcs;
			// The Advanced tab is shown for every transition, and the Connections tab only when
			// special arcs are allowed.
			tcPropertyCategories.SetIsVisible(tpAdvanced, true);
			tcPropertyCategories.SetIsVisible(tpArcs, mySubject.CanHaveSpecialArcs);
			if ( mySubject.CanHaveSpecialArcs ) {
				ucInhibitorArcEditor.LoadTransitionArcs(mySubject,"inhibitor");
				ucResetterArcEditor.LoadTransitionArcs(mySubject,"reset");
			}
			// The SQL and mCRL2 tabs are hidden and then removed on every load, whatever the
			// transition is.
			tpSqlData.Hide();
			tbForm.Text = mySubject.Form;
			// tbForm is filled even though its group is hidden, so commit writes the loaded Form
			// back as it was.
			gbForm.Hide();
			tcPropertyCategories.TabPages.Remove(tpSqlData);
			tpMcrl2Data.Hide();
			tcPropertyCategories.TabPages.Remove(tpMcrl2Data);
		}
		
		protected override void commit()
		{
			if ( mySubject == null ) { return; }
			// The weight goes through no prompt, so an invalid weight is written as it stands in
			// the box.
			mySubject.Weight = tbWeight.Value;
			if ( mySubject.IsXor ) {	ucOutputWeights.Commit(); }
			// Both arc editors commit whether or not CanHaveSpecialArcs holds, even though they
			// were loaded only when it does.
			ucResetterArcEditor.Commit();
			ucInhibitorArcEditor.Commit();
			// Cancelling a correction returns before base.commit, but the weight, output weights
			// and arcs set above stay written. The mean is taken from _processingTime, which
			// correctMean filled, and it must be set before the deviation, whose correction
			// depends on that same object.
			if ( !continueWithCorrectedValue(tbProcessingTimeMean,"mean processing time") ) { return; } else { mySubject.ProcessingTimeMean = _processingTime.Mean; }
			if ( !continueWithCorrectedValue(tbProcessingTimeDeviation,"deviation in processing time") ) { return; } else { mySubject.ProcessingTimeDeviation = _processingTime.Deviation; }
			if ( mySubject.CanHaveCost ) {
				// Each cost value is written only after its own prompt passes, so cancelling the
				// variable cost still leaves the fixed cost written.
				if ( !continueWithCorrectedValue(tbCostFixed,"fixed cost") ) { return; } else { mySubject.ProcessingCostFixed = tbCostFixed.Value; }
				if ( !continueWithCorrectedValue(tbCostVariable,"variable cost") ) { return; } else { mySubject.ProcessingCostPerTimeUnit = tbCostVariable.Value; }				
			}
			if ( mySubject.CanHaveRoles ) { 
				// Roles are rebuilt from the checked items only, so unchecking every item leaves
				// the transition with no roles.
				mySubject.ClearRoles();
				// Each role appears once in Items, added during Load, so each checked role is
				// added once.
				foreach ( PNML.PNMLRole role in clbRoles.Items ) { 
					if ( clbRoles.CheckedItems.Contains(role) ) { mySubject.AddRole(role); }
				}
			}
			// Reached only if every correction prompt above was accepted; base.commit follows only
			// then.
			mySubject.Form = tbForm.Text;
			base.commit();
		}

		private void tbProcessingTimeMean_TextChanged(object sender, System.EventArgs e)
		{
			// The deviation is corrected against the same _processingTime that holds the mean, so
			// a new mean re-applies the deviation correction to the shown value.
			tbProcessingTimeDeviation.                  Value = tbProcessingTimeDeviation.CorrectedValue;
		}
	}
}
