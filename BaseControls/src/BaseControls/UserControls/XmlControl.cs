using System.ComponentModel;
using System.Windows.Forms;
using System.Text;
using System.IO;
using System.Xml;
using System.Xml.Xsl;

namespace BaseControls.UserControls {
  /// <summary>
  /// A control for Xml editing, inheriting from TextControl.
  /// </summary>
  public class XmlControl : TextControl {
    private System.ComponentModel.Container components;

    private XmlDocument _xDoc = new XmlDocument();

    public XmlControl() {
      InitializeComponent();
    }

		protected override void Dispose( bool disposing ) {
			if( disposing && components != null ) {
				components.Dispose();
			}
			base.Dispose( disposing );
		}

		[System.Diagnostics.DebuggerStepThrough]
		private void InitializeComponent() {
			// 
			// XmlControl
			// 
			this.AutoScroll = true;
			this.Name = "XmlControl";
			this.SelectedText = "";

		}

    /// <summary>
    /// The text that is being edited, as an Xml document
    /// </summary>
    public override string Text {
      get {
        return base.Text;
      }
      // Setting Text reparses into the document and updates the displayed text;
      // malformed XML throws from LoadXml. A null resolver stops external DTDs and entities from
      // being fetched.
      set {
        _xDoc = new XmlDocument();
        _xDoc.XmlResolver = null;
        _xDoc.LoadXml(value);
        base.Text = value;
      }
    }


    private string textFromXml {
      get {
        StringBuilder sb = new StringBuilder();
        XmlTextWriter xw = new XmlTextWriter(new StringWriter(sb));
        xw.Formatting = System.Xml.Formatting.Indented;
        _xDoc.WriteContentTo(xw);
        xw.Close();
        return sb.ToString();
      }
    }


    /// <summary>
    /// The text is being edited, as an Xml document.
    /// </summary>
    public XmlDocument Document {
      get {
        // A deep copy is returned so callers cannot change the edited document without going
        // through the setter.
        if (base.Text != this.textFromXml) {
          XmlDocument doc = new XmlDocument();
          doc.XmlResolver = null;
          doc.LoadXml(base.Text);
          _xDoc = doc;
        }
        return (XmlDocument)_xDoc.CloneNode(true);
      }
      set {
        _xDoc = (XmlDocument)value.CloneNode(true);
        // The displayed text is rebuilt from the document as indented XML.
        base.Text = this.textFromXml;
      }
    }

  }
}
