/*
 * Runs a timed token game on a Petri net document. It decides which transitions may consume tokens
 * and starts a job for each firing by removing the input tokens and handing the job to a task
 * processor. When the processor reports a job complete, the job's token content is copied into the
 * output places. Consumption is resolved through Consumption, consumptionFor, then the and/xor
 * variants, and finally consumptionOf. That last step takes uncased tokens first, then tokens of
 * one case, with cases tried oldest first in FIFO mode or shuffled otherwise. The state shared
 * across the methods is the document's place marking, the processor's jobs and clock, one seedable
 * random generator, and a table of the next case per emitter. The Advance and Activate methods
 * repeat produce, advance-time and consume steps, raising Consumed, Produced and TimeAdvanced
 * events and ignoring exceptions thrown by listeners.
 */
using System;
using System.Collections;
using System.Collections.Generic;

using PNMLUtilities;

using PNML;
using PNML.Collections;

namespace PNMLTokenGame
{
	/// <summary>
	/// Holds no marking of its own; every token change goes through the document's game state and
	/// every job through the task processor given at construction.
	/// </summary>
	public class PNMLGame
	{
		/// <summary>
		/// Source of the transitions and of the game state whose PlaceMarking each consumption and
		/// production edits in place.
		/// </summary>
		private readonly PNMLDocument _doc;
		/// <summary>
		/// Owns pending and complete jobs per transition and the simulated clock; startJob hands
		/// jobs to it with Accept, and TryToProduce takes them back with CompleteJob.
		/// </summary>
		private readonly IPNMLTimedTaskProcessor _taskProcessor;

		/// <summary>
		/// Backing delegates for the public events; they are null while nobody subscribes, which is
		/// why every raise below checks for null first.
		/// </summary>
		private TimeAdvancedEventHandler TimeAdvancedEvent;
		private ConsumedEventHandler ConsumedEvent;
		private ProducedEventHandler ProducedEvent;

		public PNMLGame( PNMLDocument doc, IPNMLTimedTaskProcessor tp )
		{
			_doc = doc;
			_taskProcessor = tp;
		}

		public IPNMLTimedTaskProcessor TaskProcessor
		{
			get
			{
				return _taskProcessor;
			}
		}

		/// <summary>
		/// One generator serves every random choice here: actors, transitions, places, case order,
		/// trimmed tokens and processing times. So the sequence of calls, not only the seed,
		/// determines a run.
		/// </summary>
		private readonly ISeedableUniform01RandomGenerator _rndGen = new SeedableUniform01RandomGenerator();
		private IUniform01RandomGenerator randomGenerator
		{
			get
			{
				return _rndGen;
			}
		}

		/// <summary>
		/// Live marking of the document; the token bags reached through its indexer are changed in
		/// place by startJob and TryToProduce.
		/// </summary>
		public IPNMLPlaceMarkingRO PlaceMarking
		{
			get
			{
				return _doc.GameState.PlaceMarking;
			}
		}

		/// <summary>
		/// Reseeds with a fixed value so two runs making the same sequence of calls draw the same
		/// random choices.
		/// </summary>
		public void ResetRandomGeneratorToFixed()
		{
			_rndGen.Seed = 0;
		}

		public bool EmploysRoles
		{
			get
			{
				return _doc.HasAssignedRoles;
			}
		}
		public bool MayBeAbleToCompleteCases
		{
			get
			{
				return _doc.HasCasedPathFromEmitterToCollector;
			}
		}

	
		// Normal initialization
		public void InitializeRun()
        {
            // Only timed, roleless transitions with an empty preset that have no complete job yet
            // are started here, because nothing else could trigger them before the first move.
            foreach( PNMLTransition trans in _doc.AllTransitions() )
            {
                if (
                    trans.IsTimed
                    &&
                    trans.PreRefBag.IsEmpty
                    &&
                    trans.PossibleRoles.IsEmpty
                    &&
                    !( TaskProcessor.HasCompleteJob( trans) )
                   )
                {
                    // At time zero, this transition completes.
                    var consumption   = new PNMLPlaceMarking();
                    // Zero processing time and no actor; jobFor decides the job's token content,
                    // giving an emitter a fresh case.
                    var job = jobFor( trans, consumption, null, 0 );
                    TaskProcessor.Accept( trans, job );

                    try
                    {
                        // A failing listener must not stop initialization, so its exception is
                        // swallowed.
                        if( ConsumedEvent != null) ConsumedEvent.Invoke( job, trans, consumption );
                    }
                    catch (Exception ) { }
                }
            }
            
            // Produces from every transition whose job the processor reports complete, so the
            // zero-time jobs started above can place their tokens before play begins.
            ForceAllFinishedJobs();

            return;
        }

		/// <summary>
		/// Orders cases by PNMLCase.Compare; used only for the FIFO order of input cases.
		/// </summary>
		private readonly PNMLSorter<PNMLCase> _inputCasesSorted_sorter = new PNMLSorter<PNMLCase>(PNMLCase.Compare);

		// Default is FIFO
		private bool _consumptionIsFifo = true ;
		public bool ConsumptionIsFifo
		{
			set
			{
				_consumptionIsFifo = value;
			}
			get
			{
				return _consumptionIsFifo;
			}
		}

		/// <summary>
		/// Collects every currently available actor over all of the transition's roles, so an actor
		/// in two of those roles is entered twice and is more likely to be picked. Returns null for
		/// a roleless transition or when nobody is free.
		/// </summary>
		public IPNMLActor AnyAvailableActorForTrans( PNMLTransition trans )
        {
            if( trans.PossibleRoles.IsEmpty)
                return null;

            var actors = new PNMLs<IPNMLActor>();
            foreach (PNMLRole role in trans.PossibleRoles)
                foreach( IPNMLActor actor in role.Actors )
                    if( TaskProcessor.ActorIsAvailable(actor) )
                        actors.Add( actor);
            if( actors.IsEmpty)
                return null;

            return actors.Any(randomGenerator);
        }

