/*
 * Defines a block node that groups whatever lies inside its rectangle. Copying creates a new block
 * with the same center, size, name and description, and records the pairing in the bijection so
 * the same block is never copied twice. Visitors are dispatched to visitBlock, and new ids use the
 * prefix bk.
 */
using System;

namespace PNML
{
	public class PNMLBlock : PNMLUnconnectedNode, IPNMLHollow
	{
		#region Constructors

		public PNMLBlock(System.Drawing.Point center, System.Drawing.Size dimension, IPNMLNet parent)
			:
				this(center, dimension, parent, "")
		{
			;
		}

		public PNMLBlock(System.Drawing.Point center, System.Drawing.Size dimension, IPNMLNet parent, string id)
			:
				base(center, dimension, parent, id)
		{
			;
		}
		#endregion // Constructors

		#region  overrides

		public override void CopyToUsing(IPNMLNet net, PNML.Collections.PNMLBijection<PNMLElement, PNMLElement> old2new)
		{
			// The block is skipped if it has already been copied, or if it is itself a copy made
			// during this pass.
			if (old2new.Of(this) != null || old2new.Original(this) != null)
				return;
			// The copy is built without an id, so the base constructor receives an empty id.
			PNMLBlock newBlock = new PNMLBlock(Center, Dimension, net);
			old2new.SetOf(this, newBlock);
			newBlock.Name = Name; newBlock.Description = Description;
		}

		public override void Accept(IVisitEPNML visitor)
		{
			visitor.visitBlock(this);
		}

		public override string IdPrefix
		{
			get { return "bk"; }
		}

		public override string kind
		{
			get { return "block"; }
		}

		#endregion

		#region IPNMLHollow Members

		/// <summary>
		/// Membership is recomputed on every read from element centers inside Bounds.
		/// Rectangle.Contains excludes the right and bottom edges: with bounds at (0,0) and size
		/// 100x50, a center at (99,49) is included and one at (100,10) is not.
		/// </summary>
		public IPNMLSelectionRO Members
		{
			get
			{
				System.Drawing.Rectangle bounds = Bounds;
				IPNMLSelection S = new PNMLSelection(Container);
				foreach (PNMLElement E in Container.ContentAsSelection)
					if (bounds.Contains(E.Center))
						S.Add(E);
				return S;
			}
		}
		#endregion
	}
}
