using System;
using System.Drawing;
using System.Diagnostics;
using System.Windows.Forms;

using PNML;

using Velvonix.UserControls;


namespace Velvonix
{
	public class placeProperties : Velvonix.PNMLObjectPropertyForm
	{
		private System.ComponentModel.Container components;
		private Velvonix.UserControls.TokenEditor ucTokens;
		private System.Windows.Forms.TabPage tpAdvanced;
        private System.Windows.Forms.TabPage tpMcrl2;
        private Velvonix.UserControls.TextEditor teMcrl2Sort;
        private TextEditor teMcrl2Marking;

		public placeProperties()
		{
			InitializeComponent();
		}

        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

		#region Component Designer generated code
        [System.Diagnostics.DebuggerStepThrough()]
		private void InitializeComponent()
		{
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(placeProperties));
            this.ucTokens = new Velvonix.UserControls.TokenEditor();
            this.tpAdvanced = new System.Windows.Forms.TabPage();
            this.tpMcrl2 = new System.Windows.Forms.TabPage();
            this.teMcrl2Marking = new TextEditor();
            this.teMcrl2Sort = new Velvonix.UserControls.TextEditor();
			this.tcPropertyCategories.SuspendLayout();
			this.tpAdvanced.SuspendLayout();
			this.tpMcrl2.SuspendLayout();
			this.SuspendLayout();
			this.tcPropertyCategories.Controls.Add(this.tpMcrl2);
			this.tcPropertyCategories.Controls.Add(this.tpAdvanced);
			this.tcPropertyCategories.Controls.SetChildIndex(this.tpAdvanced, 0);
			this.tcPropertyCategories.Controls.SetChildIndex(this.tpMcrl2, 0);
			this.ucTokens.Dock = DockStyle.Fill;
			this.ucTokens.ForeColor = SystemColors.ControlText;
			this.ucTokens.Location = new Point(0, 0);
			this.ucTokens.Name = "ucTokens";
			this.ucTokens.Size = new Size(368, 303);
			this.ucTokens.TabIndex = 0;
			this.tpAdvanced.Controls.Add(this.ucTokens);
			this.tpAdvanced.Location = new Point(4, 25);
			this.tpAdvanced.Name = "tpAdvanced";
			this.tpAdvanced.Size = new Size(368, 303);
			this.tpAdvanced.TabIndex = 1;
            this.tpAdvanced.Text = "Contents";

			this.tpMcrl2.Controls.Add(this.teMcrl2Marking);
			this.tpMcrl2.Controls.Add(this.teMcrl2Sort);
			this.tpMcrl2.Location = new Point(4, 25);
			this.tpMcrl2.Name = "tpMcrl2";
			this.tpMcrl2.Size = new Size(368, 303);
			this.tpMcrl2.TabIndex = 2;
			this.tpMcrl2.Text = "mCRL2";

            this.teMcrl2Marking.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right;
            this.teMcrl2Marking.Location = new System.Drawing.Point(0, 112);
            this.teMcrl2Marking.Multiline = true;
            this.teMcrl2Marking.Name = "teMcrl2Marking";
            this.teMcrl2Marking.Size = new System.Drawing.Size(368, 192);
            this.teMcrl2Marking.TabIndex = 3;
            this.teMcrl2Marking.TabStop = false;
            this.teMcrl2Marking.TextFont = new System.Drawing.Font("Courier New", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.teMcrl2Marking.Title = "initial marking (a bag of elements of the given sort)";
			
			this.teMcrl2Sort.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right;
			this.teMcrl2Sort.Location = new System.Drawing.Point(0, 0);
			this.teMcrl2Sort.Multiline = true;
			this.teMcrl2Sort.Name = "teMcrl2Sort";
			this.teMcrl2Sort.Size = new System.Drawing.Size(368, 104);
			this.teMcrl2Sort.TabIndex = 2;
			this.teMcrl2Sort.TabStop = false;
			this.teMcrl2Sort.TextFont = new System.Drawing.Font("Courier New", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.teMcrl2Sort.Title = "sort";
			// 
			// placeProperties
			// 
			this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
			this.ClientSize = new System.Drawing.Size(392, 373);
			this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
			this.Name = "placeProperties";
			this.Load += new System.EventHandler(this.properties_Load);
			this.tcPropertyCategories.ResumeLayout(false);
			this.tpAdvanced.ResumeLayout(false);
			this.tpMcrl2.ResumeLayout(false);
			this.ResumeLayout(false);

		}
		#endregion


		private PNMLPlace mySubject
		{
			get
			{
				if (Subject == null) return null;
				if (Subject is PNMLPlace) return (PNMLPlace)Subject;
				return null;
			}
		}


		private void properties_Load(object sender, EventArgs e)
		{
			if (null == Subject) return;
			if (!mySubject.IsStore)
			{
				bool b = !mySubject.IsCaseSensitive || !((IPNMLTokenBagRO)mySubject.Marking).IsEmpty;
				ucTokens.Visible = b;
				tcPropertyCategories.SetIsVisible(tpAdvanced, b);
               
				ucTokens.LoadTable(mySubject.Marking);
			}
			else
			{
				ucTokens.Visible = false;
				tcPropertyCategories.SetIsVisible(tpAdvanced, false);
			}
            tpMcrl2.Hide();
            tcPropertyCategories.TabPages.Remove(this.tpMcrl2);
		}



        protected override void commit()
		{
			if (!mySubject.IsStore) ucTokens.CommitTo(mySubject.Marking);
			base.commit();
		}

	}
}