		/// <summary>
		/// Single-role variant used by Consumptions and ActivateTaskFromRole; a null role yields
		/// null, so callers treat a null role as "no actor needed".
		/// </summary>
		private IPNMLActor anyAvailableActorForRole( PNMLRole role )
        {
            if( role == null)
                return null;

            var actors = new PNMLs<IPNMLActor>();
            foreach( IPNMLActor actor in role.Actors )
                if( TaskProcessor.ActorIsAvailable(actor) )
                    actors.Add( actor);
            if( actors.IsEmpty)
                return null;

            return actors.Any(randomGenerator);
        }

		/// <summary>
		/// Builds the whole candidate set and makes a random pick only to test it against null, so
		/// each call scans every transition and draws from the generator.
		/// </summary>
		private bool CanConsumeAnywhere
		{
			get
			{
				return ( AnyConsumptiveTransition != null );
			}
		}

		/// <summary>
		/// True when at least one job is finished and waiting for its tokens to be produced.
		/// </summary>
		public bool CanProduceAnywhere
		{
			get
			{
				return TaskProcessor.HasAnyCompleteJob();
			}
		}

		/// <summary>
		/// Even when nothing can consume now, a pending job may complete once time advances, so the
		/// game can still move on.
		/// </summary>
		public bool CanAdvance
		{
			get
			{
                if( CanConsumeAnywhere)
					return true;
				// Might complete due to pending job
				return TaskProcessor.HasAnyPendingJob();
			}
		}

		/// <summary>
		/// Builds the weighted set of transitions that may consume now, each with weight
		/// trans.Weight. In FIFO mode, the case of each enabled transition's merged consumption is
		/// compared with the oldest seen so far. Example: if T1 is in the set with case A and T2's
		/// case B compares older (-1), the set is cleared to hold only T2. A later T3 with case B
		/// (0) joins T2, and one with case A (1) is skipped.
		/// </summary>
		private IPNMLWeightedSetRO<PNMLTransition> consumptiveTransitions
		{
			get
			{
                var candidates = new PNMLRarelyWeightedSet<PNMLTransition>();

                // If creation time is not respected, Any consumption will do
                if( !ConsumptionIsFifo)
                {
                    foreach( PNMLTransition trans in _doc.AllTransitions() )
                        if( Consumption(trans) != null )
                            candidates.SetWeight( trans, trans.Weight);
                }

                else
                {
                    // Else, we want just the transitions with the oldest cases.
                    PNMLCase oldestCase = null;

                    foreach( PNMLTransition trans in _doc.AllTransitions() )
                    {
                        PNMLPlaceMarking marking = Consumption(trans);

                        if( marking != null)
                        {
                            // The merged token content stands for the whole consumption; when it
                            // is null, the consumption counts as uncased and is compared as a null
                            // case.
                            PNMLTokenContent mergedContent = marking.Merged;
                            PNMLCase anyCase = null;

                            if( mergedContent != null)
                                anyCase = mergedContent.tokenCase;

                            switch( PNMLCase.Compare( anyCase, oldestCase ))
                            {
                                case 1:
                                    // anyCase is newer, skip this transition
                                    continue;

                                case -1:
                                    // anyCase is older than all previous ones
                                    oldestCase = mergedContent.tokenCase;
                                    candidates.Clear();
                                    candidates.SetWeight( trans, trans.Weight);
                                    break;

                                case 0:
                                    // anyCase ties the competition
                                    candidates.SetWeight( trans, trans.Weight);
                                    break;
                            }
                        }
                    }
                }

                // Any Compare result other than -1, 0 or 1 leaves the set unchanged.
                return candidates;
			}
		}
		public PNMLTransition AnyConsumptiveTransition
		{
			get
			{
                // Weighted random pick from the current candidates; CanConsumeAnywhere treats a
                // null result as "nothing can consume".
                return consumptiveTransitions.Any( randomGenerator );
			}
		}

		/// <summary>
		/// Ignores FIFO ordering and transition weights: every transition that meets crit and is
		/// token-enabled is an equal candidate.
		/// </summary>
		private PNMLTransition anyConsumptiveTransitionMeeting( PNMLPredicate<PNMLTransition> crit )
        {
            var candidates = new PNMLs<PNMLTransition>();
            foreach( PNMLTransition trans in _doc.AllTransitions() )
            {
                if( crit(trans) && (Consumption(trans) != null ))
                    candidates.Add( trans);
            }

            return candidates.Any( randomGenerator );
        }

		/// <summary>
		/// In FIFO mode being token-enabled is not enough; the transition must also be in the
		/// oldest-case set, which means its weight there must be positive.
		/// </summary>
		public bool CanConsume( PNMLTransition trans ) 
		{
            if( ConsumptionIsFifo )
                return ( consumptiveTransitions.Weight( trans) > 0 );
            else
                return( Consumption(trans) != null);
		}

		// Recurses into subnets
		public bool CanConsume( IPNMLNet net ) 
		{
            // Direct transitions are checked first; then each port or page subnet is searched
            // recursively, and the first hit ends the search.
            foreach( PNMLTransition t in net.trans)
                if( CanConsume(t))
                    return true;

			foreach( IPNMLSubnetContainer sc in net.PortsThenPages)
				if( CanConsume((IPNMLNet) sc.Subnet))
					return true;

			return false;
		}

		// Recurses into subnets
		public bool CanProduce( IPNMLNet net ) 
		{
			// Producing here only means a complete job is waiting; xor output choice is not
			// considered.
			foreach( PNMLTransition t in net.trans)
				if( CanProduceAsAnd(t))
					return true;

			foreach( IPNMLSubnetContainer ssc in net.PortsThenPages)
				if( CanProduce(ssc.Subnet))
					return true;

			return false;
		}

