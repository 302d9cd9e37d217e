/*
 * Draws Petri net elements (places, store places, reference places, transitions, pages and ports)
 * onto a GdiPlusCanvas by overriding the visit methods of visitEPNMLAndDraw. Each visit method
 * returns at once if IsVisible is false, takes its outline style from StyleToUse and its fill from
 * fillToUse, and draws a light gray shadow 3 px right and down when Features.DrawShadows is on.
 * The shadow is drawn first so the filled shape covers all but its offset edge. The method then
 * fills and outlines the shape and adds overlays such as a letter, a magnifier or tokens. Tokens
 * come from the element's marking and are drawn as dots in fixed patterns for one to nine, or as a
 * number otherwise.
 */
using System;
using System.Linq;

namespace PNMLImaging
{
    public class visitEPNMLAndDrawPetrinet : visitEPNMLAndDraw
    {
        protected static int tokenRadius = 2;
        protected static double minAngle = 25;
        protected static double maxAngle = 65;

        /// <summary>
        /// A new Size(3, 3) is built on every read; all shadows use this same offset.
        /// </summary>
        protected static System.Drawing.Size shadowOffset { get { return new System.Drawing.Size(3, 3); } }
        protected static System.Drawing.Color shadowFill { get { return System.Drawing.Color.LightGray; } }

        /// <summary>
        /// Shared by the first drawCenteredString overload; its alignment is set again on every
        /// call.
        /// </summary>
        private readonly System.Drawing.StringFormat drawCenteredString_centered = new System.Drawing.StringFormat();
        #region constructors

        public visitEPNMLAndDrawPetrinet(GdiPlusCanvas g)
            : base(g)
        { }

        public visitEPNMLAndDrawPetrinet(GdiPlusCanvas g, System.Drawing.Color selectionColor)
            : base(g, selectionColor)
        {
        }


        #endregion

        public override void visitPlace(PNML.PNMLPlace place)
        {
            if (!IsVisible(place)) { return; }
            System.Drawing.Rectangle rect = new System.Drawing.Rectangle(place.Left, place.Top, place.Width, place.Height);

            ConnectorStyle style = StyleToUse(place);
            System.Drawing.Color fillColor = fillToUse(place);

            if (place.IsStore)
            {
                // Integer division sizes the cylinder caps: a width of 30 gives endsOffset 5, so
                // each cap ellipse is 10 high and the body rectangle spans from Y+5 with height
                // Height-10.
                int endsOffset = System.Convert.ToInt32(rect.Width / 6);
                if (Features.DrawShadows.Value)
                {
                    // The shadow repeats the cylinder's three parts (bottom pie, body, top
                    // ellipse), each shifted by shadowOffset.
                    Canvas.DrawFilledPie(shadowFill,
                        rect.X + shadowOffset.Width,
                        rect.Y - 1 + rect.Height - 2 * endsOffset + shadowOffset.Height,
                        rect.Width, 2 * endsOffset, 0f, 180);
                    Canvas.DrawFilledRectangle(shadowFill,
                        rect.X + shadowOffset.Width,
                        rect.Y + endsOffset  + shadowOffset.Height,
                        rect.Width,
                        rect.Height - 2 * endsOffset);
                    Canvas.DrawFilledEllipse(shadowFill,
                        rect.X + shadowOffset.Width, rect.Y + shadowOffset.Height,
                        rect.Width, 2 * endsOffset);
                }
                // The bottom cap is a pie with start 0 and sweep 180 whose box sits at the foot of
                // rect, raised by one pixel.
                Canvas.DrawFilledPie(fillColor,
                    rect.X, rect.Y - 1 + rect.Height - 2 * endsOffset,
                    rect.Width, 2 * endsOffset, 0f, 180);
                Canvas.DrawPie(style,
                    rect.X, rect.Y - 1 + rect.Height - 2 * endsOffset,
                    rect.Width, 2 * endsOffset, 0f, 180);
                Canvas.DrawFilledEllipse(fillColor,
                    rect.X, rect.Y, rect.Width, 2 * endsOffset);
                Canvas.DrawEllipse(style,
                    rect.X, rect.Y, rect.Width, 2 * endsOffset);
                // The body is filled after both cap outlines, painting over the inner arcs of the
                // caps so only the outer rim remains; the two vertical lines then draw the sides.
                Canvas.DrawFilledRectangle(fillColor,
                    rect.X, rect.Y + endsOffset, rect.Width, rect.Height - 2 * endsOffset);
                Canvas.DrawLine(style,
                    rect.X, rect.Y + endsOffset,
                    rect.X, rect.Y + rect.Height - endsOffset);
                Canvas.DrawLine(style,
                    rect.X + rect.Width, rect.Y + endsOffset,
                    rect.X + rect.Width, rect.Y + rect.Height - endsOffset);

                // The body fill has covered the lower arc of the top outline, so the whole top
                // ellipse is outlined again on a clone at width 1, leaving the place's own style
                // unchanged.
                ConnectorStyle topEndStyle = style.Clone();
                topEndStyle.LineWidth = 1;
                Canvas.DrawEllipse(topEndStyle, rect.X, rect.Y, rect.Width, 2 * endsOffset);

                // Store places return here, so they never show tokens.
                return;
            }

            if (Features.DrawShadows.Value)
            {
                Canvas.DrawFilledEllipse(shadowFill, rect.X + shadowOffset.Width, rect.Y + shadowOffset.Height, rect.Width, rect.Height);
            }
            Canvas.DrawFilledEllipse(fillColor, rect);
            Canvas.DrawEllipse(style, rect);
            // Tokens are drawn after the outline so they sit on top of the circle.
            drawTokens(place, place.Marking.Count, style);
        }

