using System;		// for Exception

using System.Drawing;
using PNML.Observation;


using PNML.Collections;


using PNMLUtilities;

using Namespace = System.String;

namespace PNML
{
	//#######################################################################
	/// <summary>
	/// The PNMLTransition class. 
	/// Models the transitions to which arcs are attached.
	/// </summary>

	public sealed class PNMLTransition : PNMLProcess, IPNMLPlaceOrTransition
	{   		
		//.......................................................................
		// DATA 

		/// <summary>
		/// set of roles that are in charge of a transition
		/// </summary>
		readonly PNMLs<PNMLRole> _possibleRoles = new PNMLs<PNMLRole>();

		/// <summary>
		/// Weights on output arcs to place
		/// </summary>
		readonly PNMLWeightedSet<PNMLRefOrPlace> _outputWeights = new PNMLWeightedSet<PNMLRefOrPlace>();

		/// <summary>
		/// the form used for drawing
		/// </summary>
		string  _form = null;

		/// <summary>
		/// weight of the transition
		/// </summary>
		private double _weight = 1;

		/// <summary>
		/// xor service, if true, fires a single place, not every place in the postset
		/// </summary>
		private bool   _isXor = false;

		/// <summary>
		/// basic colored gamma service parameters.
		/// </summary>
		private double _processingCostFixed = 0;

		/// <summary>
		/// basic colored gamma service parameters.
		/// </summary>
		private double _processingCostPerTimeUnit = 0;

		/// <summary>
		/// default time, for non-timed systems
		/// </summary>
		static double _defaultTime = 0;

		/// <summary>
		/// processing time service
		/// </summary>
		readonly PNMLUtilities.GammaDistribution _processingTime = new GammaDistribution ();

		/// <summary>
		/// observatory used to handle updating the net when one job of the token changes
		/// </summary>
		readonly Observatory _changeObservatory = new Observatory();

		//#######################################################################
		// FACTORIES

		//-----------------------------------------------------------------------
		/// <summary>
		/// Constructor
		///
		/// Id will be assigned
		/// </summary>
		/// <param name="parent">the net containing the node, <c>null</c> for orphans</param>
		/// <param name="dimension">size in pixels</param>
		/// <param name="center">center coordinates</param>
		/// <param name="isXor">pass to the constructor a value saying whether the transition is Xor or not</param>
		public PNMLTransition(bool isXor, Point center, Size size, IPNMLNet parent)
			: base(center,size,parent)
		{
			// Both constructors perform the same setup; keep them in step.
			IsXor = isXor;
			// Reads the static DefaultTime when the transition is built; later changes to it do
			// not affect existing transitions.
			_processingTime.Mean = _defaultTime;
			_processingTime.Deviation = 0;
			// EnforceConstraints runs on every notification of _changeObservatory.
			_changeObservatory.OnChange(new ObserverDelegate(EnforceConstraints));
			Deleting += new DeletingEventHandler(onDelete);
		}

		//-----------------------------------------------------------------------
		/// <summary>
		/// Constructor
		/// </summary>
		/// <param name="isXor">pass to the constructor a value saying whether the transition is Xor or not</param>
		/// <param name="parent">the net containing the node, <c>null</c> for orphans</param>
		/// <param name="dimension">size in pixels</param>
		/// <param name="center">center coordinates</param>
		/// <param name="id">initial value of the node id</param>
		public 
			PNMLTransition(bool isXor, Point center, Size size, IPNMLNet parent, Namespace id)
			: base(center,size,parent,id)
		{
			IsXor = isXor;
			_processingTime.Mean = _defaultTime;
			_processingTime.Deviation = 0;
			_changeObservatory.OnChange(new ObserverDelegate(EnforceConstraints));
			Deleting += new DeletingEventHandler(onDelete);
		}

		//-----------------------------------------------------------------------
		private void onDelete(IDeletable d)
		{
			// Unhooks itself first so the handler runs once per transition.
			Deleting -= new DeletingEventHandler(onDelete);
			// Drops this transition's marking from the document's game state; it needs Document to
			// be set.
			this.Document.GameState.TransitionMarking.Clear(this);
		}

