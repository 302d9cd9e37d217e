/*
 * Replaces each XOR transition in the selection by running the change-to-subnet modifier on it.
 * The resulting page is then rewritten so that each inner transition becomes a place, wired with
 * the opposite arc types. An observable selection passes the subnet modifier's additions and
 * removals on to the caller's selection. The interjectPlace handler reacts to pages being added.
 */
using System.Drawing;
using PNML;
using PNMLUtilities;

namespace PNMLModifiers
{
	public class PNMLXor2And : PNMLModifier
	{
		private static readonly IPNMLModifier
			_interjectPlace_doubler = new PNMLLinearlyTransformCentered(PNMLLinearlyTransform.ScaleBy(new PointF(2.0f,2.0f))),
			_interjectPlace_sizehalver = new PNMLLinearlyTransformCentered(PNMLLinearlyTransform.ScaleBy(new PointF(0.5f,0.5f)));

		public override bool Applies(IPNMLSelectionRO sel)
		{
			foreach (PNMLTransition t in sel.Transitions)
			if (t.IsXor)
				return true;

			return false;
		}

		private void interjectPlace(PNMLElement elem)
		{
			if (!(elem is PNMLPage)) return;

			IPNMLNet net = ((PNMLPage)elem).net;
			// The page's contents are scaled by 2 and then by 0.5, each about the center.
			_interjectPlace_doubler.Apply(net.ContentAsSelection);
			_interjectPlace_sizehalver.Apply(net.ContentAsSelection);

			foreach (PNMLTransition trans in net.trans.Clone())
			{
				// The new place takes the transition's position. It becomes case-sensitive if any
				// place connected to the transition is.
				PNMLPlace p = new PNMLPlace(false,false,trans.Center,PNMLRefOrPlace.DefaultSize,trans.Container);

				foreach (PNMLTransPlaceArc arc in trans.ConnectingArcs) 
				{
					string arcType = arc.FullType;
					if(arc.placeNode.MyPlace.IsCaseSensitive)
						p.IsCaseSensitive = true;

					PNMLConnectHereWithType.Connect(arc.placeNode, p, PNMLTransPlaceArc.OppositeFullType(arcType));
				}
				trans.Delete();
			}
		}

		public override void Apply(IPNMLSelection sel)
		{
			PNMLObservableSelection sel1 = new PNMLObservableSelection(sel.Net); 
			// interjectPlace is subscribed before sel.Add, so a page is rewritten before it is
			// passed on to sel.
			sel1.Adding	+= interjectPlace;
			sel1.Removing += sel.Remove;
			foreach (PNMLTransition orig in sel.Transitions)
			if (orig.IsXor)
			{
				// The forwarding handler is detached while sel1 is cleared, so that clearing does
				// not remove those elements from sel.
				sel1.Removing -= sel.Remove; sel1.Clear();	sel1.Removing += sel.Remove;
	            // The original transition is added to sel1 without being passed on to sel, which
	            // already holds it; the handler is then restored for the subnet modifier's
	            // additions.
	            sel1.Adding	-= sel.Add; sel1.Add		 (orig);	sel1.Adding	+= sel.Add;

				apply_t2s.Apply(sel1);
			}
		}

		private static readonly IPNMLModifier
			apply_t2s = new PNMLChangeToSubnet();
	}
}
