using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;


namespace BaseControls {
  /// <summary>
  /// This is aTextBox acting as a DoubleBox, working with double values.  Colors may be corrected to indicate differences between the actual value, and the
  /// Corrected value.  The conversion from Actual value to Corrected value is defined by a delegate Double2DoubleDelegate.
  /// 
  /// If the Text property is edited by the user, the Actual value will follow as soon as he is entering a valid double.
  /// </summary>
  public class CorrectingDoubleTextBox : System.Windows.Forms.TextBox {
    private System.ComponentModel.Container components;

    public CorrectingDoubleTextBox() {
      _corrector = new Double2DoubleDelegate(doubleIdentity);
      InitializeComponent();
    }

		protected override void Dispose( bool disposing )
		{
			if( disposing && components != null )
			{
				components.Dispose();
			}
			base.Dispose( disposing );
		}

		[System.Diagnostics.DebuggerStepThrough]
		private void InitializeComponent() {
			this.TextChanged+=new System.EventHandler(this.me_TextChanged);
		}


    public delegate double Double2DoubleDelegate(double x);


    private double _actualValue;
    /// <summary>
    /// Actual value shown by the control
    /// </summary>
    public double Value {
      get { return _actualValue; }
      set {
        _actualValue = value;
        // Setting Value also raises TextChanged, which leaves _actualValue as it is because the
        // text already matches the formatted value.
        this.Text = _actualValue.ToString(CorrectingDoubleTextBox.DoubleFormat);
      }
    }


    private Double2DoubleDelegate _corrector;
    /// <summary>
    /// The actual value, corrected with the corrector delegate.
    /// </summary>
    public double CorrectedValue {
      // With no corrector set, the identity delegate makes the corrected value equal the actual
      // value.
      get { return _corrector(_actualValue); }
    }


    public void SetCorrected(Double2DoubleDelegate d2dd) {
      if (d2dd == null) {
        _corrector = new Double2DoubleDelegate(doubleIdentity);
      } else {
        _corrector = d2dd;
      }
      markValidity();
    }


    private double doubleIdentity(double x) {
      return x;
    }


    /// <summary>
    /// format string used in conversions, using Convert.ToDouble(this.Text).ToString(doubleFormat);
    /// </summary>
    public static string DoubleFormat {
      get { return _doubleFormat; }
      set { _doubleFormat = value; }
    }
    private static string _doubleFormat = "#######0.##";


    /// <summary>
    ///  True iff _actualValue == CorrectedValue, both as a string with DoubleFormat influence, and a double value Math.Abs &lt;1e-9;
    /// </summary>
    public bool IsValid {
      get {
        if (this.Text=="") {
          return false;
        }
        try {
          // The text and the actual value must format the same way, so 1.234 and 1.23 both count
          // as 1.23 under "#######0.##", and the corrector may move the value by less than 1e-9.
          return (Convert.ToDouble(this.Text).ToString(CorrectingDoubleTextBox.DoubleFormat) == _actualValue.ToString(CorrectingDoubleTextBox.DoubleFormat) && (Math.Abs(_actualValue - this.CorrectedValue) < 1e-9));
        } catch (Exception) {
          return false;
        }
      }
    }


    private void markValidity() {
      if (this.IsValid) {
        this.ResetForeColor();
      } else {
        this.ForeColor = Color.Red;
      }
    }


    private void me_TextChanged(object sender, System.EventArgs e) {
      try {
        double d = Convert.ToDouble(this.Text); // By Design- allows incomplete values (d..ddde+) which we interpret as d..ddd
        // User text is compared with the formatted value so that reformatted equal text such as
        // "1.50" versus "1.5" still updates the value, while text set through Value leaves it
        // unchanged.
        if (_actualValue.ToString(CorrectingDoubleTextBox.DoubleFormat)!=this.Text) {
          _actualValue = d;
        }
      } catch (Exception) {}
      this.markValidity();
    }
  }
}