		//-----------------------------------------------------------------------
		/// <summary>
		/// accepts a visitor
		/// </summary>
		/// <param name="visitor">the visitor</param>
		public override void Accept(IVisitEPNML visitor)
		{
			visitor.visitTransition(this);
		}

		//#######################################################################
		// PROPERTIES

		//-----------------------------------------------------------------------
		/// <value>node kind (<see cref="PNML.PNMLElement#tag"/>)</value>
		public override string kind 
		{
			get 
			{
				// The order of checks decides the kind: an emitter that is also XOR reports
				// "emitter".
				if(IsEmitter)                 return "emitter";
				if(IsCollector)               return "collector";
				if(IsXor)                     return "decision";
				if(IsTimed)                   return "task";
				return "transition";
			}
		}

		//-----------------------------------------------------------------------
		/// <value>a prefix used to generate node id (<see cref="PNMLElement#IdPrefix"/>)</value>
		public override Namespace IdPrefix   {get { return "tr"; } }

		//-----------------------------------------------------------------------
		// STATIC PROPERTIES
		/// <value>default processing time for new transitions.</value>
		public static double DefaultTime
		{
			get { return _defaultTime; }
			set { _defaultTime = value; }
		}

	
		//-----------------------------------------------------------------------
		/// <summary>
		/// True iff the node can have roles
		/// </summary>
		public bool CanHaveLogic { get { return true; } }

		//-----------------------------------------------------------------------
		/// <value>display form</value>
		public string Form  
		{
			get { return _form; } 
			set { _form = value; }
		}

		//-----------------------------------------------------------------------
		/// <value>set of roles which can be associated with the transition</value>
		public IPNMLsRO<PNMLRole> PossibleRoles
		{ 
			get { return _possibleRoles; }
		}

		//-----------------------------------------------------------------------
		/// <summary>
		/// associates a new Role to a transition
		/// or does nothing if already associated
		/// </summary>
		/// <param name="role">the role to add</param>
		public void AddRole(PNMLRole role)
		{
			if(!_possibleRoles.Contains(role)) 
			{
				_possibleRoles.Add(role);
				role.AddTransition(this);
			} 
		}   

		//-----------------------------------------------------------------------
		/// <summary>
		/// removes a Role associated with a transition
		/// or does nothing if not already associated
		/// </summary>
		/// <param name="role">the role to remove</param>
		public void RemoveRole(PNMLRole role)
		{
			if(_possibleRoles.Contains(role)) 
			{
				_possibleRoles.Remove(role);
				role.RemoveTransition(this);
			} 
		}    

		//-----------------------------------------------------------------------
		/// <summary>
		/// removes all possible roles associated to a transition
		/// </summary>
		/// <remarks>
		/// needed because cannot enumerate and modify at the same time
		/// </remarks>
    	public void ClearRoles()
		{
			foreach(PNMLRole role in PossibleRoles.Clone()) 
			{
				RemoveRole(role);
			} 
		}

		//-----------------------------------------------------------------------
		/// <value>
		/// True iff the node can have roles
		/// </value>
		public bool CanHaveRoles { get { return true; } }

		//-----------------------------------------------------------------------
		/// <value>
		/// True iff the service is timed.
		/// That is, based on the processing time mean or deviation not being zero.
		/// </value>
		public bool IsTimed
		{
			get
			{
				return ProcessingTimeMean != 0 || ProcessingTimeDeviation != 0;
			}
			set
			{
				// Setting the current value does nothing, so an existing mean or deviation is
				// kept.
				if(IsTimed == value)
				{
					return;
				}
				if (!value)
				{
					ProcessingTimeMean = 0;
					ProcessingTimeDeviation = 0;
				}
				else 
				{
					// Turning timing on gives a mean of 1 and leaves the deviation as it is.
					ProcessingTimeMean = 1;
				}
			}
		}

