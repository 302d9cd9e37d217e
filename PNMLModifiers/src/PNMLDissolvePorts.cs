using PNML;
using PNML.Collections;

using PNMLModifiers;
using PNMLModifiers.Collections;


/// <summary>
/// This dissolves the ports in a selection and selects the places that arise from them.
/// </summary>
public class PNMLDissolvePorts : PNMLModifier
{
  private static readonly PNMLElementModifier portDissolver = new PNMLDissolvePort();
	public override bool Applies(IPNMLSelectionRO sel)
	{
        // With no ports selected, Apply returns without changing anything.
        return !sel.Ports.IsEmpty;
	}

	public override void Apply(IPNMLSelection sel)
	{
        if (!Applies(sel))
            return;
        // The places are cloned before dissolving, so afterwards the new places can be told apart
        // from the existing ones.
        IPNMLsCountableRO<PNMLPlace> oldPlaces = sel.Net.place.Clone();
        foreach (PNMLPort port in sel.Ports)
            portDissolver.Apply(port);
        sel.RemoveDeleted();  // to remove the ports, which are not PNMLPlaces, although derived, to enable the following
        // Every place new to the net is selected, even one that did not come from a selected port.
        foreach (PNMLPlace place in sel.Net.place)
            if (!oldPlaces.Contains(place))
                sel.Add(place);
    }
}
