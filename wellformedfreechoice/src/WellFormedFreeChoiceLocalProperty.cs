using System.Collections.Generic;
using PNML;
using PNML.Collections;
using PNMLModifiers;

namespace wellformedfreechoice
{
    /// <summary>
    /// WellFormedFreeChoiceLocalProperty: PNML-Property
    /// Discovers if a transition connects two places accessibly within a 
    /// transition rationalization - thus discovering whether reduction
    /// rules have destroyed a local wellformedfreechoice property.
    /// </summary>
    /// 
    /// <remarks>
    /// This property is a WellFormedFreeChoiceReduction derived property.
    /// </remarks>
    /// 
    /// <latexonly>
    /// \section{WellFormed Free Choice Local Property}
    /// Discovers if a transition connects two places accessibly within a 
    /// transition rationalization - thus discovering whether reduction
    /// rules have destroyed a local wellformedfreechoice property.  This property
    /// is a WellFormedFreeChoiceReduction derived property.
    /// </latexonly>
    public class WellFormedFreeChoiceLocalProperty : PNMLModifier
    {
        public override bool Applies(IPNMLSelectionRO sel)
        {
            // Reduces a copy, so Applies leaves the caller's selection unchanged. The property
            // holds when reduction leaves nothing.
            IPNMLSelection tempSelection = sel.Clone();
            Apply(tempSelection);
            return tempSelection.IsEmpty;
        }

        public override void Apply(IPNMLSelection sel)
        {
            IPNMLModifier redSteps = new WellFormedFreeChoiceReduction();            
            // Works on a fresh selection over the same net, then replaces the caller's contents
            // with the reduced result.
            IPNMLSelection tempSel = new PNMLSelection(sel.Net);
            tempSel.AddRange(sel);
            redSteps.Apply(tempSel);
            sel.Clear();
            sel.AddRange(tempSel);
        }
    }
}