		//-----------------------------------------------------------------------
		/// <value>true if the transition is an emitter (it has at least one case-sensitive output place and all input places are only case-blind).
		/// For an orphan transition yields false.
		/// </value>
		public bool IsEmitter
		{
			get
			{
				// inputs are all case insensitive
				foreach(PNMLPlace tpnr in PreDerefBag)
				{
					if(tpnr.IsCaseSensitive)
					{
						return false;
					}
				}
				// some output is case-sensitive
				foreach(PNMLPlace tpnr in PostDerefBag)
				{
					if(tpnr.IsCaseSensitive)
					{
						return true;
					}
				}
				return false;
			}
		}

		//-----------------------------------------------------------------------
		/// <value>true if the transition has both case-blind and case-sensitive pre or post places.</value>
		public bool IsMixedCase
		{ 
			get 
			{
				// are all pre-places of transition "true" or "false"?
				bool hasCasedPre = false;
				bool hasUncasedPre = false;
				
				// Returns as soon as one side holds both kinds; pre and post sides are judged
				// separately.
				foreach (PNMLTransPlaceArc tpa in InputArcs)
				{
					if(tpa.placeNode.MyPlace.IsCaseSensitive)
					{
						hasCasedPre = true;
					}
					else
					{
						hasUncasedPre = true;
					}
					if(hasCasedPre && hasUncasedPre)
					{
						return true;
					}
				}
				
				// are all post-places of transition "true" or "false"?
				
				bool hasCasedPost = false;
				bool hasUncasedPost = false;
				
				foreach (PNMLTransPlaceArc tpa in OutputArcs)
				{
					if(tpa.placeNode.MyPlace.IsCaseSensitive)
					{
						hasCasedPost = true;
					}
					else
					{
						hasUncasedPost = true;
					}
					if(hasCasedPost && hasUncasedPost)
					{
						return true;
					}
				}
				return false;
			}
		}
		
		
		//-----------------------------------------------------------------------
		/// <value>true if the transition is a collector (it has at least one case-sensitive input place).</value>
		public bool IsCollector
		{
			get
			{
				// Any case-sensitive output place rules out a collector.
				foreach(PNMLPlace tpnr in PostDerefBag)
				{
					if(tpnr.IsCaseSensitive)
					{
						return false;
					}
				}

				// some input is case-sensitive
				foreach(PNMLPlace tpnr in PreDerefBag)
				{
					if(tpnr.IsCaseSensitive)
					{
						return true;
					}
				}
				return false;
			}
		}


		//-----------------------------------------------------------------------
		/// <value>
		/// True if the transition can fire although there might not be any token with identifier
		/// other than the reserved null case.
		/// </value>
		public bool MayHaveUncasedJobs
		{
			get
			{
				IPNMLsRO<PNMLRefOrPlace> preset = Preset;

				// With no input, it may fire uncased unless it emits cases.
				if(preset.IsEmpty)
				{
					return ! IsEmitter;
				}
				
				// A non-XOR transition needs every input uncased; an XOR transition needs only one
				// uncased input.
				if ( ! IsXor)
				{
					foreach(PNMLRefOrPlace arn in preset)
					{
						if(arn.MyPlace.IsCaseSensitive)
						{
							return false;
						}
					}
					return true;
				}
				
				foreach(PNMLRefOrPlace arn in preset)
				{
					if(! arn.MyPlace.IsCaseSensitive)
					{
						return true;
					}
				}
				return false;
			}
		}

		//-----------------------------------------------------------------------
		/// <value>true if the transition uses the XOR service.</value>
		public bool IsXor
		{
			get 
			{
				return _isXor; 
			}
			set 
			{
				_isXor = value;
			}
		}

		//-----------------------------------------------------------------------
		/// <summary>
		/// True iff the node can have special arcs.
		/// Special arcs correspond to the those mapped to PNML sets
		/// of kind "fifo" and every other type.
		/// </summary>
		public bool CanHaveSpecialArcs { get { return true; } }

