/*
 * Declares a property that can also return a counterexample selection.
 */
using PNML;

namespace PNMLProperties {
	public interface IPNMLLocalProperty : IPNMLProperty {
		IPNMLSelection CounterExample(IPNMLSelectionRO sel);
	}
}
