using System;
using System.Drawing;
using PNML;
using PNML.Collections;

namespace PNMLModifiers
{
    /// <summary>
    /// Connects every selected node to the primary element with arcs of one fixed type, inserting a
    /// place or transition where two nodes of the same kind would otherwise be joined.
    /// </summary>
    public class PNMLConnectHereWithType : PNMLModifierWithPrimarySelector 
    {
		readonly string _arcType;
		public PNMLConnectHereWithType(PNMLProvider<PNMLElement> primarySelector, string arcType)
            : base(primarySelector)
        {
			_arcType = arcType;
		}
		

		/// <summary>
		/// Returns true iff <c>startNode</c> can have arc of type <c>arcType</c>.
		/// That is, <c>startNode</c> is a place of the right type, or
		/// a reference place to one.
		/// </summary>
		/// <param name="startNode">A place/reference place.</param>
		/// <param name="arcType">the type of the arc.</param>
		/// <returns></returns>
		private static bool refOrPlaceCanBeConnectedToUsing(PNMLRefOrPlace startNode, string arcType)
		{
			if (startNode is PNMLPlace)
			{
				var p = (PNMLPlace)startNode;
				// A plain place takes only arcs whose store-ness matches its own, so store arcs
				// attach only to stores.
				return p.IsStore == PNMLTransPlaceArc.IsStoreType(arcType);
			}
			
			// Reference places follow the same store rule, applied to the place they refer to.
			if (startNode is PNMLReferencePlace)
				return startNode.MyPlace.IsStore == PNMLTransPlaceArc.IsStoreType(arcType);

			return false;
		}

		/// <summary>
		/// Returns true iff we can connect place/refplace <code>p</code> with arc of type 
		/// <code>arcType</code> to node <code>tgt</code>.
		/// </summary>
		/// <param name="p">A place</param>
		/// <param name="tgt">A node</param>
		/// <param name="arcType">The type of the arc</param>
		/// <returns></returns>
		private static bool refOrPlaceCanConnect(PNMLRefOrPlace p, PNMLNode tgt, string arcType)
        {
			// p has arc of type arcType that can be connected to tgt?
			if (!refOrPlaceCanBeConnectedToUsing(p, arcType)) return false;

			// store cannot be connected to store
			if (tgt is PNMLRefOrPlace)
			{
				if (!refOrPlaceCanBeConnectedToUsing((PNMLRefOrPlace)tgt, arcType)) return false;
			
				// Two places are joined through a new transition, which is never done when either
				// side is a store.
				if (p.MyPlace.IsStore || ((PNMLRefOrPlace)tgt).MyPlace.IsStore) return false;
				
				return true;
			}
			
			// already connected?
			foreach (var a in p.ConnectingArcsWithVirtualFor(arcType))
				if (a.sourceNode == tgt || a.targetNode == tgt) return false;

			return true;
		}