		//-----------------------------------------------------------------------
		// You MUST call this yourself after directly modifying members affecting
		// the constraints
		//
		//
		// WARNING: it is dangerous to make a general assumption that we shall
		// always call it AFTER any DIRECT modification because it might do
		// something complex that will becomes false after the change
		// (such as erasing a OutputWeight when type is not XOR)
		public void EnforceConstraints()
		{
			// Output weights only matter for XOR transitions, so a non-XOR transition loses them.
			if(!IsXor)
			{
				_outputWeights.Clear();
			}

			if(!CanHaveCost)
			{
				_processingCostFixed = 0;
				_processingCostPerTimeUnit = 0;
			}

			if(! CanHaveRoles)
			{
				ClearRoles();
			}

			if(! CanHaveSpecialArcs)
			{
				// Iterates a clone because Delete changes ConnectingArcs.
				foreach(PNMLTransPlaceArc a in ConnectingArcs.Clone())
				{
					switch(a.FullType)
					{
						case "inflow"  :
						case "outflow" : break;
						default                        : a.Delete(); 
							break;
					}
				}
			}
		}

		//-----------------------------------------------------------------------
		/// <summary>
		/// copy carryover data from original instance to the one that replaces it
		/// </summary>
		/// <param name="old2new">a bijection keeping all mappings old to new and new to old</param>
		/// <remarks>
		/// if this node is a clone of the original, 
		/// carryover data necessary to to make the clone work like the original
		/// This function copies all output weights
		/// </remarks>
		public void CopyOutputWeightsTo(PNMLBijection<PNMLElement,PNMLElement> old2new)
		{
			if(IsXor)
			{
				// if not in mappings return empty
				PNMLTransition copied;

				try
				{
					// Of is treated as possibly throwing for unmapped elements; if this transition
					// has no copy, no weight is copied.
					copied = (PNMLTransition)old2new.Of(this);
				}
				catch
				{
					return;
				}

				// for all output arcs
				foreach(PNMLRefOrPlace aOut in Postset)
				{
					// copy target to new net
					aOut.CopyToUsing(copied.Container, old2new);

					// copy weight for output arc into output arcs of copy
					copied.SetOutputWeight
						((PNMLRefOrPlace)old2new.Of(aOut), 
						OutputWeight(aOut)
						);
				}
			}
		}

		//-----------------------------------------------------------------------
		// the copy-constructor does shallow copying
		// the "Id" must stay the same through recursion
		// the "id" counter shall not be incremented
		// on the other hand the container cannot be set at this point
		public override void CopyToUsing(IPNMLNet net,
										 PNMLBijection<PNMLElement, PNMLElement> old2new
										)
		{
			// Skips elements already copied, or that are copies themselves, which stops recursion
			// through roles and arcs.
			if(old2new.Of(this) != null || old2new.Original(this) != null)
			{
				return;
			}

			// The constructor gives the copy a fresh id; arcs and output weights are not copied
			// here.
			PNMLTransition newTrans = new PNMLTransition(IsXor, Center, Dimension, net);
			old2new.SetOf(this,newTrans);

			newTrans.Name = Name;
			newTrans.Description = Description;
			newTrans.Form = Form;

			foreach(PNMLRole t in PossibleRoles)
			{
				// Copies the role into the mapping first so that Of(t) below resolves.
				t.CopyToUsing(net, old2new);          // making shadow roles too
				newTrans._possibleRoles.Add((PNMLRole)old2new.Of(t));  // import mappings old2new
			}

			// Property setters are used, so the cost and mean setters notify the copy's observers.
			newTrans.Weight                    = Weight;
			newTrans.ProcessingCostFixed       = ProcessingCostFixed;
			newTrans.ProcessingCostPerTimeUnit = ProcessingCostPerTimeUnit;
			newTrans.ProcessingTimeMean        = ProcessingTimeMean;
			newTrans.ProcessingTimeDeviation   = ProcessingTimeDeviation;
		}
		
						   
		//-----------------------------------------------------------------------
		/// <value>source arcs with direction:vns->trs</value>
		public IPNMLEnumerable<PNMLTransPlaceArc> InputArcs 
		{
			get 
			{
				PNMLs<PNMLTransPlaceArc> ones = new PNMLs<PNMLTransPlaceArc>();
				ones.AddRange(
					ConnectingArcsFor("inflow")					
					);
				ones.AddRange(
					ConnectingArcsFor("biflow")
					);
				return ones;
			}
		}

