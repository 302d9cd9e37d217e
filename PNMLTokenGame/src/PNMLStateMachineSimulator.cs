/*
 * Runs the net as a state machine that follows one token. It starts at the first marked place
 * found in the game's marking and picks one of that place's output transitions at random by
 * weight. It then picks an output of that transition at random, consumes one token from the
 * current place and produces at the chosen place. The walk ends when a halt or the stop criterion
 * applies, when no transition or output is found, or when consuming or producing fails.
 */
using System;
using PNML.Collections;
using PNMLUtilities;
using System.Collections;
using PNML;
using System.ComponentModel;

namespace PNMLTokenGame
{
	public class PNMLStateMachineSimulator : PNMLSimulator
	{
		readonly Uniform01RandomGenerator rndGen = new Uniform01RandomGenerator();
		Hashtable anyOutput_pPost = null;

		public PNMLStateMachineSimulator(PNMLGame game, Predicate stopCriterionMet, ISynchronizeInvoke asyncRunEndObserver)
			: base(game, stopCriterionMet, asyncRunEndObserver)
		{
		}

		/// <summary>
		/// Builds a per-place weighted set of output transitions for every place of the net once,
		/// on first call, then picks one at random by weight.
		/// </summary>
		PNMLTransition anyOutput(PNMLPlace place)
		{
			if (anyOutput_pPost == null)
			{
				anyOutput_pPost = new Hashtable();
				PNMLPlace p;
				PNMLWeightedSet<PNMLTransition> thisPPost;
				{
					{
						foreach (PNMLPlace q in place.Document.AllPlaces())
						{
							p = q;
							thisPPost = new PNMLWeightedSet<PNMLTransition>();
							foreach (PNMLTransition t in p.PostDerefSet)
							{
								thisPPost.SetWeight(t, t.Weight);
							}

							anyOutput_pPost.Add(p, thisPPost);
						}
					}
				}
			}

			return ((PNMLWeightedSet<PNMLTransition>)(anyOutput_pPost[place])).Any(rndGen);

		}

		public override void Run()
		{
			PNMLPlace current = null;

			foreach (PNMLPlace place in Game.PlaceMarking)
			{
				if (!place.Marking.IsEmpty)
				{
					current = place;
					break;
				}
			}

			while (!MustStop && current != null)
			{
				PNMLTransition t = anyOutput(current);

				if (t == null) return;

				PNMLRefOrPlace nextRefOrP = t.AnyOutput(rndGen);

				if (nextRefOrP == null) current = null;
				else
				{
					PNMLPlace next = nextRefOrP.MyPlace;

					PNMLPlaceMarking pm = new PNMLPlaceMarking();
					// Only one token, drawn at random from the current place's marking, is
					// consumed, so any other tokens there stay put.
					pm[current].Add(Game.PlaceMarking[current].Any(rndGen));

					// A null result from consuming here, or from producing below, ends the run at
					// once.
					if (null == Game.TryToConsume(t, pm, null))
					{
						return;
					}

					if (null == Game.TryToProduce(t, next))
					{
						return;
					}

					current = next;
				}
			}
		}
	}
}
