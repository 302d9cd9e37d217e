/*
 * Builds a Petri net document from a source document: the by-element subclass visits the source
 * net's nodes, then its arcs (virtual ones included), and passes each element to a subclass hook
 * that adds content to this document.
 */
using PNML;
using PNML.Collections;

namespace PNMLTransformation
{
    public abstract class PNMLDocumentTransformed : PNML.PNMLDocument
    {
        protected abstract void Initialize();

        protected PNMLDocumentTransformed(PNML.PNMLDocument doc)
        {
            // Runs from the base constructor, so it runs before any derived constructor body.
            this.Initialize();
        }
    }

    public abstract class PNMLDocumentTransformedByElement : PNMLDocumentTransformed
    {
        protected abstract void AddForElement(PNML.PNMLElement elem, PNML.PNMLNet result);

        public PNMLDocumentTransformedByElement(PNML.PNMLDocument doc) : base(doc)
        {
            // This document serves as the result net, and filling it starts only after Initialize
            // has run.
            this.AddForNet(doc, this);
        }

        protected void AddForNet(PNML.PNMLNet net, PNML.PNMLNet result)
        {
            foreach (PNML.PNMLElement elem in net.ContentAsSelection.NodesThenArcsWithVirtual)
            {
                this.AddForElement(elem, result);
            }
        }
    }
}