		//-----------------------------------------------------------------------
		/// <value>destination arcs with direction:trs->vnd</value>
		public IPNMLEnumerable<PNMLTransPlaceArc> OutputArcs
		{
			get 
			{
				PNMLs<PNMLTransPlaceArc> ones = new PNMLs<PNMLTransPlaceArc>();
				ones.AddRange(
					ConnectingArcsFor("outflow")					
					);
				ones.AddRange(
					ConnectingArcsFor("biflow")
					);
				return ones;
			}
		}

		//-----------------------------------------------------------------------
		/// <summary>
		/// find the adjacent refOrPlaces
		/// having an arc to/from this transition
		/// of given type
		/// </summary>
		/// <param name="arcType">type of arc</param>
		/// <returns>set of refOrPlaces</returns>
		public IPNMLsRO<PNMLRefOrPlace> AdjacentRefOrPlaces(Namespace arcType) 
		{
			PNMLs<PNMLRefOrPlace> adj = new PNMLs<PNMLRefOrPlace>();
			foreach (PNMLTransPlaceArc arc in ConnectingArcsFor(arcType)) 
			{
				PNMLRefOrPlace other = arc.placeNode;
				if (other != null) 
				{
					adj.Add(other);
				}
			}
			return adj;
		}

		//-----------------------------------------------------------------------
		// -=ESTPN=-
		/// <value>the pre-image of the token function as a mapping from refOrPlaces to integers.</value>
		public IPNMLBagRO<PNMLRefOrPlace> PreRefBag
		{
			get 
			{
				PNMLBag<PNMLRefOrPlace> B = new PNMLBag<PNMLRefOrPlace>();
				foreach (PNMLTransPlaceArc a in ConnectingArcs) 
				{
					// Sums tokens consumed over all arcs to each node; a total of 0 keeps no entry
					// (PNMLBag.SetCount).
					B.SetCount(a.placeNode, B.Count(a.placeNode) + a.NrTokensConsumed );
				}
				return B;
			}
		} 

		//-----------------------------------------------------------------------
		/// <value>the post-image of the token function as a mapping from refOrPlaces to integers.</value>
		public IPNMLBagRO<PNMLRefOrPlace> PostRefBag 
		{
			get 
			{
				PNMLBag<PNMLRefOrPlace> B = new PNMLBag<PNMLRefOrPlace>();
				foreach (PNMLTransPlaceArc a in ConnectingArcs) 
				{
					B.SetCount(a.placeNode, B.Count(a.placeNode) + a.NrTokensProduced );
				}
				return B;
			}
		}
    
		//.......................................................................
		// -=ESTPN=-
		/// <value>pre-image of the token function as a mapping from places to integers</value>
		public IPNMLBagRO<PNMLPlace> PreDerefBag
		{ 
			get 
			{
				PNMLBag<PNMLPlace> B = new PNMLBag<PNMLPlace>();
				foreach (PNMLTransPlaceArc a in ConnectingArcs)
				{
					// Keyed by the dereferenced place, so references to the same place add up.
					B.SetCount(a.placeNode.MyPlace,
						B.Count(a.placeNode.MyPlace)+a.NrTokensConsumed
						);
				}
				return B;
			}
		}

		//-----------------------------------------------------------------------
		/// <value>set-of-refOrPlaces</value>
		public IPNMLsCountableRO<PNMLRefOrPlace> Preset
		{
			get 
			{
				PNMLs<PNMLRefOrPlace> pr = new PNMLs<PNMLRefOrPlace>();
				// A biflow place appears both in Preset and in Postset.
				pr.AddRange(AdjacentRefOrPlaces("inflow"));
				pr.AddRange(AdjacentRefOrPlaces("biflow"));
				return pr;
			}
		}

		//-----------------------------------------------------------------------
		/// <value>set of places (with natural as token function) to the precondition of this transition.</value>
		/// <remarks>
		/// not a set-of-places.
		/// uses the pre-image of the token function.
		/// </remarks>
		public IPNMLsCountableRO<PNMLPlace> PreDerefSet
		{
			get 
			{
				PNMLs<PNMLPlace> pr = new PNMLs<PNMLPlace>();
				foreach (PNMLTransPlaceArc arc in InputArcs) 
				{
					pr.Add(arc.placeNode.MyPlace);
				}
				return pr;
			}
		}
		

