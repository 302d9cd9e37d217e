/*
 * Wraps a text control in a group box. Title maps to the box caption, while Text, Multiline and
 * TextFont pass straight to the inner control. The inner control's TextChanged is re-raised as
 * this control's own TextChanged, with this control as sender.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;

namespace Velvonix.UserControls
{
	public class TextEditor : UserControl
	{
		public delegate void TextChangedEventHandler(object sender, System.EventArgs e);

		private System.ComponentModel.Container components;
		private System.Windows.Forms.GroupBox gbText;
		private BaseControls.UserControls.TextControl ucText;
		TextChangedEventHandler TextChangedEvent;

		public TextEditor()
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
		private void InitializeComponent()
		{
			this.gbText = new System.Windows.Forms.GroupBox();
			this.ucText = new BaseControls.UserControls.TextControl();
			this.ucText.TextChanged += new BaseControls.UserControls.TextControl.TextChangedEventHandler(this.ucText_TextChanged);
			this.gbText.SuspendLayout();
			this.SuspendLayout();
			// 
			// gbText
			// 
			this.gbText.CausesValidation = false;
			this.gbText.Controls.Add(this.ucText);
			this.gbText.Dock = System.Windows.Forms.DockStyle.Fill;
			this.gbText.Location = new System.Drawing.Point(0, 0);
			this.gbText.Name = "gbText";
			this.gbText.Size = new System.Drawing.Size(368, 208);
			this.gbText.TabIndex = 1;
			this.gbText.TabStop = false;
			this.gbText.Text = "text to edit";
			// 
			// ucText
			// 
			this.ucText.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
				| System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right)));
			this.ucText.Location = new System.Drawing.Point(8, 16);
			this.ucText.Multiline = true;
			this.ucText.Name = "ucText";
			this.ucText.Size = new System.Drawing.Size(352, 184);
			this.ucText.TabIndex = 0;
			this.ucText.Text = "";
			// 
			// TextEditor
			// 
			this.Controls.Add(this.gbText);
			this.Name = "TextEditor";
			this.Size = new System.Drawing.Size(368, 208);
			this.gbText.ResumeLayout(false);
			this.ResumeLayout(false);

		}
		#endregion

		public string Title
		{
			get { return this.gbText.Text; }
			set { this.gbText.Text = value; }
		}

		/// <summary>
		/// Overrides Control.Text so it reads and writes the edited text, not the caption.
		/// </summary>
		public override string Text
		{
			get { return this.ucText.Text; }
			set { this.ucText.Text = value; }
		}

		public bool Multiline
		{
			get { return this.ucText.Multiline; }
			set { this.ucText.Multiline = value; }
		}

		public System.Drawing.Font TextFont
		{
			get {return this.ucText.Font;}
			set {this.ucText.Font = value;}
		}

		public event TextChangedEventHandler TextChanged
		{
			add {TextChangedEvent += value;}
			remove {TextChangedEvent -= value;}
		}

		/// <summary>
		/// Forwards the inner control's event args unchanged; nothing is raised when no handler is
		/// attached.
		/// </summary>
		private void ucText_TextChanged(object sender, EventArgs e)
		{
			if (TextChangedEvent != null) TextChangedEvent(this, e);
		}
	}
}
