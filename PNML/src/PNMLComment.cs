/*
 * Defines a free-standing comment node in a net. It is copied with its geometry, name and
 * description only, is dispatched to visitors as a comment, and uses the id prefix tx.
 */
using System.Drawing;
using PNML.Collections;

namespace PNML
{
	public class PNMLComment : PNMLUnconnectedNode
	{
		#region Constructors

		public PNMLComment(Point center, Size dimension, IPNMLNet parent)
			:
				this(center, dimension, parent, "")
		{
			;
		}

		public PNMLComment(Point center, Size dimension, IPNMLNet parent, string id)
			:
				base(center, dimension, parent, id)
		{
			;
		}
		#endregion // Constructors

		#region  overrides

		public override void CopyToUsing(IPNMLNet net, PNML.Collections.PNMLBijection<PNMLElement, PNMLElement> old2new)
		{
			// Nothing is done when this comment already has a copy, or when it is itself a copy,
			// so repeated passes add no duplicates.
			if (old2new.Of(this) != null || old2new.Original(this) != null)
				return;
			PNMLComment newBlock = new PNMLComment(Center, Dimension, net);
			old2new.SetOf(this, newBlock);
			newBlock.Name = Name; newBlock.Description = Description;
		}

		public override void Accept(IVisitEPNML visitor)
		{
			visitor.visitComment(this);
		}

		public override string kind
		{
			get { return "comment"; }
		}

		public override string IdPrefix
		{
			get { return "tx"; }
		}

		#endregion
	}
}
