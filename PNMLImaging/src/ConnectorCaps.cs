/*
 * Draws a connector end marker in the canvas's current coordinates, picking by cap type a filled
 * arrow, a filled circle, or an arrow followed by an outlined circle, all in the style's colour.
 */
using System.Drawing;

namespace PNMLImaging
{
	public sealed class ConnectorCaps
	{
		public ConnectorCaps()
		{
		}

		public static void Draw(ConnectorCapType type, GdiPlusCanvas g, ConnectorStyle cs)
		{
			switch (type)
			{
				// NoCap and any unmatched value draw nothing.
				case ConnectorCapType.NoCap:
					break;

				case ConnectorCapType.ArrowCap:
					DrawArrow(g, cs);
					break;

				case ConnectorCapType.CircleCap:
					DrawCircle(g, cs);
					break;

				case ConnectorCapType.ArrowCircleCap:
					DrawArrowCircle(g, cs);
					break;
			}
		}

		/// <summary>
		/// The tip sits at x = -0.5 and the base spans y -5 to 5 at x = 9.5.
		/// </summary>
		private static void DrawArrow(GdiPlusCanvas g, ConnectorStyle cs)
		{
			// Hard coded 10x10 arrow
			PointF[] points = new PointF[]
					{new PointF(-0.5f, 0.0f),
					 new PointF(9.5f, -5.0f),
					 new PointF(9.5f,  5.0f)};

			g.DrawFilledPolygon(cs.Color, points);
		}

		private static void DrawCircle(GdiPlusCanvas g, ConnectorStyle cs)
		{
			g.DrawFilledEllipse(cs.Color, -0.5f, -4f, 8f, 8f);
		}

		private static void DrawArrowCircle(GdiPlusCanvas g, ConnectorStyle cs)
		{
			DrawArrow(g, cs);
			// Starting at x = 11 leaves a gap past the arrow's base at 9.5.
			g.DrawEllipse(cs, 11, -4, 8, 8);
		}
	}
}