		/// <summary>
		/// Alternates producing all finished jobs with moving the clock forward, until the
		/// processor reports no later production time. By then every pending job has been completed
		/// and produced. Each successful advance raises TimeAdvanced.
		/// </summary>
		public void ForceAllPendingJobs()
        {
            do
            {
                ForceAllFinishedJobs();
            } while ( advanceToNextProductionTime() );
        }

		public event TimeAdvancedEventHandler TimeAdvanced
		{
			add
			{
				TimeAdvancedEvent += value;
			}
			remove
			{
				TimeAdvancedEvent -= value;
			}
		}
		/// <summary>
		/// Listeners are told the processor's next consumption time, read after the advance has
		/// taken effect.
		/// </summary>
		private bool advanceToNextProductionTime()
        {
            bool result = TaskProcessor.AdvanceToNextProductionTime();
            if( result == true && TimeAdvancedEvent != null)
				TimeAdvancedEvent( TaskProcessor.NextConsumptionTime() );
            return result;
        }

        public void ForceAllFinishedJobs()
        {
            // Cheap early exit when no job is complete.
            if( !CanProduceAnywhere)
				return;

            // Make mutable snapshot, to avoid conflict while firing
            var candidates = new PNMLs<PNMLTransition>();
            candidates.AddRange( TaskProcessor.TransitionsWithCompleteJobs() );

            foreach( PNMLTransition trans in candidates )
            {
                // A transition may have several finished jobs, so it is produced from repeatedly;
                // the null target lets an xor transition pick a random output.
                while( CanProduceAsAnd(trans))
                    TryToProduce(trans, null);
            }

            return;
        }

		/// Input tokens are not consumed here.
		/// <returns> null if not enabled w.r.t. tokens, else a consumption marking.
		/// </returns>
		public PNMLPlaceMarking Consumption( PNMLTransition trans ) 
		{
            foreach( PNMLCase tokenCase in InputCases(trans) )
            {
                PNMLPlaceMarking consumption = consumptionFor( trans, tokenCase);
                if( consumption != null )
                    return consumption;
            }

            return consumptionFor( trans, null);
        }

        /// <summary> 
		///	NOT in-place, simply creates the bag caller wants.
		///	Returns null if consumption is impossible.
		/// </summary> 
		public PNMLPlaceMarking AnyXorConsumption( PNMLTransition trans )
        {
            // A null or empty consumption is passed through unchanged, so a source transition
            // still gets its empty marking.
            var consumption = Consumption( trans);
            if( consumption == null || !consumption.HasPlaces)
                return consumption;

            // One input place is chosen at random, and every token the full consumption takes from
            // that place is kept.
            var places = new PNMLs<PNMLPlace>();
            places.AddRange( consumption );
			PNMLPlace consumedPlace = places.Any( randomGenerator );

			if( consumedPlace == null)
				return null;
			
            var result = new PNMLPlaceMarking();
            result[consumedPlace].AddBag( consumption[consumedPlace] );

            return result;
        }

		/// Chooses between and- and xor-consumption, depending on the transition.
		private PNMLPlaceMarking consumptionFor( PNMLTransition trans, PNMLCase tokenCase )
		{
            if( !trans.IsXor)
                return andConsumption( trans, tokenCase );
            else
                return xorConsumptionJoined( trans, tokenCase);
        }

		// Normal consumption in an And-Join, or just a transition not in the preset of XorJoin
		private PNMLPlaceMarking andConsumption( PNMLTransition trans, PNMLCase tokenCase )
        {
            // Each input place must supply as many tokens as its arc weight in the dereferenced
            // preset bag.
            return consumptionOf( trans, trans.PreDerefBag, tokenCase );
        }

        /// <summary>
        /// Returns the union of the consumptions possible per input place,
        /// or null if there is none.
        /// </summary>
        private PNMLPlaceMarking xorConsumptionJoined( PNMLTransition trans, PNMLCase tokenCase)
        {
            PNMLPlaceMarking cons;

            IPNMLBagRO<PNMLPlace> debitPerPlace = trans.PreDerefBag;
 
            // Source transition
            if( debitPerPlace.IsEmpty )
            {
                // A source transition fires without tokens only when no case is requested; a cased
                // request cannot be met.
                if( tokenCase == null )
                    return new PNMLPlaceMarking();
                return null;
            }

	        cons = new PNMLPlaceMarking();
            // Toggle upon success
	        bool         anySuccess  = false;
	   
	        foreach( PNMLPlace place in debitPerPlace)
	        {
	            var singlePlaceDebit = new PNMLBag<PNMLPlace>();
	            singlePlaceDebit.SetCount( place, debitPerPlace.Count(place));
	
				// Each place goes through the full guard chain of consumptionOf separately, so
				// processor, actor and inhibitor checks repeat per place.
				PNMLPlaceMarking aCons = consumptionOf( trans, singlePlaceDebit, tokenCase );
                if( aCons != null )
                {
                    cons[place].AddBag( aCons[place] );
                    anySuccess = true;
                }
	        }
	
	        if( !anySuccess )
		        return null;
		
		    return cons;
        }

