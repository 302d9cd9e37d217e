/*
 * Builds arcs between two nodes and inserts whatever middle node the net structure needs. Connect
 * dispatches on the first node: places and reference places go to pConnect, processes go to
 * tConnect, and anything else yields an empty selection. Two non-store places get a new transition
 * between them, and a process joined to a non-place gets a new place. A target inside a page's
 * subnet is reached by connecting to the page node first and then linking each resulting pin
 * inward. Each call returns the newly created elements, while CanConnect only checks and creates
 * nothing.
 */
namespace PNML {
    using System;
    using System.Drawing;
    using PNML.Collections;
    public sealed class Connecting {
        /// <summary>
        /// A plain place is usable only when its store flag matches whether the arc type is a store
        /// type; reference places accept any arc type, and other nodes accept none.
        /// </summary>
        static bool canBeConnectedToUsing(
                                          PNMLRefOrPlace startNode,
                                          string arcType
                                         )
        {
            if (startNode is PNMLPlace) {
                var p = (PNMLPlace)startNode;
                return p.IsStore == PNMLTransPlaceArc.IsStoreType(arcType);
            } else if (startNode is PNMLReferencePlace) {
                return true;
            } else {
                return false;
            }
        }
        public static
                 bool CanConnect(
                                 PNMLRefOrPlace p,
                                 PNMLNode       tgt,
                                 string         arcType
                                )
        {
            if (!canBeConnectedToUsing(p, arcType)) {
                return false;
            }
            if (tgt is PNMLRefOrPlace) {
                if (!canBeConnectedToUsing((PNMLRefOrPlace)tgt, arcType)) return false;
                // Place-to-place links need an inserted transition, which pConnect only creates
                // when neither underlying place is a store.
                if (p.MyPlace.IsStore || ((PNMLRefOrPlace)tgt).MyPlace.IsStore) return false;
                return true;
            }
            // For other targets, refuse when an existing arc of this type, virtual ones included,
            // already touches tgt at either end; the object casts force reference comparison
            // rather than any overloaded ==.
            foreach (PNMLArc m in p.ConnectingArcsWithVirtualFor(arcType)) {
                if ((object)m.sourceNode==(object)tgt || (object)m.targetNode==(object)tgt) return false;
            }
            return true;
        }
        static
        IPNMLSelection pConnect(
                                PNMLRefOrPlace p,
                                PNMLNode       tgt,
                                string     arcType
                               )
        {
            IPNMLSelection sel = new PNMLSelection(p.Container);
            // Target in another net: when that net is a page's subnet, connect to the page node
            // first, then wire each pin exposed by the resulting page arcs to the target inside;
            // other containers produce nothing.
            if (p.Container != tgt.Container) {
                var nA = tgt.Container;
                if (nA is PNMLSubnetIn<PNMLPage>) {
                    var NA = ((PNMLSubnetIn<PNMLPage>)nA).ContainerNode;
                    foreach (PNMLArc m in pConnect(p, NA, arcType).ArcsWithVirtual) {
                        if (m is PNMLPagePlaceArc) {
                            foreach (PNMLReferencePlace rp in ((PNMLPagePlaceArc)m).Pins) {
                                pConnect(rp, tgt, arcType);
                            }
                            sel.Add(m);
                        }
                    }
                }
            } else if (tgt is PNMLRefOrPlace) {
                if ( !p.MyPlace.IsStore && !((PNMLRefOrPlace)tgt).MyPlace.IsStore) {
                    // New transition sits halfway between the two places, e.g. centres (10,20) and
                    // (30,40) give (20,30).
                    Point   pm  = new Point(Convert.ToInt32((p.cX+tgt.cX)/2),
                                            Convert.ToInt32((p.cY+tgt.cY)/2));
                    var t = new PNMLTransition(false, pm, PNMLNode.DefaultSize, p.Container);
                    sel.Add(t);
                    // The source place gets the opposite arc type, so the two arcs run in
                    // complementary directions through t.
                    sel.AddRange(pConnect(p, t, PNMLTransPlaceArc.OppositeFullType(arcType)));
                    sel.AddRange(pConnect((PNMLRefOrPlace)tgt, t, arcType));
                }
            } else if (tgt is PNMLTransition) {
                var a = new PNMLTransPlaceArc(arcType, (PNMLTransition)tgt, p);
                sel.Add(a);
            } else if (tgt is PNMLPage) {
                var P = (PNMLPage)tgt;
                // The pin is positioned at the place's offset from the page centre and refers back
                // to p inside the page's net; only its arc joins the selection.
                var pin = new PNMLReferencePlace(new Point(p.cX-P.cX, p.cY-P.cY), PNMLRefOrPlace.DefaultSize, p, P.net);
                sel.Add(pin.Arc);
            }
            return sel;
        }
        static
        IPNMLSelection tConnect(
                                PNMLProcess src,
                                PNMLNode    tgt,
                                string      arcType
                               )
        {
            // A place target is handled by pConnect with the roles swapped, keeping the same arc
            // type.
            if (tgt is PNMLRefOrPlace) {
                return pConnect((PNMLRefOrPlace)tgt, src, arcType);
            }
            else {
                Point pm = new Point(Convert.ToInt32((src.cX+tgt.cX)/2),
                                     Convert.ToInt32((src.cY+tgt.cY)/2));
                // Any other target gets a new non-store place at the midpoint, linked to src with
                // the opposite type and to tgt with arcType.
                var p = new PNMLPlace(false, PNMLRefOrPlace.DefaultCaseSensitivity, pm, PNMLRefOrPlace.DefaultSize, src.Container);
                IPNMLSelection sel = new PNMLSelection(p.Container);
                sel.Add(p);
                sel.AddRange(pConnect(p, src, PNMLTransPlaceArc.OppositeFullType(arcType)));
                sel.AddRange(pConnect(p, tgt, arcType));
                return sel;
            }
        }
        public static
        IPNMLSelection Connect(
                               PNMLNode n1,
                               PNMLNode n2,
                               string   arcType
                              )
        {
            if (n1 is PNMLRefOrPlace) {
                return pConnect((PNMLRefOrPlace)n1, n2, arcType);
            }
            else if (n1 is PNMLProcess) {
                return tConnect((PNMLProcess)n1, n2, arcType);
            }
            else {
                return new PNMLSelection(n1.Container);
            }
        }
        public static
        IPNMLSelection Connect(
                               PNMLNode n1,
                               PNMLNode n2
                              )
        {
            // Default arc type follows the target: a place target gets outflow, anything else gets
            // inflow.
            if (n2 is PNMLRefOrPlace) {
                return Connect(n1, n2, "outflow");
            }
            else {
                return Connect(n1, n2, "inflow");
            }
        }
    }
}
