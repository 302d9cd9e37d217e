/*
 * Callback types for reporting an id with its name and for testing a selection.
 */
namespace PNML {
    public delegate void              IDNamer(string id, string name);
    public delegate bool  PNMLSelectionPredicate(IPNMLSelectionRO sel);
}