		/// Shared by rest of Consumption methods.
		private PNMLPlaceMarking consumptionOf( PNMLTransition trans, IPNMLBagRO<PNMLPlace> debitPerPlace, PNMLCase tokenCase ) 
		{
            // Task processor must accept the job
            if( !TaskProcessor.CanAccept(trans,  tokenCase ))
                return null;

            // An actor must be available if the transition has roles
            if(!trans.PossibleRoles.IsEmpty && AnyAvailableActorForTrans( trans ) == null )
                return null;

            // Roleless source transitions start only one job at a time
            if( trans.PreRefBag.IsEmpty &&
                trans.PossibleRoles.IsEmpty &&
                TaskProcessor.NrPendingJobs(trans) > 0 )
                return null;

            // No inhibitor may block
            if( isInhibited(trans, tokenCase) )
                return null;

			// Nothing to consume
			if( debitPerPlace.IsEmpty)
			{
				if( tokenCase == null )
					return new PNMLPlaceMarking();
				return null;
			}
			// This consumption marking occurs in two phases, 1) uncased tokens, 2) tokens of tokenCase
            var consumptionMarking = new PNMLPlaceMarking();
            // Records the shortfall per place; fully covered places get count zero, so the bag is
            // empty once every place is satisfied.
            var place2nrUnsatisfied = new PNMLBag<PNMLPlace>();
            // First cut, take uncased tokens
			foreach( PNMLPlace place in debitPerPlace )
            {
                // Starts from the arc weight and counts down once per uncased token taken,
                // stopping as soon as the weight is met.
                int nrUnsatisfied = debitPerPlace.Count(place);

                foreach( PNMLTokenContent toCo in PlaceMarking[place] )
                {
                    if( toCo.tokenCase == null)
                    {
                        consumptionMarking[place].Add( toCo );
                        if( --nrUnsatisfied == 0)
                            break;
                    }
                }

                place2nrUnsatisfied.SetCount( place, nrUnsatisfied);
            }

            // No compromise needed, solution ready
            if( place2nrUnsatisfied.IsEmpty)
                return consumptionMarking;

            // Without a tokenCase, the remainder can't be satisfied
            if( tokenCase == null)
                return null;

            // Second cut, take tokens of tokenCase
            var casedConsumption = new PNMLPlaceMarking();
            // Only places still short are revisited, this time taking tokens of exactly tokenCase.
            foreach( PNMLPlace place in place2nrUnsatisfied)
            {
                int nrUnsatisfied = place2nrUnsatisfied.Count(place);

                foreach( PNMLTokenContent toCo in PlaceMarking[place] )
                {
                    if( toCo.tokenCase == tokenCase )
                    {
                        casedConsumption[place].Add( toCo );
                        --nrUnsatisfied;
                    }

                    // Checked after every token rather than only on a match, so the scan stops as
                    // soon as the place is covered.
                    if( nrUnsatisfied == 0 )
                        break;
                }

                // Some place can't be satisfied
                if( nrUnsatisfied > 0 )
                {
                    // All or nothing: if one place stays short, the cased tokens collected from
                    // other places are discarded too.
                    casedConsumption = null;
                    break;
                }
            }

            // Phase-one tokens stay in the result, so a consumption can mix uncased tokens with
            // tokens of one case.
            if( casedConsumption != null )
            {
                // Merge suitable elements into existing marking
                foreach( PNMLPlace place in casedConsumption )
                    consumptionMarking[place].AddBag( casedConsumption[place] );

                return consumptionMarking;
            }

            return null;
        }

        /// <summary>
        /// Lists the case of every token in the case-sensitive input places, one entry per token.
        /// Duplicates therefore repeat, and uncased tokens add null entries; case-insensitive
        /// places contribute nothing.
        /// </summary>
        private IPNMLEnumerable<PNMLCase> _inputCases( PNMLTransition trans )
        {
            var result = new PNMLs<PNMLCase>();
            foreach( PNMLRefOrPlace rOp in trans.Preset )
            {
                if( rOp.MyPlace.IsCaseSensitive == true )
			        foreach( PNMLTokenContent toCo in PlaceMarking[ rOp.MyPlace ] )
                    {
                        // Shameless repetition for duplicate cases
                        result.Add( toCo.tokenCase );
			        }
            }

            return result;
        }
        private IPNMLEnumerable<PNMLCase> _inputCasesSorted( PNMLTransition trans )
        {
            // Ordered by PNMLCase.Compare, the same ordering consumptiveTransitions uses to find
            // the oldest case.
            return _inputCasesSorted_sorter.Sorted( _inputCases( trans));
        }

        /// <summary>
        /// Shuffles by drawing one case at a time with the shared generator and removing it, so
        /// each draw advances the generator.
        /// </summary>
        private IPNMLEnumerable<PNMLCase> _inputCasesRandomized( PNMLTransition trans )
        {
            var notSorted = new PNMLs<PNMLCase>();
            notSorted.AddRange( _inputCases(trans));

            var sorted = new PNMLs<PNMLCase>();

            while( !notSorted.IsEmpty)
            {
                PNMLCase toCo = notSorted.Any(randomGenerator);
                sorted.Add( toCo);
                notSorted.Remove( toCo );
            }

            return sorted;
        }

		public IPNMLEnumerable<PNMLCase> InputCases( PNMLTransition trans )
		{
            if( ConsumptionIsFifo )
                return _inputCasesSorted( trans );
            else
                return _inputCasesRandomized( trans);
        }

		/// <summary>
		/// List of tasks that can be started for the role (null for roleless tasks)
		/// </summary>
		/// <param name="role"></param>
		/// <returns>
		/// A list of <see cref="PNMLTask"/>
		/// </returns>
		public IPNMLsCountableRO<PNMLTask> Consumptions( PNMLRole role )
		{
			var result = new PNMLs<PNMLTask>();

            if( role != null && anyAvailableActorForRole(role) == null )
                return result;

			foreach( PNMLTransition trans in consumptiveTransitions )
            {
                if( transAndRoleAgree(trans,role))
                {
                    // Stays true unless a cased task was added in FIFO mode, which is the only
                    // place it is cleared.
                    bool consumeSimply = true;
					foreach( PNMLCase toCo in InputCases(trans))
                    {
                        if( consumptionFor(trans, toCo) != null)
                        {
                            result.Add( new PNMLTask(trans, toCo ) );
                            if( ConsumptionIsFifo )
                            {
                                consumeSimply = false;
                                break;
                            }
                        }
                    }

                    // No luck with sensitive inputs, maybe plain ones?
                    if( consumeSimply)
                    {
                        PNMLPlaceMarking uncasedConsumption = consumptionFor(trans,null);
                        if( uncasedConsumption != null )
                        {
                            // An emitter's task carries the case it will create; NextEmitterCase
                            // stores it so the later job receives the same case.
                            if( trans.IsEmitter )
                                result.Add( new PNMLTask(trans, NextEmitterCase( trans)));
                            else
                                result.Add( new PNMLTask(trans, (PNMLCase) null));
                        }
                    }
                }
            }

            return result;
		}

