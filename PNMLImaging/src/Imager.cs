using System;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Drawing.Imaging;

using PNML;

namespace PNMLImaging
{
	/// <summary>
	/// Renders the content of a net into an image, as a Petri net or as a UML activity diagram.
	/// </summary>
	public sealed class Imager
	{
		private Imager(){}

		/// <summary>
		/// The part of the net that is drawn: its content with a margin of one node size, so
		/// labels and shadows at the edges stay in the picture.
		/// </summary>
		private static Rectangle boxOf(IPNMLNet net)
		{
			return net.ContentAsSelection.BoundingBoxMargined;
		}

		private static Size sizeOf(Rectangle box, float scale)
		{
			return new Size(Math.Max(1, Convert.ToInt32(box.Width * scale)),
			                Math.Max(1, Convert.ToInt32(box.Height * scale)));
		}

		/// <summary>
		/// Draws the net on g, its box moved to the origin and scaled, on a white ground.
		/// </summary>
		private static void drawNet(Graphics g, IPNMLNet net, Rectangle box, bool asUmlAd, float scale)
		{
			g.SmoothingMode = SmoothingMode.AntiAlias;
			g.Clear(Color.White);
			g.ScaleTransform(scale, scale);
			g.TranslateTransform(-box.Left, -box.Top);
			GdiPlusCanvas canvas = new GdiPlusCanvas();
			canvas.Graphics = g;
			visitEPNMLAndDraw painter = asUmlAd
				? (visitEPNMLAndDraw) new visitEPNMLAndDrawUMLActivityDiagram(canvas)
				: (visitEPNMLAndDraw) new visitEPNMLAndDrawPetrinet(canvas);
			painter.visitNet(net);
		}

		/// <summary>
		/// A bitmap of the net at the given scale (1f is one pixel per unit).
		/// </summary>
		public static Bitmap BitmapWithNet(IPNMLNet net, bool asUmlAd, float scale)
		{
			Rectangle box = boxOf(net);
			Bitmap bm = new Bitmap(sizeOf(box, scale).Width, sizeOf(box, scale).Height);
			using (Graphics g = Graphics.FromImage(bm))
				drawNet(g, net, box, asUmlAd, scale);
			return bm;
		}

		/// <summary>
		/// An enhanced metafile of the net at the given scale, recorded against the screen as
		/// reference device. Null where no metafile can be recorded.
		/// </summary>
		public static Metafile MetaFileWithNet(IPNMLNet net, bool asUmlAd, float scale)
		{
			Rectangle box = boxOf(net);
			Size size = sizeOf(box, scale);
			Metafile mf;
			try
			{
				using (Graphics grf = Graphics.FromHwnd(IntPtr.Zero))
				{
					IntPtr hdc = grf.GetHdc();
					try
					{
						mf = new Metafile(hdc, new Rectangle(Point.Empty, size), MetafileFrameUnit.Pixel, EmfType.EmfPlusDual);
					}
					finally
					{
						grf.ReleaseHdc(hdc);
					}
				}
			}
			catch (Exception)
			{
				return null;
			}
			using (Graphics g = Graphics.FromImage(mf))
				drawNet(g, net, box, asUmlAd, scale);
			return mf;
		}
	}
}
