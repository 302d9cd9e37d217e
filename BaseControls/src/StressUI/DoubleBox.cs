/*
 * A text box holding a double that is kept within MinValue..MaxValue (0 to 1 by default). Value
 * parses Text using the current culture. It falls back to DefaultValue when Text is empty or
 * cannot be parsed. The setter clamps the value and writes it back as text. Losing focus reassigns
 * Value to itself, so typed text gets clamped and unparsable text becomes the clamped
 * DefaultValue.
 */
using System;
using System.ComponentModel;
using System.Windows.Forms;

namespace StressUI {
  public class DoubleBox : System.Windows.Forms.TextBox {
    private System.ComponentModel.Container components;

    public DoubleBox() {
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
      this.LostFocus+=new System.EventHandler(this.DoubleBox_LostFocus);
    }
    private void myInitialize() {
    }

    private double _defaultValue = 0.0f;
    public double DefaultValue {
      get { return _defaultValue; }
      set { _defaultValue = value; }
    }


    private double _minValue = 0.0f;
    public double MinValue {
      get {
        return _minValue;
      }
      set {
        // MinValue cannot exceed MaxValue. With range 0..1, setting 2 gives MinValue 1, and the
        // current value is raised to 1.
        _minValue = Math.Min(this.MaxValue, value);
        this.Value = Math.Max(this.Value, this.MinValue);
      }
    }


    private double _maxValue = 1.0f;
    public double MaxValue {
      get {
        return _maxValue;
      }
      set {
        _maxValue = Math.Max(this.MinValue, value);
        this.Value = Math.Min(this.Value, this.MaxValue);
      }
    }


    public double Value {
      get {
        if (this.Text=="") {
          return DefaultValue;
        }
        try {
          return Convert.ToDouble(this.Text);
        } catch (Exception) {
          return DefaultValue;
        }
      }
      set {
        // With range 0..1, setting 1.5 writes "1".
        this.Text = Convert.ToString(Math.Max(this.MinValue, Math.Min(this.MaxValue, value)));
      }
    }

    private void DoubleBox_LostFocus(object sender, EventArgs e) {
      this.Value = this.Value;//MinValue/MaxValue correct on the fly anyway.
    }

  }
}
