namespace Velvonix.UserControls
{
	using System.Drawing;
	using System.Windows.Forms;

	/// <summary>
	/// Toolbar whose buttons carry their command name in Tag. A click applies the button's
	/// command; each invalidation asks, per button, whether its command applies (Enabled) and is
	/// running (Pushed). Buttons without a Tag are left alone. All bars share one image list.
	/// </summary>
	public class CommandBar : System.Windows.Forms.ToolBar
	{
		public delegate bool CommandTester(string cmdName);
		public delegate void CommandApplier(string cmdName);

		private CommandTester _enabler;
		private CommandTester _executing;
		private CommandApplier _applier;

		private static ImageList _images;
		/// <summary>
		/// The button images, 16x16, in one strip read from the resources; ImageIndex counts along
		/// the strip.
		/// </summary>
		private static ImageList images
		{
			get
			{
				if (_images == null)
				{
					System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(CommandBar));
					_images = new ImageList();
					_images.ColorDepth = ColorDepth.Depth32Bit;
					_images.ImageSize = new Size(16, 16);
					_images.Images.AddStrip((Image)resources.GetObject("ilButtons.ImageStrip"));
				}
				return _images;
			}
		}

		public CommandBar()
		{
			this.ImageList = images;
			this.ButtonClick += new ToolBarButtonClickEventHandler(this.commandBar_ButtonClick);
		}

		/// <summary>
		/// Gives the bar the tests and the action for its commands, and shows their state at once.
		/// </summary>
		public void SetCommands(CommandTester enabler, CommandTester executing, CommandApplier applier)
		{
			_enabler = enabler;
			_executing = executing;
			_applier = applier;
			this.Invalidate();
		}

		private void commandBar_ButtonClick(object sender, ToolBarButtonClickEventArgs e)
		{
			string cmdName = e.Button.Tag as string;
			if (cmdName == null || _applier == null) return;
			_applier(cmdName);
		}

		/// <summary>
		/// A button is only changed when its state differs, so the repaint this causes finds
		/// nothing more to change.
		/// </summary>
		protected override void OnInvalidated(InvalidateEventArgs e)
		{
			if (_enabler != null)
			{
				foreach (ToolBarButton b in this.Buttons)
				{
					string cmdName = b.Tag as string;
					if (cmdName == null) continue;
					bool enabled = _enabler(cmdName);
					if (b.Enabled != enabled) b.Enabled = enabled;
					bool pushed = _executing(cmdName);
					if (b.Pushed != pushed) b.Pushed = pushed;
				}
			}
			base.OnInvalidated(e);
		}
	}
}
