/*
 * Abstract base for visitors over net elements: subclasses supply one handler per element kind,
 * and visit hands the object to its own Accept, which calls back the matching handler.
 */
namespace PNML
{
    public abstract class visitEPNML : IVisitEPNML
    {
        #region IVisitEPNML Members

        public abstract void visitNet(IPNMLNet net);

        public abstract void visitArc(PNMLArc arc);

        public abstract void visitPlace(PNMLPlace place);

        public abstract void visitReferencePlace(PNMLReferencePlace refplace);

        public abstract void visitTransition(PNMLTransition trans);

        public abstract void visitPage(PNMLPage page);

        public abstract void visitPort(PNMLPort page);

        public abstract void visitBlock(PNMLBlock Block);

        /// <summary>
        /// Unlike the other handlers it has an empty default, so subclasses need not override it.
        /// </summary>
        public virtual void visitInPage(PNMLInPage inPage) { }

        public abstract void visitComment(PNMLComment page);
        
        public abstract void visitRole(PNMLRole role);

        #endregion

        /// <summary>
        /// Visitor pattern, double dispatch.
        /// Invokes accept on the given PNMLObject.
        /// </summary>
        public void visit(PNMLObject obj)
        {
            obj.Accept(this);
        }

    }
}