		/// <summary>
		/// You can assume refOrPlaceCanConnect(p, tgt, arcType) is true.
		/// </summary>
		/// <param name="p"></param>
		/// <param name="tgt"></param>
		/// <param name="arcType"></param>
		/// <returns></returns>
		private static IPNMLSelection refOrPlaceConnect(PNMLRefOrPlace p, PNMLNode tgt,
			string arcType)
		{
			// The result stays empty when no branch below applies, which callers read as "could
			// not connect".
			var r = new PNMLSelection(p.Container);
			// in different container but not different net
			if (p.Container != tgt.Container)
			{
				// A target inside a subpage is reached by first connecting to the page node, then
				// linking each pin of the resulting page-place arcs down to the target.
				if (tgt.Container is PNMLSubnetIn<PNMLPage>)
				{
					var subpage = ((PNMLSubnetIn<PNMLPage>)tgt.Container).ContainerNode;
					var netSelection = refOrPlaceConnect(p, subpage, arcType);
					foreach (var arc in netSelection.ArcsWithVirtual)
					{
						if (arc is PNMLPagePlaceArc)
						{
							foreach (var pin in ((PNMLPageHatchArc)arc as PNMLPagePlaceArc).Pins)
								refOrPlaceConnect(pin, tgt, arcType);
							r.Add(arc);
						}
					}
				}
			}

			else if (tgt is PNMLRefOrPlace)
			{
				// if neither of the two is a store
				// create a new transition in between,
				// and connect both to it

				if (!p.MyPlace.IsStore && !((PNMLRefOrPlace)tgt).MyPlace.IsStore)
				{
					// A new transition, in between...
					var tCenter = new Point(
						Convert.ToInt32((p.cX + tgt.cX) / 2), 
						Convert.ToInt32((p.cY + tgt.cY) / 2));
					
					// The new transition sits at the midpoint of the two places, e.g. centres
					// (10,20) and (30,60) give (20,40).
					var t = new PNMLTransition(false, tCenter, PNMLNode.DefaultSize,
					                           p.Container);
					r.Add(t);
				
					// connect p to t...
					r.AddRange(refOrPlaceConnect(p, t, PNMLTransPlaceArc.OppositeFullType(arcType)));
					// connect t to tgt...
					r.AddRange(refOrPlaceConnect((PNMLRefOrPlace)tgt, t, arcType));
				}
			}

			else if (tgt is PNMLTransition)
			{
				// Arcs always run between a transition and a place, so this is the base case every
				// other branch ends in.
				var pta = new PNMLTransPlaceArc(arcType, (PNMLTransition)tgt, p);
				// so this one will always apply...
				r.Add(pta);
			}
			
			else if (tgt is PNMLPage)
			{
				var subpage = (PNMLPage)tgt;
				
				// The reference place keeps its offset from the page centre, so it appears where
				// the original place lies relative to the page.
				var refP = new PNMLReferencePlace(
					new Point(p.cX - subpage.cX, p.cY - subpage.cY),
					PNMLRefOrPlace.DefaultSize, p, subpage.net);
				r.Add(refP.Arc);
			}
		
			return r;
		}


		/// <summary>
		/// Creates a fresh place in the port's net and a reference to it in the page's net; only
		/// the reference's arc is returned.
		/// </summary>
		private static IPNMLSelection pageConnectToPort(PNMLPage page, PNMLPort port, string arcType)
		{
			// create a new place
			var p = new PNMLPlace(false, false,
				new Point(port.net.Center.X + PNMLRefOrPlace.DefaultSize.Width,
					port.net.Center.Y + PNMLRefOrPlace.DefaultSize.Height),
				PNMLRefOrPlace.DefaultSize, port.net);

			// create a reference place
			var r = new PNMLReferencePlace(
				new Point(page.net.Center.X + PNMLRefOrPlace.DefaultSize.Width,
					page.net.Center.Y + PNMLRefOrPlace.DefaultSize.Height),
				PNMLRefOrPlace.DefaultSize, p, page.net);

			return new PNMLSelection(r.Arc);
		}



		/// <summary>
		/// Connects a process node to another node.
		/// </summary>
		/// <param name="src"></param>
		/// <param name="tgt"></param>
		/// <param name="arcType"></param>
		/// <returns>An empty selection if can not connect</returns>
		private static IPNMLSelection processConnect(PNMLProcess src, PNMLNode tgt, string arcType)
		{
			// target is a (reference) place
			if (tgt is PNMLRefOrPlace) return refOrPlaceConnect((PNMLRefOrPlace)tgt, src, arcType);
			// Only a page can be connected to a port; any other process yields an empty selection.
			if (tgt is PNMLPort)
			{
				if (src is PNMLPage) 
					return pageConnectToPort((PNMLPage)src, (PNMLPort)tgt, arcType);
				return new PNMLSelection(src.Container);
			}
			
			// if target is a transition or a page or whatever else
			// insert one place in between
			var tCenter = new Point(
				Convert.ToInt32((src.cX + tgt.cX) / 2), 
				Convert.ToInt32((src.cY + tgt.cY) / 2));
					
			// Two process nodes cannot be joined directly, so a place is inserted at their
			// midpoint and connected to both.
			var p = new PNMLPlace(false, PNMLRefOrPlace.DefaultCaseSensitivity, tCenter,
			                      PNMLRefOrPlace.DefaultSize, src.Container);

			var sel = new PNMLSelection(p.Container);
					
			// connect p to t...
			sel.Add(p);
			// The arc towards the source uses the opposite type so the flow runs source, place,
			// target.
			sel.AddRange(refOrPlaceConnect(p, src, PNMLTransPlaceArc.OppositeFullType(arcType)));
			// connect t to tgt...
			sel.AddRange(refOrPlaceConnect(p, tgt, arcType));

			return sel;
		}



