using System;
using System.Drawing;
using System.Windows.Forms;
using System.ComponentModel;
namespace BaseControls.UserControls
{
	/// <summary> A text box control capable of displaying and editing long texts </summary>
	public class TextControl : System.Windows.Forms.UserControl
	{
		#region Designer generated code

		private System.ComponentModel.Container components = null;

		/// <summary> Default Text control </summary>
		public TextControl()
		{
			InitializeComponent();		
		}
		/// <summary> Clean up any resources being used </summary>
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
		[System.Diagnostics.DebuggerStepThrough]
		private void InitializeComponent()
		{
			this.tbText = new BaseControls.UserControls.AutoScrollingTextBox();
			this.SuspendLayout();
			// 
			// tbText
			// 
			this.tbText.AcceptsReturn = true;
			this.tbText.AcceptsTab = true;
			this.tbText.Anchor = ((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
				| System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right;
			this.tbText.AutoSize = false;
			this.tbText.Location = new System.Drawing.Point(0, 0);
			this.tbText.Multiline = true;
			this.tbText.Name = "tbText";
			this.tbText.Size = new System.Drawing.Size(392, 296);
			this.tbText.TabIndex = 1;
			this.tbText.Text = "";
			this.tbText.WordWrap = false;
			this.tbText.KeyDown += new System.Windows.Forms.KeyEventHandler(this.tbText_KeyDown);
			this.tbText.TextChanged += new System.EventHandler(this.tbText_TextChanged);
			// 
			// TextControl
			// 
			this.AutoScroll = true;
			this.Controls.Add(this.tbText);
			this.Name = "TextControl";
			this.Size = new System.Drawing.Size(392, 296);
			this.ResumeLayout(false);

		}
		#endregion

		#region public methods
		private AutoScrollingTextBox tbText;
		/// <summary> Whether the text box spans more than one line </summary>
		public bool Multiline
		{
			get{return tbText.Multiline;}
			set{tbText.Multiline = value;}
		}
		/// <summary> The font used in the infobox </summary>
		public System.Drawing.Font TextFont
		{
			get{return tbText.Font;}
			set{tbText.Font = value;}
		}
		/// <summary> Text to be displayed in the infobox </summary>
		public override string Text
		{
			get{return tbText.Text;}
			set{base.Text = value;tbText.Text = value;}
		}
		/// <summary> The text currently selected in the infobox </summary>
		public string SelectedText
		{
			get{return tbText.SelectedText;}
			set{tbText.SelectedText = value;}
		}
		/// <summary> Property indicating whether the info box is readonly or not </summary>
		public bool ReadOnly
		{
			get{return tbText.ReadOnly;}
			set{tbText.ReadOnly = value;}
		}
		/// <summary> Clears all text from the text box control. </summary>
		public void Clear()
		{
			tbText.Clear();
		}
		/// <summary> Clear information about most recent Undo operation </summary>
		public void ClearUndo()
		{
			tbText.ClearUndo();
		}
		/// <summary> Copy the selected text to the shared clipboard </summary>
		public void Copy()
		{
			tbText.Copy();
		}
		/// <summary> Copy the selected text to the shared clipboard and remove it from the infobox </summary>
		public void Cut()
		{
			tbText.Cut();
		}
		/// <summary> Inserts the text in the clipboard at the point of the cursor </summary>
		public void Paste()
		{
			tbText.Paste();
		}
		/// <summary> Selects all text in the infobox </summary>
		public void SelectAll()
		{
			tbText.SelectAll();
		}
		/// <summary> Reversed the most recent text-editing action </summary>
		public void Undo()
		{
			tbText.Undo();
		}
	
		/// <summary> Gets a value indicating whether there are any actions to undo </summary>
		public bool CanUndo
		{
			get{return tbText.CanUndo;}
		}
		#endregion

		#region Keyboard handling
		/// <summary> Selects all text when Ctrl+A is pressed </summary>
		private void tbText_KeyDown(object sender, System.Windows.Forms.KeyEventArgs e)
		{
			if (e.Modifiers == Keys.Control)
			{
				switch (e.KeyCode)
				{
					case Keys.A:
						SelectAll();
						break;
				}
			}
		}
		#endregion

		#region event handlers
		/// <summary> Delegate type for a function called when the status of the Undo system changes </summary>
		public delegate void TextChangedEventHandler(object sender, System.EventArgs e);
		private event TextChangedEventHandler TextChangedEvent = null;
		/// <summary> A function called when the status of the Undo system changes </summary>
		public event TextChangedEventHandler TextChanged
		{
			add{TextChangedEvent += value;}
			remove{TextChangedEvent -= value;}
		}
		private void tbText_TextChanged(object sender, System.EventArgs e)
		{
			if (TextChangedEvent != null)
				TextChangedEvent(this, e);
		}
		#endregion

	}
}