		/// <summary>
		/// A null role matches only roleless transitions; a real role must be among the
		/// transition's possible roles.
		/// </summary>
		static private bool transAndRoleAgree(PNMLTransition trans, PNMLRole role )
        {
            if( role == null)
                return trans.PossibleRoles.IsEmpty;
            else
                return trans.PossibleRoles.Contains( role);
        }

		/// <summary>
		/// Common prerequisite to consumption method.
		/// </summary>
		/// <returns>
		/// false if transition has a role and actor is inappropriate
		/// unless it's null, in which case it must have no role at all
		/// </returns>
		/// <param name='actor'>
		/// Actor, null for simulating assigning nobody.
		/// </param>
		private bool actorIsValid( IPNMLActor actor, PNMLTransition trans )
        {
            if( actor == null)
                return true;

			if( !trans.PossibleRoles.Contains( actor.Role ))
				return false;

			if( !TaskProcessor.ActorIsAvailable( actor))
				return false;

			return true;
        }


        /// <summary>
        /// For an xor transition, Consumption already returns the union of all feasible input
        /// places, so this consumes from every one of them.
        /// </summary>
        public bool TryToConsumeAsAnd( PNMLTransition trans, IPNMLActor actor) 
		{
            if( !actorIsValid( actor, trans ) )
                return false;

			PNMLPlaceMarking debit = Consumption(trans );

			if( debit == null)
                return false;

            startJob( trans, debit, actor);

            return true;
        }

		/// <summary>
		/// Uses the full consumption, then keeps only the chosen place and trims it to one token by
		/// random removal. Example: if debit[P] holds three tokens, two are dropped at random and
		/// one is consumed. It fails when the chosen place contributes nothing.
		/// </summary>
		public bool TryToConsumeAsXor( PNMLTransition trans, PNMLPlace place, IPNMLActor actor) 
		{
            if( !actorIsValid( actor, trans ) )
                return false;

			PNMLPlaceMarking debit = Consumption(trans );
			if( debit == null )
                return false;

            if( debit[place].Count < 1 ) 
                return false;

            PNMLPlaceMarking xorDebit = new PNMLPlaceMarking();
            xorDebit[place].AddBag( debit[place] );
            while( xorDebit[place].Count > 1)
                xorDebit[place].RemoveAny( randomGenerator );

        	startJob( trans, xorDebit, actor );
            return true;
        }

		/// <summary>
		/// Any uncased token in an inhibitor place blocks the transition. When a case is given,
		/// tokens of that case block as well, while tokens of other cases do not.
		/// </summary>
		private bool isInhibited( PNMLTransition trans, PNMLCase tokenCase )
		{
			foreach(PNMLRefOrPlace rOp in trans.AdjacentRefOrPlaces("inhibitor"))
            {
                IPNMLTokenBag cant_consume = PlaceMarking[rOp.MyPlace];

				// 1. Must be no uncased tokens at all in the place to allow this to fire
				if( !cant_consume.Cased((PNMLCase)null).IsEmpty)
		            return true;

				// 2. Must be no tokens of the case in the place to allow this to fire
				if( tokenCase != null && !cant_consume.Cased(tokenCase).IsEmpty)
                    return true;
            }

            return false;
        }


        /// <summary>
        /// Validates a caller-built marking before starting a job, and returns the job or null. Its
        /// case comes from the merged content. Each place must hold enough tokens of that case, or
        /// uncased tokens for a case-insensitive place. The required amount is the arc weight for
        /// an and transition; for an xor transition it is the marking's own count, so every token
        /// must match. An xor marking may name at most one place, and an and marking must name at
        /// least as many places as the preset.
        /// </summary>
        public PNMLJob TryToConsume( PNMLTransition trans, PNMLPlaceMarking cons, IPNMLActor actor ) 
		{
            if( !actorIsValid( actor, trans ) )
                return null;

            // First check inhibitors
			PNMLTokenContent cont = cons.Merged;
			var tokenCase = cont == null ? null : cons.Merged.tokenCase;
            if( isInhibited(trans, tokenCase))
                return null;

            // Next check token counts
            var debitPerPlace = trans.IsXor ? cons : trans.PreDerefBag;
            int found = 0;
            foreach( PNMLPlace op in cons )
            {
                PNMLCase opTc = tokenCase;
				if( !op.IsCaseSensitive)
                    opTc = null;
                if( cons[op].Cased(opTc).Count < debitPerPlace.Count(op))
                    return null;
                ++found;
            }

            // Check number of places consumed from
            if( trans.IsXor)
            {
                if( found > 1 )
                    return null;
            }
            else
                foreach( PNMLPlace op in debitPerPlace )
                {
                    if( found == 0)
                        return null;
                    --found;
                }

            // Safe to greenlight the gesture
            return startJob( trans, cons, actor );
		}

