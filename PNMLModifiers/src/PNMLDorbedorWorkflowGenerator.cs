/*
 * Gives the weighted random base three modifiers: a trivial workflow with a token, transition
 * interjection and intermediate place connection.
 */
using PNML;
using PNML.Collections;

namespace PNMLModifiers
{
	public class PNMLDorbedorWorkflowGenerator : PNMLWeightedRandomModifier
	{
		public PNMLDorbedorWorkflowGenerator()
			: base(new IPNMLModifier[]
			{
				new PNMLInitialModifier(new PNMLTrivialPWorkflowWithToken()),
				new PNMLTransitionInterjection(),
				new PNMLIntermediatePlaceConnector()
			})
		{ }
	}
}
