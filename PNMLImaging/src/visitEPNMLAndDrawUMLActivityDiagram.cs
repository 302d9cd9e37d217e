/*
 * Draws a Petri net as a UML activity diagram by overriding the visits of the base drawing
 * visitor. visitNet first scans the net's transitions and pages to grow maxBlockSize, then visits
 * each element to draw it, and only then draws the names, so every name is painted after all
 * shapes. Places and ports become filled dots, and end places get an extra ring. XOR transitions
 * become diamonds, transitions with one input and one output become rounded blocks, and other
 * transitions become bars turned toward their arcs. After each node is drawn its arc attachment
 * points are recorded; for bars they are spread along the bar's faces.
 */
using System;
using System.Drawing;
using System.Collections;
using System.Drawing.Drawing2D;
using PNML;
using PNML.Collections;

namespace PNMLImaging
{

	public class visitEPNMLAndDrawUMLActivityDiagram : visitEPNMLAndDraw
	{
		public visitEPNMLAndDrawUMLActivityDiagram(GdiPlusCanvas g) : base(g) {}
		
		protected static Color barColor = Color.Black;
		/// <summary>
		/// In its own frame a bar is 8 wide and 40 tall, so at rotation 0 it stands upright across
		/// a left-to-right flow.
		/// </summary>
		protected static Size barSize = new Size(8, 40);
		protected static Size endPlaceSize = new Size(26, 26);
		protected static Size startPlaceSize = new Size(16, 16);

		/// <summary>
		/// Stays 0x0 (IsEmpty) until visitNet grows it, and while it is empty NodeSize falls back
		/// to each process's own blockSize estimate.
		/// </summary>
		protected Size maxBlockSize = new Size(0, 0);

		/// <summary>
		/// Hides places that only pass a flow through, and hides stores along with their arcs;
		/// anything that passes these tests still goes through the base visibility check.
		/// </summary>
		protected override bool IsVisible(PNMLElement elem)
		{
			if (elem is PNMLRefOrPlace)
			{
				PNMLRefOrPlace refPlace = (PNMLRefOrPlace) elem;
				// exclude "dangling" places &  stores
				if ((refPlace.InputArcsWithVirtual.IsSingleton) && (refPlace.OutputArcsWithVirtual.IsSingleton))
					return false;
				if (refPlace.MyPlace.IsStore)
					return false;
			}
			else if (elem is IPNMLPlaceArc)
			{
				IPNMLPlaceArc arc = (IPNMLPlaceArc) elem;
				// arc dangling to a store
				if (arc.placeNode.MyPlace.IsStore)
					return false;
			}
			return base.IsVisible(elem);
		}

		protected override Size NodeSize(PNMLNode node)
		{
			if (node is PNMLProcess)
			{
				PNMLProcess pnmlProcess = (PNMLProcess) node;
				// XOR and block nodes share maxBlockSize once visitNet has run, so all of them end
				// up the same size.
				if (isXOR(pnmlProcess) || isBlock(pnmlProcess))
					return (maxBlockSize.IsEmpty ? blockSize(pnmlProcess) : maxBlockSize);
				return barSize;
			}
			if (node is PNMLRefOrPlace)
			{
				PNMLRefOrPlace place = node as PNMLRefOrPlace;
				// A place reports its 26x26 ring size only when it is an end place; every other
				// place reports the 16x16 dot size.
				return (isEndPlace(place)? endPlaceSize : startPlaceSize);
			}
			return base.NodeSize(node);
		}

		/// <summary>
		/// A plain place is an end place when its postset is empty; a reference place is one when
		/// its ArcType is "outflow"; any other kind returns false.
		/// </summary>
		private static bool isEndPlace (PNMLRefOrPlace place)
		{
			if (place is PNMLPlace)
				return ((PNMLPlace)(place as PNMLPlace)).Postset.IsEmpty;

			var refPlace = place as PNMLReferencePlace;
			return (refPlace != null && refPlace.ArcType == "outflow");
		}

		private static bool isXOR(PNMLProcess process) {
			return (process is PNMLTransition) && (( PNMLTransition)process).IsXor;
		}