		/// <summary>
		/// Tokens are removed before the job is accepted and before the event is raised, so
		/// listeners already see the reduced marking. The processing time is drawn from the
		/// transition's distribution.
		/// </summary>
		private PNMLJob startJob(PNMLTransition trans, PNMLPlaceMarking consumption, IPNMLActor actor)
        {
            // Do the dirty deed.
            foreach( PNMLPlace op in consumption )
                PlaceMarking[op].RemoveBag( consumption[op] );

            {
                PNMLJob job = jobFor( trans, consumption, actor, processingTimeFor( trans) );
                TaskProcessor.Accept( trans, job );

                // Listener exceptions are ignored.
                try
                {
                    if( ConsumedEvent != null) ConsumedEvent.Invoke( job, trans, consumption );
                }
                catch (Exception ) { }

                return job;
            }
        }

		public event ConsumedEventHandler Consumed
		{
			add
			{
				ConsumedEvent += value;
			}
			remove
			{
				ConsumedEvent -= value;
			}
		}

		// Side-effects: creates the next case if needed
		public PNMLCase NextEmitterCase( PNMLTransition trans )
		{
			if( !trans.IsEmitter )
				return null;
			if( !_emitter2nextCase.Contains( trans) )
				_emitter2nextCase.Add( trans, new PNMLCase() );
			return (PNMLCase) _emitter2nextCase[trans];
		}

		/// <summary>
		/// Maps each emitter transition to the case its next job will carry.
		/// </summary>
		private readonly Hashtable _emitter2nextCase = new Hashtable();
		/// <summary>
		/// The job's work is the merged content of the consumption, or uncased content when there
		/// is none. An emitter always gets its remembered next case instead, and that entry is then
		/// removed so the following job gets a fresh case.
		/// </summary>
		private PNMLJob jobFor(PNMLTransition trans, IPNMLPlaceMarkingRO consumption, IPNMLActor actor, double processingTime )
        {
            PNMLTokenContent work = consumption.Merged;
            if( work == null)
            {
                if( trans.IsEmitter)
                {
                    work = new PNMLTokenContent(NextEmitterCase(trans), null);
                    _emitter2nextCase.Remove(trans);
                }
                else
                    work = new PNMLTokenContent(null, null);
            }
            else if( trans.IsEmitter)
            {
                work = new PNMLTokenContent(NextEmitterCase(trans));
                _emitter2nextCase.Remove(trans);
            }

            return new PNMLJob( work,  actor,  processingTime );
        }

		/// <summary>
		/// Drawn from the transition's own distribution using the shared generator.
		/// </summary>
		private double processingTimeFor( PNMLTransition trans)
        {
            return trans.ProcessingTime( _rndGen );
        }

		/// Only verifies if a job of trans is completed.
		public bool CanProduceAsAnd( PNMLTransition trans )
        {
            return TaskProcessor.HasCompleteJob(trans);
        }

		/// <summary>
		/// True only when a job is complete and the postset names at most one place, meaning no
		/// choice of output is needed.
		/// </summary>
		public bool CanProduceAsXor( PNMLTransition trans)
        { 
			if( !CanProduceAsAnd(trans) )
				return false;
            var diversions = new PNMLs<PNMLPlace>();
            foreach( PNMLRefOrPlace rOp in trans.Postset)
                diversions.Add( rOp.MyPlace );
            return( diversions.IsEmpty || diversions.IsSingleton );
        }

        /// <summary>
        /// Completes one job and writes its effects. It first resolves the xor target, picking a
        /// random output when none is given or the given one is not an output. Next it clears reset
        /// places and raises Consumed for the cleared tokens. It then adds NrTokensProduced copies
        /// of the job's work on each output arc, only toward the target place for an xor
        /// transition, and finally raises Produced.
        /// </summary>
        public PNMLJob TryToProduce( PNMLTransition trans, PNMLRefOrPlace xorTarget ) 
		{
            if( !CanProduceAsAnd( trans ) )
                return null;

            PNMLJob job = TaskProcessor.CompleteJob(trans);
            if( job == null)
                return null;

            var xorTargets = trans.IsXor ? trans.PostDerefBag : null;
            
            // Pick any output if the xor target is missing or not an output
            if( xorTargets != null && !xorTargets.IsEmpty)
            {
                if( xorTarget == null || xorTargets.Count(xorTarget.MyPlace) == 0 )
                    xorTarget = trans.AnyOutput( randomGenerator);
            }

            var cleanedPlaces = new PNMLPlaceMarking();
            foreach( PNMLRefOrPlace rRop in trans.AdjacentRefOrPlaces("reset"))
            {
                // An uncased job empties the reset place completely. Those tokens are not
                // gathered, so no Consumed event reports them.
                if( job.Work.tokenCase == null)
                    PlaceMarking[rRop.MyPlace].Clear();
                else
                {
                    // Gather up cases to clean out
                    var sweep = new PNMLUniformlyCasedTokenBag();
                    // A cased job removes only uncased tokens and tokens of its own case. Example:
                    // {null, A, B} with job case A loses null and A, and B stays.
                    foreach( PNMLTokenContent toCo in PlaceMarking[rRop.MyPlace] )
                        if( (toCo.tokenCase == null) || (toCo.tokenCase == job.Work.tokenCase ))
                            sweep.Add(toCo);

                    PlaceMarking[rRop.MyPlace].RemoveBag( sweep );
                    cleanedPlaces[rRop.MyPlace].AddBag( sweep );
                }
            }

            if( !cleanedPlaces.HasNoTokens)
            {
                try
                {
                    if( ConsumedEvent != null) ConsumedEvent.Invoke( job, trans, cleanedPlaces);
                }
                catch (Exception ) { }
            }

            var production = new PNMLPlaceMarking();

            foreach( PNMLArc adjArc in trans.OutputArcsWithVirtual)
            {
                // OutputArcsWithVirtual should promise this:
                var adjTpArc = (PNMLTransPlaceArc) adjArc;

                if( trans.IsXor && adjTpArc.placeNode.MyPlace != xorTarget.MyPlace)
                    continue;

                // Example: with NrTokensProduced of 3, three copies of the same work content are
                // added to the place and recorded in the production.
                for( int j = 0; j < adjTpArc.NrTokensProduced; j++)
                {
                    PlaceMarking[adjTpArc.placeNode.MyPlace].Add( job.Work);
                    production[adjTpArc.placeNode.MyPlace].Add( job.Work);
                }
            }

            try
            {
                if( ProducedEvent != null) ProducedEvent.Invoke( job, trans, production);
            }
            catch (Exception ) { }
            
            return job;
        }

