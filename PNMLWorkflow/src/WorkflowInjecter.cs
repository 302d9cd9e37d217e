/*
 * Joins the place and the transition form of the generic injecter under one conditional-or base,
 * both built from the same provider. It keeps that provider so Primary reports the element it
 * currently supplies.
 */
namespace PNMLWorkflow {
    using PNML;
    using PNML.Collections;
    
    
    /// <summary>
    /// WorkflowInjecter
    /// Insetrs a selection into the provided node. 
    /// </summary>
    public class WorkflowInjecter : PNMLModifiers.PNMLConditionalOrModifier, PNMLModifiers.IPNMLModifierWithPrimarySelector  {
        
        private readonly PNMLProvider<PNMLElement> _primarySelector;
        
        public WorkflowInjecter(PNMLProvider<PNMLElement> primarySelector) : 
                base(new PNMLModifiers.IPNMLModifier[] {
                        new WorkflowInjecter<PNMLPlace>(primarySelector),
                        new WorkflowInjecter<PNMLTransition>(primarySelector)}) {
            this._primarySelector = primarySelector;
        }
        
        /// <summary>
        /// The provider is called on every use, so the result follows whatever it yields at that
        /// moment.
        /// </summary>
        public PNMLElement Primary() {
            return _primarySelector();
        }
    }
}
