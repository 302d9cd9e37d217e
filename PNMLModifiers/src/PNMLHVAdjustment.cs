/*
 * Base for adjustments that work along one axis, chosen when the object is built. nodeCenter picks
 * a node's Y center when vertical and its X center otherwise.
 */
using PNML;

namespace PNMLModifiers
{
	public abstract class PNMLHVAdjustment : PNMLModifier
	{
		private readonly bool _vertically;
		protected bool vertically { get { return _vertically;} }
		protected PNMLHVAdjustment(bool vertically) { _vertically = vertically;}
		protected static int nodeCenter(PNMLNode node, bool vertically)
		{ return vertically? node.cY: node.cX; }
	}
}
