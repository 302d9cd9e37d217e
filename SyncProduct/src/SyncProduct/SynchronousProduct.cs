using System;
using System.Collections.Generic;
using PNML;
using PNMLModifiers;
using PNMLClassChecks;
using PNMLProperties;
using PNML.Collections;

namespace SyncProduct{
    // The main class for this model modifier, which uses the capability of PNMLFixedPointModifier to apply a collection of modifiers until they do not apply anymore.
    public class SynchronousProduct : PNMLFixedPointModifier
    {
        /// <summary>
        /// Repeats single product steps until Applies is false, folding all suitable pages into
        /// one.
        /// </summary>
        public SynchronousProduct() : base(new PNMLModifier[] { new SingleSynchronousProduct() }) { }
    } //class SynchronousProduct

    // The submodifier, which actually carries out a single step of the synchronous product computation.
    public class SingleSynchronousProduct : PNMLModifier
    {
        /// <summary>
        /// Never assigned here, so it keeps the default false and labels are compared after
        /// lowercasing.
        /// </summary>
        protected bool CaseSensitive;


        // Returns true if: 
        // (1) there are at least two pages in the top-level set of pages of the input sel 
        // (2) no nodes with special arcs occur in the nets of the pages
        // (3) no reference places occur in the nets of the pages
        // (4) no XOR transitions occur in the nets of the pages
        public override bool Applies(IPNMLSelectionRO sel) 
        {
            bool result = (sel.Pages.Count > 1);
            IPNMLProperty NoSpecialPageArcs = new NodesWithSpecialArcs();
            IPNMLProperty NoReferencePlaces = new ContainsReferencePlaces();
            IPNMLProperty NofunXORs = new ContainsXORs();
            foreach (PNMLPage page in sel.Pages)
            {
                // This checks the outcome of the previous page, so the loop stops at the first
                // page that fails a property. The page count test is checked before any page is
                // inspected.
                if (!result) return false;
                result = result && !NoSpecialPageArcs.Applies(page.net.ContentAsSelection);
                result = result && !NoReferencePlaces.Applies(page.net.ContentAsSelection);
                result = result && !NofunXORs.Applies(page.net.ContentAsSelection);;
                
            }
            return result;
        }// bool Applies(sel)


        protected PNMLPage[] getPagesAsArray(IPNMLSelection sel)
        {

            PNMLPage[] Pages = new PNMLPage[sel.Pages.Count + 1];
            int i = 0;
            foreach (PNMLPage page in sel.Pages)
            {
                Pages[i] = page;
                i++;
            }
            return Pages;
        }

        // The complete synchronous product procedure where sel is the input model. Creates and adds the result to sel.
        // Then it deletes the two pages that form the argument of the product.
        public override void Apply(IPNMLSelection sel)
        {
            // Guard again because Apply can be called without a prior Applies check, and the
            // product needs two pages that contain only plain places.
            if (!Applies(sel)) return;

            PNMLPage[] Pages = getPagesAsArray(sel);

            // The product is built and added before the sources are deleted, because copying reads
            // places and arcs from both source pages.
            sel.Add(synchProduct(Pages[0].net, Pages[1].net, sel));

            // Removing both sources leaves one page fewer per step, so the fixed-point loop ends
            // once fewer than two suitable pages remain.
            Pages[0].Delete();
            Pages[1].Delete();
            sel.RemoveDeleted();
        }

        private PNMLPage synchProduct(IPNMLNet n1, IPNMLNet n2, IPNMLSelection sel)
        {
            // The new page is placed at the centre of the first net.
            PNMLPage newpage = new PNMLPage(n1.Center, PNMLNode.DefaultSize, sel.Net);
            newpage.Name = "(" + n1.Name + " - " + n2.Name + ")";
            // we use a dictionary to keep track of which places have already been copied into the new net
            Dictionary<string, PNMLPlace> places = new Dictionary<string, PNMLPlace>();
            // this is the bijection between the old and the new elements
            PNMLBijection<PNMLElement, PNMLElement> old2new = new PNMLBijection<PNMLElement, PNMLElement>();

            // a new transition is added for each pair of transitions with the same label
            foreach (PNMLTransition t in n1.trans)
                foreach (PNMLTransition st in n2.trans)
                {
                    string t_label;
                    string st_label;
                    if (CaseSensitive) 
                    {
                        t_label = t.Name;
                        st_label = st.Name;
                    } 
                    else
                    {
                        t_label = t.Name.ToLower();
                        st_label = st.Name.ToLower();
                    }
                    // Every pair of equal labels yields its own transition. A label appearing
                    // twice in n1 and three times in n2 gives six joined transitions.
                    if (t_label == st_label)
                    {
                        // A fresh bijection is used per transition so that newt can be looked up
                        // on its own, while places go through the shared old2new so they are not
                        // duplicated.
                        PNMLBijection<PNMLElement, PNMLElement> t2newt = new PNMLBijection<PNMLElement, PNMLElement>();
                        t.CopyToUsing(newpage.net, t2newt);
                        PNMLTransition newt = (PNMLTransition)t2newt.Of(t);

                        // connect with places in first net
                        ConnectWithSet(newt, t.Preset, newpage.net, places, old2new);
                        // connect with places in second net
                        ConnectWithSet(newt, st.Preset, newpage.net, places, old2new);

                        // connect with places in first net
                        ConnectWithSet(t.Postset, newt, newpage.net, places, old2new);
                        // connect with places in second net
                        ConnectWithSet(st.Postset, newt, newpage.net, places, old2new);

                    }
                }
            return newpage;
        }

        private PNMLPlace getPlace(PNMLPlace p, Dictionary<string, PNMLPlace> places, IPNMLNet parent, PNMLBijection<PNMLElement, PNMLElement> old2new)
        {
            // Places are keyed by their source Id, so a place touched by several matched
            // transitions is copied once and then reused. Places from both nets share this one
            // dictionary.
            if (!places.ContainsKey(p.Id))
            {
                p.CopyToUsing(parent, old2new);

                (old2new.Of(p)).Name = p.Container.Name + " - " + p.Name;
                places.Add(p.Id, (PNMLPlace)old2new.Of(p));
            }
            return places[p.Id];
        }
        private void ConnectWithSet(PNMLTransition t, IPNMLsCountableRO<PNMLRefOrPlace> s, IPNMLNet parent, Dictionary<string, PNMLPlace> places, PNMLBijection<PNMLElement, PNMLElement> old2new)
        {
            foreach (PNMLRefOrPlace s_p in s)
            {
                // The cast holds only because Applies rejects pages with reference places, so
                // every preset and postset entry is a plain place.
                PNMLPlace p = (PNMLPlace)s_p;
                // find the copied old place, or create a new one
                PNMLPlace nplace = getPlace(p, places, parent, old2new);
                // connect the new transition and the copied/new place
                PNMLConnectHereWithType.Connect(nplace, t);


            }
        }

        private void ConnectWithSet(IPNMLsCountableRO<PNMLRefOrPlace> s, PNMLTransition t, IPNMLNet parent, Dictionary<string, PNMLPlace> places, PNMLBijection<PNMLElement, PNMLElement> old2new)
        {
            foreach (PNMLRefOrPlace s_p in s)
            {
                PNMLPlace p = (PNMLPlace)s_p;
                // find the copied old place, or create a new one
                PNMLPlace nplace = getPlace(p, places, parent, old2new);
                // connect the new transition and the copied/new place
                PNMLConnectHereWithType.Connect(t, nplace);
            }
        }
    }//class SingleSynchronousProduct


}//namespace SyncProduct