		/// <value>bag of places from the post-condition of this transition</value>
		/// <remarks>
		/// NO SHADOWS - may have multiple instances of a particular place
		/// </remarks>
		public IPNMLBagRO<PNMLPlace> PostDerefBag
		{
			get 
			{
				PNMLBag<PNMLPlace> B = new PNMLBag<PNMLPlace>();
				int n;
				foreach (PNMLTransPlaceArc arc in ConnectingArcs)
				{		  
					// Only places with a positive produced total become entries.
					n = B.Count(arc.placeNode.MyPlace) + arc.NrTokensProduced;
					if (n>0)
					{
						B.SetCount(arc.placeNode.MyPlace, n);
					}
				}
				return B;
			}
		}
		
		

		//-----------------------------------------------------------------------
		/// <value> refOrPlaces from the post-condition of this transition</value>
		/// set-of-refOrPlaces
		public IPNMLsCountableRO<PNMLRefOrPlace> Postset
		{
			get 
			{
				PNMLs<PNMLRefOrPlace> pr = new PNMLs<PNMLRefOrPlace>();
				pr.AddRange(AdjacentRefOrPlaces("outflow"));
				pr.AddRange(AdjacentRefOrPlaces("biflow"));
				return pr;
			}
		}

		//-----------------------------------------------------------------------
		/// <value>set of places (with natural as token function) to the postcondition of this transition.</value>
		/// <remarks>
		/// not a set-of-places.  uses the pre-image of the token function.
		/// </remarks>
		public IPNMLsCountableRO<PNMLPlace> PostDerefSet
		{
			get 
			{
				PNMLs<PNMLPlace> pr = new PNMLs<PNMLPlace>();
				foreach (PNMLTransPlaceArc arc in OutputArcs) 
				{
					pr.Add(arc.placeNode.MyPlace);
				}
				return pr;
			}
		}

		//-----------------------------------------------------------------------
		/// <value>output weights</value>
		/// <remarks>
		/// has no effect on behavior of non-XOR transitions
		/// </remarks>
		public double OutputWeight(PNMLRefOrPlace refOrPlace)
		{
			if(! Postset.Contains(refOrPlace))
			{
				// Querying a place outside the postset stores a zero weight for it.
				_outputWeights.SetWeight(refOrPlace, 0);
				return 0;
			}
			
			if(! IsXor)
			{
				// Reading a weight on a non-XOR transition discards all stored weights.
				_outputWeights.Clear();
			}

			// make all weights 1
			if(_outputWeights.Weight(refOrPlace) == 0)
			{
				_outputWeights.SetWeight(refOrPlace, 1);
			}

			return _outputWeights.Weight(refOrPlace);
		}

		/// <remarks>
		/// has no effect on behavior of non-XOR transitions
		/// </remarks>
		public void SetOutputWeight(PNMLRefOrPlace refOrPlace, double newWeight)
		{   
			// Zero and negative weights are ignored; the stored weight stays as it was.
			if(newWeight <= 0)
			{
				return;
			}

			if(! Postset.Contains(refOrPlace))
			{
				return;
			}

			// OutputWeight may first store a default of 1 before this comparison.
			if(newWeight != OutputWeight(refOrPlace)) 
			{
				_outputWeights.SetWeight(refOrPlace, newWeight);
			}
		}

		/// <value>the output weight over all of the output places</value>
		public double TotalOutputWeight
		{
			get 
			{
				double result = 0;

				foreach(PNMLRefOrPlace aOut in Postset)
				{
					// OutputWeight never returns 0 for a postset member, so the total is a sum of
					// stored weights, each at least 1; with weights 2 and 1 it is 3.
					if(OutputWeight(aOut) == 0)
					{
						SetOutputWeight(aOut,1);
					}

					result += OutputWeight(aOut);
				}

				return result;
			}
		}
		/// <summary>
		/// returns a target randomly using the output weights for hints
		/// </summary>
		/// <param name="gen">uniform random number generator</param>
		/// <returns>one target randomly using the output weights for hints</returns>
		// if null is return then no target is possible
		// if the transition is not XOR or no output weight is present, one output is returned as with <code>Postset.Any()</code>
		// purely random when equal weights
		public PNMLRefOrPlace AnyOutput(IUniform01RandomGenerator gen)
		{
			// Weighted choice is used only for an XOR transition with stored weights; otherwise
			// any postset entry is picked.
			return 
				(_outputWeights == null 
				|| _outputWeights.IsEmpty
				|| ! IsXor
				|| TotalOutputWeight == 0
				)? Postset.Any(gen): _outputWeights.Any(gen) ;
		}