		public event ProducedEventHandler Produced
		{
			add
			{
				ProducedEvent += value;
			}
			remove
			{
				ProducedEvent -= value;
			}
		}

		/// <summary>
		/// The clock moves only when nothing can produce or consume right now, so immediate moves
		/// always take precedence over time.
		/// </summary>
		private bool tryToAdvanceTime()
        {
            if( CanProduceAnywhere || CanConsumeAnywhere)
                return false;
            return advanceToNextProductionTime();
        }

        /// <summary>
        /// Advances time if idle, then produces every complete job it can. An xor transition is
        /// produced automatically only while it has a single output, so jobs needing an output
        /// choice are left for the player. It returns early when such jobs remain; otherwise it
        /// tries to advance time, which can complete more jobs and repeat the loop. Nothing is
        /// consumed here, and the result is true if anything happened.
        /// </summary>
        public bool TryToAdvanceToNextConsumptionOrDisambiguation()
        {
			bool result = false;
			if( tryToAdvanceTime())
				result = true;

            while( CanProduceAnywhere)
            {
                // Snapshotting
                var candidates = new PNMLs<PNMLTransition>();
                candidates.AddRange( TaskProcessor.TransitionsWithCompleteJobs() );

				foreach( PNMLTransition trans in candidates )
				{
					if( trans.IsXor)
						while( CanProduceAsXor(trans))
						{
							if(  TryToProduce(trans,null) != null )
							{
								result = true;
							}
							else
								break;
						}
					else
						while( TryToProduce(trans,null) != null )
							result = true;
				}

                // Anything still producible after the pass is an xor job waiting for the player to
                // choose an output place.
                if( CanProduceAnywhere )				               
					return result;
				
				if( tryToAdvanceTime())
					result = true;
			}
			return result;
        }
 
        /// <summary>
        /// Automates all roleless activity in rounds. Each round advances time when idle, produces
        /// every complete job (xor jobs to a random output) and consumes one random enabled
        /// roleless transition. Rounds repeat until one makes no progress, which leaves only moves
        /// that need a roled transition, or none at all. Returns true if any round progressed.
        /// </summary>
        public bool TryToAdvanceToNextRoledConsumption()
        {
			bool result = false;

            bool progress;
            do
            {
                progress = false;

                if( tryToAdvanceTime())
                    progress = true;

                // Snapshotting
                var candidates = new PNMLs<PNMLTransition>();
                candidates.AddRange( TaskProcessor.TransitionsWithCompleteJobs() );

				foreach( PNMLTransition trans in candidates )
                    while( TryToProduce(trans,null) != null )
                        progress = true; 

				// The candidate is picked uniformly among enabled roleless transitions, without
				// FIFO ordering.
				PNMLTransition anyConsumptive = anyConsumptiveTransitionMeeting( hasNoRole );
    			if( anyConsumptive != null && tryToConsumeArbitrarily(anyConsumptive) )
                    progress = true; 
				   				    
                // Once true, the result stays true for the rest of the loop.
                result = result? true : progress;
           
            } while( progress );

            return result;

        }

		static bool hasNoRole( PNMLTransition trans) {
			return trans.PossibleRoles.IsEmpty;
		}


        /// <summary>
        /// Picks a random available actor (null for roleless transitions). For an xor transition it
        /// also picks a random input place; one with no input places consumes like an and
        /// transition.
        /// </summary>
        private bool tryToConsumeArbitrarily( PNMLTransition trans )
        {
            var actor = AnyAvailableActorForTrans(trans);

            if( trans.IsXor)
            {
				var places = trans.PreDerefSet;
				if( places.IsEmpty)
	                return TryToConsumeAsAnd( trans, actor );
                return TryToConsumeAsXor( trans, places.Any(randomGenerator), actor);
            }
            else
                return TryToConsumeAsAnd( trans, actor );
        }

        /// <summary>
        /// Maps places where a choice must be made to the xor transition that needs it;
        /// empty if a place would be claimed by more than one transition.
        /// </summary>
        /// <param name='net'>
        /// Net to check
        /// </param>
        public IPNMLMapping<PNMLElement, PNMLElement> DisambiguatingPlaces( IPNMLNet net)
        {
            var result = new PNMLMapping<PNMLElement,PNMLElement>();

            if( CanProduceAnywhere)
            {
				// Test all xorJoins that can produce
                foreach( PNMLTransition trans in net.trans)
                {
					if( trans.IsXor && CanProduceAsAnd(trans))
                    {
                        var postset = trans.Postset;
                        if( postset.Count > 1)
                            foreach( PNMLRefOrPlace refOrPlace in postset)
                            {
                                if( result.Of( refOrPlace) != null)
                                    return new PNMLMapping<PNMLElement, PNMLElement>();

                                result.SetOf( refOrPlace, trans );
                            }
                    }
				}
			}

			else
			{
                foreach( PNMLTransition trans in net.trans)
                {
                    if( trans.IsXor)
                    {
                        IPNMLsCountableRO<PNMLRefOrPlace> preset = trans.Preset;
                        PNMLPlaceMarking debit = Consumption(trans);
                        if( debit == null || !debit.HasTokensInMultiplePlaces)
                            continue;

						foreach( PNMLRefOrPlace refOrPlace in preset )
                            if( result.Of( refOrPlace) != null)
                                return new PNMLMapping<PNMLElement,PNMLElement>();
							else if( debit.Count(refOrPlace.MyPlace) > 0)
                                result.SetOf( refOrPlace, trans );
                    }
                }
            }

            return result;
        }

