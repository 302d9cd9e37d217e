/*
 * Declares the single check that every property runs on a read-only selection.
 */
using PNML;

namespace PNMLProperties {
    public interface IPNMLProperty {
        bool Applies(IPNMLSelectionRO sel);
    }
}