        public override void visitReferencePlace(PNML.PNMLReferencePlace refPlace)
        {
            if (!IsVisible(refPlace)) { return; }
            System.Drawing.Rectangle rect = new System.Drawing.Rectangle(refPlace.Left, refPlace.Top, refPlace.Width, refPlace.Height);

            ConnectorStyle style = StyleToUse(refPlace);
            System.Drawing.Color fillColor = fillToUse(refPlace);

            if (Features.DrawShadows.Value)
            {
                Canvas.DrawFilledEllipse(shadowFill, System.Convert.ToInt32(refPlace.Left + shadowOffset.Width), System.Convert.ToInt32(refPlace.Top + shadowOffset.Height), refPlace.Width, refPlace.Height);
            }
            Canvas.DrawFilledEllipse(fillColor, refPlace.Left, refPlace.Top, refPlace.Width, refPlace.Height);

            System.Drawing.StringFormat format = new System.Drawing.StringFormat();
            format.Trimming = System.Drawing.StringTrimming.Word;
            format.Alignment = System.Drawing.StringAlignment.Center;
            // The label is anchored one pixel right of the center and six pixels up; "reset" and
            // "inflow" are raised one more pixel, and any other ArcType gets "s".
            int textX = refPlace.Center.X;
            int textY = refPlace.Center.Y;
            textX = textX + 1;
            textY = textY - 6;
            string label;

            switch (refPlace.ArcType)
            {
                case "inhibitor": label = "x"; break;
                case "reset": label = "r"; textY = textY - 1; break;
                case "inflow": label = "i"; textY = textY - 1; break;
                case "outflow": label = "o"; break;
                case "biflow": label = "b"; break;
                default: label = "s"; break;
            }
            // The bold font is built from RegularFont for this one string and disposed right after
            // drawing.
            System.Drawing.Font boldFont = new System.Drawing.Font(RegularFont, System.Drawing.FontStyle.Bold);
            Canvas.DrawString(boldFont, textX, textY, label, Canvas.DefaultFillColor, format);
            boldFont.Dispose();
            // The token count comes from the place this reference points to (MyPlace), not from
            // the reference itself.
            drawTokens(refPlace, refPlace.MyPlace.Marking.Count, style);

            // The outline is drawn last, above the fill, letter and tokens.
            Canvas.DrawEllipse(style, rect);
        }