		/// <summary>
		/// A transition that is XOR is never a block, even if it has exactly one input and one
		/// output arc.
		/// </summary>
		private static bool isBlock(PNMLProcess process) {
			return (!isXOR(process)) && process.InputArcsWithVirtual.IsSingleton && process.OutputArcsWithVirtual.IsSingleton;
		}

		public override void visitNet(IPNMLNet net)
		{
			// we only need to determine the max size e.g. to avoid overlaps of variable text
			foreach (PNMLTransition transition in net.trans)
			{
				Size size = blockSize(transition);
				if (size.Width > maxBlockSize.Width)
					maxBlockSize.Width = size.Width;
				if (size.Height > maxBlockSize.Height)
					maxBlockSize.Height = size.Height;
			}
			
			foreach (PNMLPage page in net.page)
			{
				Size size = blockSize(page);
				if (size.Width > maxBlockSize.Width)
					maxBlockSize.Width = size.Width;
				if (size.Height > maxBlockSize.Height)
					maxBlockSize.Height = size.Height;
			}

			foreach (PNMLElement element in net.ReferredThenRefsWithVirtual)
				element.Accept(this);						// default strategy to draw nodes and arcs
			// Names are drawn in a second pass, after every node and arc has been drawn.
			foreach (PNMLElement element in net.ReferredThenRefsWithVirtual)
				DrawName(element);
		}

		// estimate block size
		private Size blockSize(PNMLProcess process)
		{
			// The name is measured with a wrap width of 60, padded by 10x8 and held to at least
			// 75x20; a 40x14 name gives 50x22, which is raised to 75x22.
			if (isXOR(process) || isBlock(process))
			{
				SizeF size = Canvas.MeasureString(Features.NameToDisplay(process), RegularFont, 60);
				size.Width += 10; size.Height += 8;
				if (size.Width < 75) size.Width = 75;
				if (size.Height < 20) size.Height = 20;
				return size.ToSize();
			}
			return new Size(75, 20);
		}

		public override void visitPlace(PNMLPlace place)
		{
			visitRefOrPlace(place);
		}

		public override void visitReferencePlace(PNMLReferencePlace refplace)
		{
			visitRefOrPlace(refplace);
		}

		public void visitRefOrPlace(PNMLRefOrPlace place)
		{
			if (!IsVisible(place))
				return;
			// The width and height are halved with integer division, so the 16x16 dot spans from
			// cX-8 to cX+8.
			Point p1 = new Point(place.cX - Convert.ToInt32(startPlaceSize.Width / 2), place.cY - Convert.ToInt32(startPlaceSize.Height / 2));
			Canvas.DrawFilledEllipse(Color.Black, new Rectangle(p1, startPlaceSize));
			// An end place keeps the filled dot and adds a 26x26 outline around it, like an
			// activity final node.
			if (isEndPlace(place))
			{
				Point p2 = new Point(place.cX - Convert.ToInt32(endPlaceSize.Width / 2), place.cY - Convert.ToInt32(endPlaceSize.Height / 2));
				Canvas.DrawEllipse(Canvas.DefaultConnectorStyle, new Rectangle(p2, endPlaceSize));
			}
			rememberAttachmentPoints(place);	// bounding rectangles are needed for arc end-points
		}

		public override void visitTransition(PNMLTransition trans)
		{
			visitProcess(trans);
		}

		public override void visitPage(PNMLPage page)
		{
			visitProcess(page);
		}

		/// <summary>
		/// A port is drawn like a start place, with no end-ring check.
		/// </summary>
		public override void visitPort(PNMLPort page)
		{
			if (!IsVisible(page))
				return;
			Point p1 = new Point(page.cX - Convert.ToInt32(startPlaceSize.Width / 2), page.cY - Convert.ToInt32(startPlaceSize.Height / 2));
			Canvas.DrawFilledEllipse(Color.Black, new Rectangle(p1, startPlaceSize));
			rememberAttachmentPoints(page);	// bounding rectangles are needed for arc end-points
		}

		protected override void DrawNodeName(PNMLNode node)
		{
			if ((node is PNMLProcess))
			{
				PNMLProcess process = (PNMLProcess)node;
				if (isXOR(process) || isBlock(process))
				{
					drawNodeNameInCenter(process);
					return;
				}
			}
			base.DrawNodeName(node);
		}

