/*
 * A property that never holds: Applies returns false for every selection it receives.
 */
namespace PNMLWorkflow {
    using PNML;
    
    
    /// <summary>
    /// PNMLGeneralSound
    /// Returns false.
    /// </summary>
    public class GeneralSound : PNMLProperties.PNMLProperty {
        
        public override bool Applies(IPNMLSelectionRO sel) {
            return false;
        }
    }
}