        public override void visitTransition(PNML.PNMLTransition trans)
        {
            if (!IsVisible(trans)) { return; }

            ConnectorStyle style = StyleToUse(trans);
            System.Drawing.Color fillColor = fillToUse(trans);
            // Rectangle is a struct, so Offset changes only this copy used for the shadow, while
            // trans.Bounds keeps its position.
            System.Drawing.Rectangle placeHolder = trans.Bounds;
            placeHolder.Offset(shadowOffset.Width, shadowOffset.Height);

            if (trans.IsXor)
            {
                if (Features.DrawShadows.Value)
                {
                    Canvas.DrawFilledDiamond(shadowFill, placeHolder);
                }
                Canvas.DrawFilledDiamond(fillColor, trans.Bounds);
                Canvas.DrawDiamond(style, trans.Bounds);
            }
            else
            {
                if (Features.DrawShadows.Value)
                {
                    Canvas.DrawFilledRectangle(shadowFill, placeHolder);
                }
                Canvas.DrawFilledRectangle(fillColor, trans.Bounds);
                Canvas.DrawRectangle(style, trans.Bounds);
            }

            System.Drawing.StringFormat format = new System.Drawing.StringFormat();
            format.Alignment = System.Drawing.StringAlignment.Center;


            // At most one letter is drawn: "?" for an XOR transition with IsMixedCase, otherwise
            // "E" for an emitter, otherwise "C" for a collector.
            if (trans.IsXor && trans.IsMixedCase)
            {
                drawCenteredString(trans, "?");
            }
            else if (trans.IsEmitter)
            {
                drawCenteredString(trans, "E");
            }
            else if (trans.IsCollector)
            {
                drawCenteredString(trans, "C");
            }

            // With the feature on, untimed transitions get "!" and timed ones get nothing extra.
            // With it off, timed transitions get an inner ellipse inset by 1/20 of each side, and
            // untimed ones get nothing.
            if (!trans.IsTimed && Features.MarkTimednessOnUntimedTransitions.Value)
            {
                drawCenteredString(trans, "!");
            }
            else if (trans.IsTimed && !Features.MarkTimednessOnUntimedTransitions.Value)
            {
                // The clone keeps the transition's outline style intact while the timed ring uses
                // width 1, and dark goldenrod on emitters and collectors.
                ConnectorStyle timedCS = style.Clone();
                timedCS.LineWidth = 1;
                if (trans.IsEmitter || trans.IsCollector)
                {
                    timedCS.Color = System.Drawing.Color.DarkGoldenrod;
                }
                // Example: a 40×20 transition at (0,0) gives an ellipse at (2,1) sized 36×18.
                Canvas.DrawEllipse(timedCS,
                    new System.Drawing.RectangleF(trans.Left + trans.Width / 20f,
                    trans.Top + trans.Height / 20f,
                    trans.Width - 2f * trans.Width / 20, trans.Height - 2f * trans.Height / 20f));
            }
            // The transition's token count is read from the document's game state rather than from
            // the node.
            drawTokens(trans, trans.Document.GameState.TransitionMarking.Count(trans), style);
        }

        /// <summary>
        /// Horizontal centering comes from the StringFormat alignment. Vertical centering subtracts
        /// half the measured text height from center.Y and adds one pixel.
        /// </summary>
        private void drawCenteredString(string text, System.Drawing.Font font, System.Drawing.Point center)
        {
            drawCenteredString_centered.Alignment = System.Drawing.StringAlignment.Center;
            float fontHeightHalf = Canvas.MeasureString(text, font).Height / 2f;
            Canvas.DrawString(text, font, Canvas.DefaultFillColor, center.X, center.Y - fontHeightHalf + 1f, drawCenteredString_centered);
        }

        private void drawCenteredString(PNML.PNMLNode node, string text)
        {
            // The font size is half the node height, so a 30 px high node gets a 15-unit font of
            // RegularFont's family; the font is disposed after use.
            System.Drawing.Font numFont = new System.Drawing.Font(RegularFont.FontFamily, node.Height / 2f);
            drawCenteredString(text, numFont, node.Center);
            numFont.Dispose();
        }

        public override void visitPage(PNML.PNMLPage page)
        {
            if (!IsVisible(page)) { return; }

            ConnectorStyle style = StyleToUse(page);
            System.Drawing.Color fillColor = fillToUse(page);
            // Bounds is copied, so offsetting placeHolder moves only the shadow.
            System.Drawing.Rectangle placeHolder = page.Bounds;
            placeHolder.Offset(shadowOffset.Width, shadowOffset.Height);
            if (Features.DrawShadows.Value)
            {
                Canvas.DrawFilledRectangle(shadowFill, placeHolder);
            }

            Canvas.DrawFilledRectangle(fillColor, page.Bounds);
            Canvas.DrawRectangle(style, page.Bounds);
            drawMagnifier(page, style);
        }