		private void drawNodeNameInCenter(PNMLNode node)
		{
			// The name is measured with a wrap width of 80 and centered on the node; blockSize
			// measures with a width of 60.
			SizeF size = Canvas.MeasureString(Features.NameToDisplay(node), RegularFont, 80);
			StringFormat format = new StringFormat();
			format.Alignment = StringAlignment.Near;
			Canvas.DrawStringWithRectangle(RegularFont, new RectangleF(node.cX - size.Width / 2, node.cY - size.Height / 2, size.Width, size.Height),
				Features.NameToDisplay(node), Color.Black, format);
		}

		// Main transition drawing methode.
		public void visitProcess(PNMLProcess process)
		{
			Size nodeSize = NodeSize(process);
			// The width and height are halved as integers before being converted, so a width of 75
			// gives a halfx of 37.
			float halfx = Convert.ToSingle(nodeSize.Width / 2);
			float halfy = Convert.ToSingle(NodeSize(process).Height / 2);
			// An XOR transition is drawn as a diamond whose corners sit at the midpoints of the
			// node's four sides.
			if (isXOR(process))
			{
				PointF Pnorth = new PointF(process.cX, process.cY - halfy);
				PointF Peast = new PointF(process.cX + halfx, process.cY);
				PointF Psouth = new PointF(process.cX, process.cY + halfy);
				PointF Pwest = new PointF(process.cX - halfx, process.cY);
				GraphicsPath path = new GraphicsPath();
				path.AddLine(Pnorth, Peast);
				path.AddLine(Peast, Psouth);
				path.AddLine(Psouth, Pwest);
				path.AddLine(Pwest, Pnorth);
				Region rgn = new Region(new RectangleF(process.cX - halfx, process.cY - halfy, process.cX + halfx,process.cY +halfy));
				rgn.Intersect(path);
				Canvas.FillRegion(fillToUse(process), rgn);
				rememberAttachmentPoints(process);
			}
			else if (isBlock(process))
			{
				// A block is sized from maxBlockSize directly, with a corner radius of 15, and is
				// filled first and then outlined.
				Rectangle rect = new Rectangle(process.cX - Convert.ToInt32(maxBlockSize.Width / 2), process.cY - Convert.ToInt32(maxBlockSize.Height / 2), maxBlockSize.Width, maxBlockSize.Height);
				Canvas.DrawFilledRoundRect(fillToUse(process), rect, 15);
				Canvas.DrawRoundRect(Canvas.DefaultConnectorStyle, rect, 15);
				rememberAttachmentPoints(process);
			}
			else
			{
				// A bar's direction comes from the mean of the adjacent points of its outgoing
				// arcs and the mean of those of its incoming arcs.
				Point pSources = Point.Empty;
				Point pTargets = Point.Empty;
				int countSources = 0;
				int countTargets = 0;
				foreach (PNMLArc arc in process.ConnectingArcsWithVirtual)
				{
					if (arc.sourceNode == process)
					{
						Point p = arc.SourceAdjacentPoint;
						pSources.Offset(p.X, p.Y);
						countSources++;
					}
					else
					{
						Point p = arc.TargetAdjacentPoint;
						pTargets.Offset(p.X, p.Y);
						countTargets++;
					}
				}

				// When a side has no arcs, its mean falls back to the node center; with no arcs at
				// all the direction is (0,0), Atan2 gives 0, and the bar stays upright.
				Point pSource = (countSources == 0) ? new Point(process.cX, process.cY) : new Point(Convert.ToInt32(pSources.X / countSources), Convert.ToInt32(pSources.Y / countSources));
				Point pTarget = (countTargets == 0) ? new Point(process.cX, process.cY) : new Point(Convert.ToInt32(pTargets.X / countTargets), Convert.ToInt32(pTargets.Y / countTargets));
				Point pDirection = new Point(pTarget.X - pSource.X, pTarget.Y - pSource.Y);
				float angle = Convert.ToSingle(Math.Atan2(pDirection.Y, pDirection.X) * 180 / Math.PI);
				// Convert.ToInt32 rounds to the nearest whole number, so 30° becomes 45° (30/45 =
				// 0.67 rounds to 1) and 20° becomes 0°.
				angle = Convert.ToInt32(angle / 45) * 45; // orient to multiple 45 deg

				Matrix barCenterTransform = new Matrix();
				barCenterTransform.Translate(process.cX, process.cY);
				barCenterTransform.Rotate(angle);
				// The container saves the canvas state; multiplying the bar transform onto the
				// current transform moves the origin to the node center and rotates it, and
				// EndContainer restores the state afterwards.
				GraphicsContainer state = Canvas.BeginContainer();
				Matrix rotated = Canvas.Transform;
				rotated.Multiply(barCenterTransform);
				Canvas.Transform = rotated;
				// The rectangle is given in the bar's local frame, centered on the origin.
				Canvas.DrawFilledRectangle(barColor, -halfx, -halfy, 2 * halfx, 2 * halfy);
				Canvas.EndContainer(state);
				rememberBarAttachmentPoints(process, barCenterTransform);
			}
		}
		/// <param name="process">the bar</param>
		/// <param name="barCenterTransform">gives the bar's framing measures</param>
		private void rememberBarAttachmentPoints(PNMLProcess process, Matrix barCenterTransform)
		{
			#region Prepare transformation
			// The inverse maps arc points back into the bar's frame, where x runs across the bar
			// and y runs along it.
			Matrix inverseBarCenterTransform = barCenterTransform.Clone();
			inverseBarCenterTransform.Invert();

			var transformed = new Transformed(inverseBarCenterTransform);
			PNMLArcMeasureDelegate lowerSourceByAngle = transformed.RelativeAngleOfSourceAdjacentPoint;
			PNMLArcMeasureDelegate upperSourceByAngle = transformed.InvertedRelativeAngleOfSourceAdjacentPoint;
			PNMLArcMeasureDelegate lowerTargetByAngle = transformed.RelativeAngleOfTargetAdjacentPoint;
			PNMLArcMeasureDelegate upperTargetByAngle = transformed.InvertedRelativeAngleOfTargetAdjacentPoint;
			#endregion

			#region Find extreme points of bar
			Size nodeSize = NodeSize(process);
			int halfWidth = Convert.ToInt32(nodeSize.Width / 2);
			Size nodeSize1 = NodeSize(process);
			int halfHeight = Convert.ToInt32(nodeSize1.Height / 2);
			// These are the two ends of the bar's long axis, mapped to canvas coordinates.
			Point[] points = new[]{
				new Point(0, -halfHeight),
				new Point( 0, halfHeight)
			};
			barCenterTransform.TransformPoints(points);
			Point west = points[0];
			Point east = points[1];
			#endregion

			#region  build arcs queues
			ArrayList lowerArcs = new ArrayList();
			ArrayList upperArcs = new ArrayList();
			foreach (PNMLArc arc in process.ConnectingArcsWithVirtual)
			{
				if (!IsVisible(arc))
					continue;

				if (arc.sourceNode == process)
				{
					// An angle within ±60° of +x goes to the +x face, and one of 120° or more in
					// magnitude goes to the -x face. Angles strictly between 60° and 120° attach
					// at the +y end, and those strictly between -60° and -120° attach at the -y
					// end.
					var lowerSource = lowerSourceByAngle(arc);
					if (lowerSource>=-60 && lowerSource<= 60)
						upperArcs.Add(new MeasuredArc(arc, lowerSourceByAngle));
					else if (lowerSource > 60 && lowerSource < 120)
						SetSourceAttachmentPoint(arc, east);
					else  if (lowerSource < -60 && lowerSource > -120)
						SetSourceAttachmentPoint(arc, west);
					else
						lowerArcs.Add(new MeasuredArc(arc, upperSourceByAngle));
				}
				else
				{
					var lowerTarget = lowerTargetByAngle(arc);
					if (lowerTarget >= -60 && lowerTarget <= 60)
						upperArcs.Add(new MeasuredArc(arc, lowerTargetByAngle));
					else if (lowerTarget > 60 && lowerTarget < 120)
						SetTargetAttachmentPoint(arc, east);
					else if (lowerTarget < -60 && lowerTarget > -120)
						SetTargetAttachmentPoint(arc, west);
					else
						lowerArcs.Add(new MeasuredArc(arc, upperTargetByAngle));
				}
			}
			#endregion

			#region Order the queues and assign attachment points

			// The arcs are spread evenly down the -x face at the centers of equal slots; with
			// halfHeight 20 and two arcs the step is 20 and the offsets are -10 and +10.
			if (lowerArcs.Count > 0)
			{
				lowerArcs.Sort();
				Point[] attachments = new Point[lowerArcs.Count + 1];
				float stepY = halfHeight * 2f / lowerArcs.Count;
				for (int y = 0; y <= lowerArcs.Count - 1; y++)
					attachments[y] = new Point(-halfWidth, -halfHeight + Convert.ToInt32((stepY * (y + 0.5))));
				barCenterTransform.TransformPoints(attachments);
				int i = 0;
				foreach (MeasuredArc node in lowerArcs)
				{
					if (node.Arc.sourceNode == process)
						SetSourceAttachmentPoint(node.Arc, attachments[i]);
					else
						SetTargetAttachmentPoint(node.Arc, attachments[i]);
					i ++;
				}
			}

			// The +x face is filled in the opposite order, from +y toward -y, so the descending
			// sort puts the arcs with larger angles nearer the +y end and keeps them from
			// crossing.
			if (upperArcs.Count > 0)
			{
				upperArcs.Sort();
				Point[] attachments = new Point[upperArcs.Count + 1];
				float stepY = halfHeight * 2f / upperArcs.Count;
				for (int y = 0; y <= upperArcs.Count - 1; y++)
					attachments[y] = new Point(halfWidth, halfHeight - Convert.ToInt32((stepY * (y + 0.5))));
				barCenterTransform.TransformPoints(attachments);
				int i = 0;
				foreach (MeasuredArc node in upperArcs)
				{
					if (node.Arc.sourceNode == process)
						SetSourceAttachmentPoint(node.Arc, attachments[i]);
					else
						SetTargetAttachmentPoint(node.Arc, attachments[i]);
					i ++;
				}
			}

			#endregion
		}

