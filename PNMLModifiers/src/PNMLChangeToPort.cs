using Drawing;
using PNML;

namespace PNMLModifiers {
    /// <summary>
    /// Replaces selected places that have page connections with one new port, turning references to
    /// them into references to copies.
    /// </summary>
    public class PNMLChangeToPort : PNMLModifier {
        // to be of any use you need to give it an indication about what
        // you want to do with the ports when they are there:
        // join them to their place counterparts with a translast/place arc
        // or just leave them alone
        private static readonly IPNMLModifier unOverlapper=new PNMLSequentialModifier(
            new PNMLUnOverlapWithin(), new PNMLUnOverlapWithRest()
        );

        public override bool Applies(IPNMLSelectionRO/*!*/ sel) {
            // not neceseary, Selection control is to be done by users
            // (like GUI, tests) before Applying
            // Eg. if (selection.IsEmpty) {return false;} or
            // if (page.deleted){return false;} gets done by users.
            foreach (var place in sel.Places) {
                if (!place.ConnectingPageArcs.IsEmpty) { return true; }
            }
            return false;
        }

        public override void Apply(IPNMLSelection/*!*/ sel) {
            var places = new PNMLSelection(sel.Net);
            foreach (var place in sel.Places) {
                if (!place.ConnectingPageArcs.IsEmpty) {
                    places.Add(place);
                }
            }
            // Nothing to do unless some selected place has a page connection.
            if (places.IsEmpty) { return; }

            // create a port for the remaining selected places
            var newPort = new PNMLPort(places.Center, PNMLNode.DefaultSize, places.Net);
            // The port is placed at the places' centre and then moved off any overlap.
            unOverlapper.Apply(new PNMLSelection(newPort));
            sel.Add(newPort); // now be the port the sequel of this transformation

            var copy = ((PNMLNet)newPort.net).CopyFrom(places);
            foreach (PNMLPlace place in places) {
                var newRefPlace = copy.Of(place) as PNMLPlace;

                // The place and its connected elements leave the selection before the place is
                // deleted.
                sel.RemoveRange(place.ConnectedElements);
                sel.Remove(place);

                // modify the places
                foreach (var pre in place.ReferringRefs.Clone()) {
                    var newPre = new PNMLReferencePlace(pre.Center, PNMLRefOrPlace.DefaultSize, newRefPlace, pre.ContainerSubnet);
                    // Orientation should be left default
                    PNMLMergeNodes.Swallow(newPre, pre);
                }
                place.Delete();
            }
        }
    }
}
