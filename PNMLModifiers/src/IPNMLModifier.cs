/*
 * Defines the modifier contracts. A modifier either changes a selection in place or takes a
 * read-only selection and returns a selection. Variants add ruleset loading or a primary element.
 */
using System;
using PNML;
using PNMLProperties;

namespace PNMLModifiers
{
    public interface IPNMLModifier : IPNMLProperty
    {
        void Apply(IPNMLSelection sel);
        IPNMLSelection Execute(IPNMLSelectionRO sel);
        PNMLDocument NetToDocument(IPNMLNet net);
    }

    public interface IPNMLModifierFromRuleset : IPNMLModifier, IPNMLProperty
    {
        void LoadFromRuleset(String rulesetName);
    }

    public interface IPNMLModifierWithPrimarySelector : IPNMLModifier, PNMLProperties.IPNMLProperty
    {
        PNML.PNMLElement Primary();
    }
}
