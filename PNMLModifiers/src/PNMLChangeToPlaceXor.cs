/*
 * Turns each selected transition into a page containing a single place q. Each place that was
 * connected to the transition is wired to q through new transitions inside the page: inflow
 * becomes outflow and outflow becomes inflow with the original output weight, while biflow gets
 * both. Arcs of any other type are repeated onto every transition in q's postset. Apply puts the
 * page and its arcs into the selection, then removes and deletes the original transition and its
 * arcs.
 */
using PNML;

namespace PNMLModifiers
{
	public class PNMLChangeToPlaceXor : PNMLModifier
	{
		private static PNMLPage xor4Trans(PNMLTransition trans)
		{
			PNMLPage res;
			res = new PNMLPage (trans.Center,PNMLNode.DefaultSize,trans.Container);
			res.Name = trans.Name;
			res.Description = trans.Description;

			// szIdx counts how many of the preset and the postset hold at least one case-sensitive
			// place. It is at most 1 per set, so q is case-sensitive only when both sets do.
			int szIdx = 0;
			foreach (PNMLPlace p in trans.PreDerefSet)
				if(p.IsCaseSensitive) { ++szIdx; break; }
			foreach (PNMLPlace p in trans.PostDerefSet)
				if(p.IsCaseSensitive) { ++szIdx; break; }

			PNMLPlace q = new PNMLPlace(false,szIdx == 2,
				System.Drawing.Point.Empty,PNMLRefOrPlace.DefaultSize,res.net);

			foreach (PNMLTransPlaceArc arc in trans.ConnectingArcs) 
				switch(arc.FullType) {
					case "inflow":
						PNMLConnectHereWithType.Connect(arc.placeNode,q,"outflow" );
					break;
					case "outflow":
						 // The transition created by this connection gets the output weight the
						 // original transition had toward this place.
						 PNMLTransition t1 = PNMLConnectHereWithType.Connect(arc.placeNode,q,"inflow" ).Transitions.One;
						 t1.Weight = trans.OutputWeight(arc.placeNode);
					break;
					case "biflow":
						 PNMLConnectHereWithType.Connect( arc.placeNode, q, "outflow" );
						 PNMLTransition t2 = PNMLConnectHereWithType.Connect( arc.placeNode, q,  "inflow" ).Transitions.One;
						 t2.Weight = trans.OutputWeight(arc.placeNode);
						break;
				}

			// This second pass must run after the first, because q.Postset only holds the
			// transitions that pass created.
			foreach (PNMLTransPlaceArc arc in trans.ConnectingArcs) 
				switch(arc.FullType) {
					case "inflow":	case "outflow":
					case "biflow": break;
					default:
						foreach (PNMLTransition t in q.Postset)
							PNMLConnectHereWithType.Connect( arc.placeNode, t,	 arc.FullType);
						break;
				}
			return res;
		}

		public override bool Applies(IPNMLSelectionRO sel)
		{
			foreach (PNMLElement elem in sel)
				if(elem is PNMLTransition) return true;
			return false;
		}

		public override void Apply(IPNMLSelection sel)
		{
			foreach (PNMLTransition orig in sel.Transitions)
			{
				PNMLPage xor = xor4Trans(orig);
				
				sel.Add(xor);
				foreach(PNMLTransPlaceArc arc in xor.ConnectingArcs)
					sel.Add(arc);
					
				foreach(PNMLTransPlaceArc arc in orig.ConnectingArcs)
					sel.Remove(arc);
					
				sel.Remove	 (orig);
				
				orig.Delete();
			}
		}
	}
}