		/// <summary>
		/// Connect n1 with n2 and return selection with all relevant objects (like created arcs).
		/// </summary>
		/// <param name="n1"></param>
		/// <param name="n2"></param>
		/// <param name="arcType">An arc of this type: always from source to sink.</param>
		/// <returns>An empty selection if can not connect</returns>
		public static IPNMLSelection Connect(PNMLNode n1, PNMLNode n2, string arcType)
		{
			// Places are handled first so a place-to-process pair never reaches the process
			// branch.
			if (n1 is PNMLRefOrPlace) return refOrPlaceConnect((PNMLRefOrPlace)n1, n2, arcType);
			if (n1 is PNMLProcess) return processConnect((PNMLProcess)n1, n2, arcType);
			// this could also be connected from the page side...
			if (n1 is PNMLPort && n2 is PNMLPage) 
				return pageConnectToPort((PNMLPage)n2, (PNMLPort)n1, arcType);
			
			return new PNMLSelection(n1.Container);
		}

		/// <summary>
		/// Connect n1 with n2 in a sensible way.
		/// Return selection with all relevant objects (like created arcs).
		/// </summary>
		/// <param name="n1"></param>
		/// <param name="n2"></param>
		/// <returns>An empty selection if can not connect</returns>
		public static IPNMLSelection Connect(PNMLNode n1, PNMLNode n2)
		{
			// With no type given, arcs into a place are outflows and all other arcs are inflows.
			if (n2 is PNMLRefOrPlace) return Connect(n1, n2, "outflow");
			return Connect(n1, n2, "inflow");
		}

		private bool canConnect(PNMLElement elem)
		{
			var primary = Primary();
			// Without a primary element nothing can be connected.
			if (elem == null || primary == null) return false;
			
			// Select all and make arcs between has same result
			// as making arcs between all selected elements...
			
			if (elem.Container != primary.Container) return false;
			
			if (!(elem is PNMLNode) || !(primary is PNMLNode)) return false;
			
			if (elem is PNMLComment || primary is PNMLComment) return false;
			if (elem is PNMLBlock || primary is PNMLBlock) return false;
			
			// connect a place to all other elements
			if (elem is PNMLRefOrPlace) return refOrPlaceCanConnect((PNMLRefOrPlace)elem, (PNMLNode)primary, _arcType);

			// Whichever of the pair is a place drives the check, so the order of elem and primary
			// does not matter here.
			if (primary is PNMLRefOrPlace) return refOrPlaceCanConnect((PNMLRefOrPlace)primary, (PNMLNode)elem, _arcType);

			if (elem is PNMLPort || primary is PNMLPort)
				return elem is PNMLPage || primary is PNMLPage;
			
			// Two non-place nodes get a place inserted between them, which cannot be a store, so
			// store arc types are refused.
			return !PNMLTransPlaceArc.IsStoreType(_arcType);
		}
		
		
		private  IPNMLSelection connect(PNMLElement elem)
		{
			if (!canConnect(elem)) return new PNMLSelection(elem.Container);
			
			var primary = Primary();
			// Repeats the node checks so the casts below cannot fail, even though canConnect
			// already passed.
			if (!(elem is PNMLNode) || !(primary is PNMLNode))
					return new PNMLSelection(elem.Container);
			return Connect((PNMLNode)elem, (PNMLNode)primary, _arcType);
		}
		
		
		
		public override bool Applies(IPNMLSelectionRO sel)
        {
        	// apply if new elements which did not already exist will be added
          	foreach (var elem in sel) 
				if (canConnect(elem)) return true;
           	return false;
        }

        public override void Apply(IPNMLSelection sel)
        {
          	// Iterates a clone because connecting adds the created elements to the selection being
          	// walked.
          	foreach (var elem in sel.Clone()) 
				sel.AddRange(connect(elem));
        }
    }
}