		//-----------------------------------------------------------------------
		/// <value>drive to select the transition to fire from the transitions eligible at a given moment</value>
		public double Weight  
		{ 
			get { return _weight; } 
			// Non-positive weights are ignored, so the weight stays positive.
			set { if(value > 0) _weight = value; }
		}

		/// <summary>
		/// the cost of treating the given job according to the model used.
		/// </summary>
		/// <param name="job">job to take into account</param>
		public double ProcessingCost(PNMLJob job)
		{
			try 
			{
				// Double arithmetic does not throw OverflowException; an overflow yields infinity
				// anyway.
				return ProcessingCostFixed + ProcessingCostPerTimeUnit * job.ProcessingTime;
			} 
			catch(OverflowException)
			{
				return Double.PositiveInfinity;
			}
		}

		//-----------------------------------------------------------------------
		/// <value>fixed cost for processing jobs</value>
		public double ProcessingCostFixed
		{
			get
			{
				// The getter resets the stored cost when costs are disallowed.
				if(! CanHaveCost) 
				{
					_processingCostFixed = 0;
				}
				return _processingCostFixed;
			}
			set
			{
				// An unchanged value sends no notification.
				if(_processingCostFixed == value) return;

				_processingCostFixed = value;
				signalContentChange();
			}
		}

		//-----------------------------------------------------------------------
		/// <value>variable cost for processing depending on the processing time of a job</value>
		public double ProcessingCostPerTimeUnit
		{
			get
			{
				if(! CanHaveCost) 
				{
					_processingCostPerTimeUnit = 0;
				}
				return _processingCostPerTimeUnit;
			}
			set
			{
				if(_processingCostPerTimeUnit == value) return;

				_processingCostPerTimeUnit = value;
				signalContentChange();
			}
		}

		//-----------------------------------------------------------------------
		/// <value>
		/// Processing Time: must always return positive values
		/// </value>
		public bool CanHaveCost 
		{ 
			get { return true; }
		}

		//-----------------------------------------------------------------------
		public double ProcessingTime(IUniform01RandomGenerator gen)
		{
			return _processingTime.Random(gen);
		}

		//-----------------------------------------------------------------------
		/// <value>processing time mean may not change until the next job is processed</value>
 		public double ProcessingTimeMean
		{ 
			get { return _processingTime.Mean; } 
			set
			{
				// Notifies even when the value is unchanged.
				_processingTime.Mean = value;
				signalContentChange();
			}
		}

		//-----------------------------------------------------------------------
		/// <value>
		/// processing time deviation
		/// processing time deviation may not change until the next job is processed
		/// </value>
		public double ProcessingTimeDeviation
		{ 
			get { return _processingTime.Deviation; } 
			// Sends no change notification, unlike the mean.
			set { _processingTime.Deviation = value; }
		}

		//-----------------------------------------------------------------------
		bool signalContentChange_notifyPending = false;
		// signals a modification that changes the play out of the execution
		private void signalContentChange()
		{
			// The flag blocks re-entrant notification when observers set cost or time during
			// Notify.
			if(! signalContentChange_notifyPending)
			{
				signalContentChange_notifyPending = true;

				// our best bets is that we can notify on next update
				// the risk is that due to update time, the notification updates things
				// that changed since etc.
				_changeObservatory.Notify();
				// Not reset if Notify throws, which would block all later notifications.
				signalContentChange_notifyPending = false;
			}
		}
	} // class PNMLTransition
	//=========================================================================
} // namespace PNML