        public override void visitPort(PNML.PNMLPort page)
        {
            if (!IsVisible(page)) { return; }

            ConnectorStyle style = StyleToUse(page);
            System.Drawing.Color fillColor = fillToUse(page);
            // Unlike visitPage, the copy is not offset; the shadow offset is added in the ellipse
            // coordinates instead.
            System.Drawing.Rectangle placeHolder = page.Bounds;
            if (Features.DrawShadows.Value)
            {
                Canvas.DrawFilledEllipse(shadowFill,
                    placeHolder.X + shadowOffset.Width,
                    placeHolder.Y + shadowOffset.Height,
                    placeHolder.Width, placeHolder.Height);
            }

            Canvas.DrawFilledEllipse(fillColor, placeHolder);
            Canvas.DrawEllipse(style, placeHolder);
            drawMagnifier(page, style);
        }


        /// <summary>
        /// Draws a lens and handle. The lens center lies half a radius up-left of the node center,
        /// and the handle starts on the lens rim at 45° and runs down-right.
        /// </summary>
        private void drawMagnifier(PNML.PNMLNode page, ConnectorStyle mycs)
        {
            // Division happens on ints before conversion: a 60×40 node gives 40/6 = 6, so rad is
            // 6.
            float rad = System.Convert.ToSingle(Math.Min(page.Width, page.Height) / 6);
            ConnectorStyle cs = mycs.Clone();
            cs.LineWidth = 1;
            // The box's top-left is at center - 1.5·rad and its size is 2·rad, so the lens center
            // is (cX - 0.5·rad, cY - 0.5·rad).
            Canvas.DrawEllipse(cs, page.cX - rad * 1.5f, page.cY - rad * 1.5f, 2 * rad, 2 * rad);
            // With rad 6, radOffset is about 4.24. The handle runs from about (cX+1.24, cY+1.24)
            // to (cX+9.73, cY+9.73) at width 2, while the lens stays at width 1.
            float radOffset = (float)(rad / Math.Sqrt(2));
            System.Drawing.PointF handleBegin = new System.Drawing.PointF(page.cX - rad * 0.5f + radOffset, page.cY - rad * 0.5f + radOffset);
            cs.LineWidth = 2;
            Canvas.DrawLine(cs, handleBegin.X, handleBegin.Y, handleBegin.X + 2 * radOffset, handleBegin.Y + 2 * radOffset);
        }

        private void drawTokens(PNML.PNMLNode node, int nrTokens, ConnectorStyle mycs)
        {
            // Zero tokens draws nothing. A negative count passes this check and reaches the
            // numeric default case.
            if (nrTokens == 0) { return; }
            drawTokens(nrTokens, node.Center, node.Dimension, mycs.Color);
        }