		/// <summary>
		/// Measures an arc's adjacent point as an angle in degrees, in the bar's frame given by the
		/// inverse transform.
		/// </summary>
		private class Transformed
		{
			private readonly Matrix _transform;
			public Transformed(Matrix transform)
			{
				_transform = transform;
			}

			public double RelativeAngleOfSourceAdjacentPoint(PNMLArc arc)
			{
				Point[] points = new[] { arc.SourceAdjacentPoint };
				_transform.TransformPoints(points);
				return (Math.Atan2(points[0].Y, points[0].X) * 180 / Math.PI);
			}

			/// <summary>
			/// Flips the angle so that it is measured from -x: 150° becomes -30°, -150° becomes
			/// 30°, and 0 stays 0 because Math.Sign(0) is 0.
			/// </summary>
			public double InvertedRelativeAngleOfSourceAdjacentPoint(PNMLArc arc)
			{
				double angle = RelativeAngleOfSourceAdjacentPoint(arc);
				return angle - 180 * Math.Sign(angle);
			}

			public double RelativeAngleOfTargetAdjacentPoint(PNMLArc arc)
			{
				Point[] points = new[] { arc.TargetAdjacentPoint };
				_transform.TransformPoints(points);
				return (Math.Atan2(points[0].Y, points[0].X) * 180 / Math.PI);
			}
			public double InvertedRelativeAngleOfTargetAdjacentPoint(PNMLArc arc)
			{
				double angle = RelativeAngleOfTargetAdjacentPoint(arc);
				return angle - 180 * Math.Sign(angle);
			}
		}


		/// <summary>
		/// Pairs an arc with the measure used to order it within a face queue.
		/// </summary>
		private class MeasuredArc : IComparable
		{
			private readonly PNMLArc _arc;
			private readonly PNMLArcMeasureDelegate _measure;

			public PNMLArc Arc
			{
				get { return _arc; }
			}

			public MeasuredArc(PNMLArc arc, PNMLArcMeasureDelegate measure)
			{
				_arc = arc;
				_measure = measure;
			}

			public int CompareTo(object obj)
			{
				// Subtracts this object's own measure from the other arc's measure, so larger
				// measures sort first; objects that are not MeasuredArc compare as equal.
				return (obj is MeasuredArc ? Math.Sign(_measure(((MeasuredArc)obj).Arc) - _measure(Arc)) : 0);
			}
		}

		/// <summary>
		/// Returns an angle in degrees for an arc.
		/// </summary>
		private delegate double PNMLArcMeasureDelegate(PNMLArc arc);

	}
}