		/// <summary>
		/// Starts one task for a role's actor; a null role means no actor. An emitter ignores the
		/// given case, since it creates its own. For an xor transition with tokens in several
		/// places, one random place and one token of the case are kept. The result is that of the
		/// follow-up advance, not of the consumption itself.
		/// </summary>
		public bool ActivateTaskFromRole( PNMLTransition trans, PNMLCase tokenCase, PNMLRole role )
        {
			IPNMLActor actor = anyAvailableActorForRole(role);
            if( role != null && actor == null)
				return false;
			if( trans.IsEmitter)
				tokenCase = null;

			PNMLPlaceMarking  choice = consumptionFor( trans, tokenCase );
			if( choice == null )
				return false;

			// select one place for an xor
			if( trans.IsXor && choice.HasTokensInMultiplePlaces)
			{
				var pls = new PNMLs<PNMLPlace>();
				pls.AddRange( choice );
				PNMLPlace place = pls.Any(randomGenerator);
				PNMLPlaceMarking screened = new PNMLPlaceMarking();
				screened[place].Add( choice[place].Cased(tokenCase).One());
				choice = screened;
			}

			if( TryToConsume(trans, choice, actor) == null)
				return false;

            return TryToAdvanceToNextConsumptionOrDisambiguation();
        }


		/// <summary>
		/// Refuses while the transition still has a complete job or the actor is busy. When an xor
		/// consumption spans several places nothing is consumed, and true tells the caller that a
		/// place must be chosen next, through ActivateInManualGameModePickingAnActorP.
		/// </summary>
		public bool ActivateInManualGameMode( PNMLTransition trans, IPNMLActor actor )
        {
			if( CanProduceAsAnd(trans))
				return false;
			if( actor != null && !TaskProcessor.ActorIsAvailable(actor))
				return false;

			if(!CanConsume(trans))
				return false;

			PNMLPlaceMarking  consumption = Consumption(trans);
			if( consumption != null && !(trans.IsXor && consumption.HasTokensInMultiplePlaces))
            {
				TryToConsumeAsAnd( trans, actor);
				TryToAdvanceToNextConsumptionOrDisambiguation();
			}

            return true;
        }


        /// <summary>
        /// Resolves the clicked place to its transition through DisambiguatingPlaces of the place's
        /// container. If that transition's job is complete, it produces toward this place;
        /// otherwise it consumes from it using a random available actor. True is returned once a
        /// transition is found, whatever the produce or consume step did.
        /// </summary>
        public bool ActivateInManualGameModePickingAnActorP( PNMLRefOrPlace refOrPlace )
        {
			PNMLTransition trans =  (PNMLTransition) (DisambiguatingPlaces(refOrPlace.Container).Of(refOrPlace));
            if( trans == null)
				return false;

            if( CanProduceAsAnd(trans))
                TryToProduce( trans, refOrPlace);
			else
			{
				IPNMLActor actor = AnyAvailableActorForTrans(trans);
				if( trans.IsXor)
					TryToConsumeAsXor( trans, refOrPlace.MyPlace, actor);
				else
					TryToConsumeAsAnd( trans, actor );
			}
            TryToAdvanceToNextConsumptionOrDisambiguation();

            return true;
		}

		/// <summary>
		/// Does the same steps as the other startJob overload but accepts a read-only marking; the
		/// processing time again comes from processingTimeFor.
		/// </summary>
		private PNMLJob startJob(PNMLTransition trans, IPNMLPlaceMarkingRO consumption, IPNMLActor actor, double processingTime)
        {
            // Do the dirty deed.
            foreach( PNMLPlace op in consumption )
                PlaceMarking[op].RemoveBag( consumption[op] );

            {
                PNMLJob job = jobFor( trans, consumption, actor, processingTimeFor( trans) );
                TaskProcessor.Accept( trans, job );

                // Listener exceptions are ignored.
                try
                {
                    if( ConsumedEvent != null) ConsumedEvent.Invoke( job, trans, consumption );
                }
                catch (Exception ) { }

                return job;
            }
        }

        /// <summary>
        /// Applies one half of a firing. The consumption half is refused while a complete job
        /// waits, and it uses the full Consumption (the union of places for an xor) with a random
        /// available actor. The production half lets an and transition use its outputs, while an
        /// xor transition uses the first place in the half-firing's tokens; with no tokens it
        /// returns null.
        /// </summary>
        public PNMLJob Apply( PNMLHalfFiring hf )
        {
            if( hf == null)
                return null;

            PNMLTransition trans = hf.Transition;

            if( hf.IsConsumption )
            {
                if( CanProduceAsAnd(trans))
                    return null;

                PNMLPlaceMarking consumption = Consumption(trans);
                if( consumption == null)
                    return null;

                return startJob( trans, consumption, AnyAvailableActorForTrans(trans), trans.ProcessingTime(randomGenerator));
            }
            else
            {
                if( !hf.Transition.IsXor )
                    return TryToProduce( hf.Transition, null );

                foreach( PNMLPlace place in hf.Tokens )
                    return TryToProduce( hf.Transition, place);

                return null;
            }
        }

        /// <summary>
        /// The tokens are those removed by a consumption, or those swept from reset places during
        /// production.
        /// </summary>
        public delegate void ConsumedEventHandler(  PNMLJob job, PNMLTransition trans, IPNMLPlaceMarkingRO tokens );
        public delegate void ProducedEventHandler(  PNMLJob job, PNMLTransition trans, IPNMLPlaceMarkingRO production );
        /// <summary>
        /// The now value is the processor's next consumption time, read right after a successful
        /// advance.
        /// </summary>
        public delegate void TimeAdvancedEventHandler( double now );
	}
}
