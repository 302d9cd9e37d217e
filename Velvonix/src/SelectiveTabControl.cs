using System;
using System.Windows.Forms;

namespace Velvonix
{
	/// <summary>
	/// Summary description for SelectiveTabControl.
	/// </summary>
	public class SelectiveTabControl : System.Windows.Forms.TabControl
	{
		public SelectiveTabControl()
		{
			InitializeComponent();
			// InitializeComponent only hooks the events. The collection must exist before a page
			// is added, or the ControlAdded handler would use a null field.
			_allTabPages = new TabPageCollection(this); // must be initialized AFTER calling InitializeComponent()
		}
		
		private void InitializeComponent()
		{
			this.ControlAdded   += new System.Windows.Forms.ControlEventHandler(this.SelectiveTabControl_ControlAdded);
			this.ControlRemoved += new System.Windows.Forms.ControlEventHandler(this.SelectiveTabControl_ControlRemoved);
		}

		/// <summary>
		/// Determines wether a TabPage is visible or not
		/// </summary>
		public bool IsVisible(TabPage tp)
		{
			return this.TabPages.Contains(tp);
		}

		/// <summary>
		/// Sets the visibility state of a single TabPage
		/// </summary>
		/// <param name="tp">The <see cref="TabPage"/> to modify</param>
		/// <param name="mustBeVisible"><b>True</b> to ensure that that <paramref name="tp"/> belongs to the <see cref="TabControl.TabPages"/> of this control, <b>False</b> otherwise.</param>
		public void SetIsVisible(TabPage tp, bool mustBeVisible)
		{
			// Returning early avoids adding a page twice or removing one that is not shown.
			if(this.IsVisible(tp)==mustBeVisible) return; // Nothing to do
			try
			{
				// While set, ControlRemoved keeps the page in _allTabPages, so a hidden page can
				// be shown again later.
				_updatingVisibility = true;
				if(mustBeVisible)
				{
					// add without modifying the _allTabPages-collection
					this.TabPages.Add(tp);
				}
				else
				{
					// remove without modifying the _allTabPages-collection
					int newSelectedIndex = this.SelectedIndex;
					// A page before the selected one is leaving, so the selection moves back by
					// one to stay on the same page. Example: selected 3, hiding page 1, selects 2.
					if(newSelectedIndex>this.TabPages.IndexOf(tp)) newSelectedIndex--;
					this.TabPages.Remove(tp);
					this.SelectedIndex = newSelectedIndex;
				}
			}
			finally
			{
				_updatingVisibility = false;
			}
		}

		private void SelectiveTabControl_ControlAdded(object sender, System.Windows.Forms.ControlEventArgs e)
		{
			if(e.Control is TabPage)
			{
				TabPage tab = (TabPage)e.Control;
				// The Contains check stops duplicates when a hidden page is added back.
				if(!_allTabPages.Contains(tab))
					_allTabPages.Add(tab);
			}
		}

		private void SelectiveTabControl_ControlRemoved(object sender, System.Windows.Forms.ControlEventArgs e)
		{
			if(e.Control is TabPage)
			{
				TabPage tab = (TabPage)e.Control;
				// Only a removal from outside SetIsVisible drops the page for good.
				if(_allTabPages.Contains(tab) && !_updatingVisibility) 
					_allTabPages.Remove(tab);
			}
		}

		private readonly TabPageCollection _allTabPages;
		private bool _updatingVisibility;
	}
}