        private void drawTokens(int nrTokens, System.Drawing.Point center, System.Drawing.Size dimension, System.Drawing.Color myColor)
        {
            // mindim is the integer mean of width and height, and offset a quarter of it: a 40×30
            // node gives 35 and 8.
            int mindim = System.Convert.ToInt32((dimension.Height + dimension.Width) / 2);
            int offset = System.Convert.ToInt32(mindim / 4);
            // Counts 1–9 use fixed dot layouts: 2 and 3 lie on the down-right diagonal, 4 are
            // corners, 5 adds the center, 6 are two columns of three, 7 adds the center, 8 is the
            // 3×3 grid without its center, and 9 is the full grid.
            switch (nrTokens)
            {
                case 1:
                    drawTokenAt(center, myColor);
                    break;
                case 2:
                    drawTokenAt(new System.Drawing.Point(center.X - offset, center.Y - offset), myColor);
                    drawTokenAt(new System.Drawing.Point(center.X + offset, center.Y + offset), myColor);
                    break;
                case 3:
                    drawTokenAt(new System.Drawing.Point(center.X - offset, center.Y - offset), myColor);
                    drawTokenAt(center, myColor);
                    drawTokenAt(new System.Drawing.Point(center.X + offset, center.Y + offset), myColor);
                    break;
                case 4:
                    drawTokenAt(new System.Drawing.Point(center.X - offset, center.Y - offset), myColor);
                    drawTokenAt(new System.Drawing.Point(center.X - offset, center.Y + offset), myColor);
                    drawTokenAt(new System.Drawing.Point(center.X + offset, center.Y - offset), myColor);
                    drawTokenAt(new System.Drawing.Point(center.X + offset, center.Y + offset), myColor);
                    break;
                case 5:
                    drawTokenAt(new System.Drawing.Point(center.X - offset, center.Y - offset), myColor);
                    drawTokenAt(new System.Drawing.Point(center.X - offset, center.Y + offset), myColor);
                    drawTokenAt(center, myColor);
                    drawTokenAt(new System.Drawing.Point(center.X + offset, center.Y - offset), myColor);
                    drawTokenAt(new System.Drawing.Point(center.X + offset, center.Y + offset), myColor);
                    break;
                case 6:
                    drawTokenAt(new System.Drawing.Point(center.X - offset, center.Y - offset), myColor);
                    drawTokenAt(new System.Drawing.Point(center.X - offset, center.Y), myColor);
                    drawTokenAt(new System.Drawing.Point(center.X - offset, center.Y + offset), myColor);
                    drawTokenAt(new System.Drawing.Point(center.X + offset, center.Y - offset), myColor);
                    drawTokenAt(new System.Drawing.Point(center.X + offset, center.Y), myColor);
                    drawTokenAt(new System.Drawing.Point(center.X + offset, center.Y + offset), myColor);
                    break;
                case 7:
                    drawTokenAt(new System.Drawing.Point(center.X - offset, center.Y - offset), myColor);
                    drawTokenAt(new System.Drawing.Point(center.X - offset, center.Y), myColor);
                    drawTokenAt(new System.Drawing.Point(center.X - offset, center.Y + offset), myColor);
                    drawTokenAt(center, myColor);
                    drawTokenAt(new System.Drawing.Point(center.X + offset, center.Y - offset), myColor);
                    drawTokenAt(new System.Drawing.Point(center.X + offset, center.Y), myColor);
                    drawTokenAt(new System.Drawing.Point(center.X + offset, center.Y + offset), myColor);
                    break;
                case 8:
                    drawTokenAt(new System.Drawing.Point(center.X - offset, center.Y - offset), myColor);
                    drawTokenAt(new System.Drawing.Point(center.X - offset, center.Y), myColor);
                    drawTokenAt(new System.Drawing.Point(center.X - offset, center.Y + offset), myColor);
                    drawTokenAt(new System.Drawing.Point(center.X, center.Y - offset), myColor);
                    drawTokenAt(new System.Drawing.Point(center.X, center.Y + offset), myColor);
                    drawTokenAt(new System.Drawing.Point(center.X + offset, center.Y - offset), myColor);
                    drawTokenAt(new System.Drawing.Point(center.X + offset, center.Y), myColor);
                    drawTokenAt(new System.Drawing.Point(center.X + offset, center.Y + offset), myColor);
                    break;
                case 9:
                    drawTokenAt(new System.Drawing.Point(center.X - offset, center.Y - offset), myColor);
                    drawTokenAt(new System.Drawing.Point(center.X - offset, center.Y), myColor);
                    drawTokenAt(new System.Drawing.Point(center.X - offset, center.Y + offset), myColor);
                    drawTokenAt(new System.Drawing.Point(center.X, center.Y - offset), myColor);
                    drawTokenAt(center, myColor);
                    drawTokenAt(new System.Drawing.Point(center.X, center.Y + offset), myColor);
                    drawTokenAt(new System.Drawing.Point(center.X + offset, center.Y - offset), myColor);
                    drawTokenAt(new System.Drawing.Point(center.X + offset, center.Y), myColor);
                    drawTokenAt(new System.Drawing.Point(center.X + offset, center.Y + offset), myColor);
                    break;
                // Counts above nine, or negative, are drawn as text, centered horizontally and
                // raised by half the font height.
                default:
                    string text = nrTokens.ToString();
                    int fontHeight = System.Convert.ToInt32(RegularFont.Height);
                    System.Drawing.StringFormat format = new System.Drawing.StringFormat();
                    format.Alignment = System.Drawing.StringAlignment.Center;
                    Canvas.DrawString(RegularFont, center.X, center.Y - System.Convert.ToInt32(fontHeight / 2), text, myColor, format);
                    break;
            }
        }

        private void drawTokenAt(System.Drawing.Point center, System.Drawing.Color myColor)
        {
            // Each dot is a filled circle in the style's color, sized by passing tokenRadius to
            // RectangleByC with the token's center.
            Drawing.RectangleByC rect = new Drawing.RectangleByC(center, new System.Drawing.Size(tokenRadius, tokenRadius));
            Canvas.DrawFilledCircle(rect.ToRectangle, myColor);
        }
    }
}
