using System.Drawing;

namespace PNMLImaging
{
	/// <summary>
	/// An instance of ConnectorStyle contains all the information necessary to stroke a
	/// connector arc. It does not actually draw anything.
	/// </summary>
	public class ConnectorStyle
	{
		/// <summary>
		/// Starts at one so a width exists before any constructor sets it.
		/// </summary>
		private int				_lineWidth = 1;
		private LineStyleType	_lineStyle;
		private System.Drawing.Color			_color;
		private ConnectorCapType _beginCap;
		private ConnectorCapType _endCap;

		/// <summary>
		/// Caps stay at the enum default until set through BeginCap or EndCap.
		/// </summary>
		public ConnectorStyle(Color c)
		{
			initConnectorStyles(c, 1, LineStyleType.Solid);
		}

		public ConnectorStyle(Color c, int lw)
		{
			initConnectorStyles(c, lw, LineStyleType.Solid);
		}

		public ConnectorStyle(Color c, int lw, LineStyleType ls)
		{
			initConnectorStyles(c, lw, ls);
		}

		private void initConnectorStyles(Color c, int lw, LineStyleType ls)
		{
			// Each constructor routes through here, so every instance gets a color, line style and
			// width.
			Color = c;
			LineStyle = ls;
			LineWidth = lw;
		}

		public int LineWidth
		{
			get{return _lineWidth;}
			set{_lineWidth = value;}
		}

		public LineStyleType LineStyle
		{
			get{return _lineStyle;}
			set{_lineStyle = value;}
		}

		public Color Color
		{
			get{return _color;}
			set{_color = value;}
		}

		public ConnectorCapType BeginCap
		{
			get{return _beginCap;}
			set{_beginCap = value;}
		}

		public ConnectorCapType EndCap
		{
			get{return _endCap;}
			set{_endCap = value;}
		}
		
		/// <summary>
		/// Make a copy of this + internal allocations.
		/// </summary>
		public ConnectorStyle Clone()
		{
			ConnectorStyle cs;
			cs = new ConnectorStyle(Color, LineWidth, LineStyle);
			cs.BeginCap = BeginCap;
			cs.EndCap = EndCap;
			return cs;
		}
	}
}
