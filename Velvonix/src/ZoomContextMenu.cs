using System;
using System.Windows.Forms;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;

namespace Velvonix.UserControls
{
	/// <summary>
	/// Summary description for ZoomContextMenu.
	/// </summary>
	public class ZoomContextMenu : System.Windows.Forms.ContextMenu
	{
		/// <summary>
		/// Chaining to this() builds the menu before the container takes it for disposal.
		/// </summary>
		public ZoomContextMenu(System.ComponentModel.IContainer Container) : this() {
			Container.Add(this);
		}
		/// <summary>
		/// Presets must be distinct, because each becomes a dictionary key through its menu item.
		/// Order decides only the menu order.
		/// </summary>
		private readonly static float[] zoomValues = 
			{ 0.02f, 0.05f, 0.1f, 0.2f, 0.33f, 0.5f, 0.66f, 0.75f, 0.9f, 1, 1.11f, 1.25f, 1.33f, 1.5f, 2, 3.3f, 5, 10, 20, 50 };
		/// <summary>
		/// Starts at 1, so the "100 %" entry is checked until another observable is assigned.
		/// </summary>
		private PNMLUtilities.IDoubleObservable _zoom = new PNMLUtilities.DoubleObservable(1);
		private readonly IDictionary<MenuItem, double> _mi2zv = new Dictionary<MenuItem, double>();

		/// <summary>
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.Container components = null;

		public ZoomContextMenu()
		{
			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();

			myInitialize();
		}

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if (components != null) 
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
		[System.Diagnostics.DebuggerStepThrough()]
		private void InitializeComponent()
		{
			this.components = new System.ComponentModel.Container();
		}
		#endregion

		/// <summary>
		/// initializer for default context menu,
		/// which contains additional ContextMenus
		/// </summary>
		private	void myInitialize(){
			MenuItem presetTemplate = new MenuItem();
			presetTemplate.RadioCheck = true;
			presetTemplate.Text = "100 %";
			// The template item is only cloned and is never added to the menu.
			this.MenuItems.Clear();

			MenuItem mi;
			foreach(float zoomValue in zoomValues) 
			{
				mi = presetTemplate.CloneMenu();
				// Example: 1.5 gives "150 %".
				mi.Text = zoomValue*100 + " %";
				this.MenuItems.Add(mi);
				// Floats widened to double are stored, so a value set from the menu matches its
				// own entry exactly in setChecked.
				_mi2zv.Add(mi, zoomValue);
				mi.Click += new EventHandler(miZoomPreset_Click);
			}
			this.Zoom.AddObserver(new PNMLUtilities.ObserverDelegate(adjustZoom));
			setChecked();
		}

		private void setChecked() {
			foreach(MenuItem key in _mi2zv.Keys) 
			{
				// Exact equality: a zoom between presets leaves every entry unchecked.
				key.Checked = this.Zoom.Value == _mi2zv[key];
			}
		}

		/// <summary>
		/// the zoom value to adjust
		/// </summary>
		public PNMLUtilities.IDoubleObservable Zoom {
			get {
				return _zoom;
			}
			set {
				// Ignoring null and the same instance keeps the menu from registering a second
				// observer on one observable.
				if(value==null || value==_zoom) return;
				_zoom = value;
				adjustZoom();
				_zoom.AddObserver(new PNMLUtilities.ObserverDelegate(adjustZoom));
			}
		}

		/// <summary>
		/// recalculate the zoom value based on the current zoomValues into the current zoom property
		/// </summary>
		/// <remarks>useful for initial alignment of controls</remarks>
		private void adjustZoom() {
			double aZoom = this.Zoom.Value;
			double delta = Double.MaxValue;
			double zV;
			foreach(MenuItem key in _mi2zv.Keys) 
			{
				zV = _mi2zv[key];
				if (Math.Abs(zV - aZoom) < delta) 
				{
					delta = Math.Abs(zV - aZoom);
					this.Zoom.Value = aZoom;
				}
			}
			setChecked();
		}

		private void miZoomPreset_Click(object sender, EventArgs e)
		{
			MenuItem mi = (MenuItem)sender;
			// A sender that has no dictionary entry leaves the zoom unchanged.
			try {Zoom.Value = _mi2zv[mi];} 
			catch (Exception) {}
		}

		/// <summary>
		/// zoom up by the next zoom value
		/// </summary>
		public void Up() 
		{
			// Picks the smallest preset above the current zoom. At 50 or above the sentinel
			// survives and the zoom stays as it is.
			float newValue = float.MaxValue;
			foreach(float zoomValue in zoomValues) 
			{
				if(zoomValue>this.Zoom.Value && zoomValue<newValue)
					newValue = zoomValue;
			}
			if (newValue != float.MaxValue)
				this.Zoom.Value = newValue;
		}

		/// <summary>
		/// zoom down by the previous zoom value
		/// </summary>
		public void Down() 
		{
			// Picks the largest preset below the current zoom. At 0.02 or below the zoom stays as
			// it is.
			float newValue = float.MinValue;
			foreach(float zoomValue in zoomValues) 
			{
				if (zoomValue<this.Zoom.Value && zoomValue>newValue)
					newValue = zoomValue;
			}
			if (newValue != float.MinValue)
				this.Zoom.Value = newValue;
		}
	}
}
