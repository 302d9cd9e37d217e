/*
 * Maps command names to net modifiers so callers fetch an operation by string and apply it.
 * PNMLNetManager is a name-to-modifier map whose lookups fall back to one shared no-op modifier
 * instead of null. PNMLRecursiveNetManager wraps another manager and stores a PNMLRecursively
 * version of each modifier it is asked for, filling its own map on first lookup. PNMLEditor fills
 * the map in its constructor with named commands, many built from provider delegates that the
 * commands call when run to read the selection, pointer, grid or tolerance.
 */
using System;

using PNML;
using PNML.Collections;
using PNMLModifiers;


namespace PNMLManagers
{
    public abstract class PNMLNetManager : NormalizedStringMapping<IPNMLModifier>
    {
        /// <summary>
        /// A single shared instance, so a lookup miss can be detected by reference comparison, as
        /// PNMLRecursiveNetManager.Of does.
        /// </summary>
        protected static readonly IPNMLModifier neverApply = new PNMLModifiers.PNMLNonModifier(false);

        /// Note: NEVER return null, always succeed with an applicable modifier (or a no-op which is most often not applicable!).
        /// This helps avoiding a lot of specific null-test in the GUI EventListener. (Also the old Velvonix fell that way.)
        /// Painful experience shows that the use of a default value is not of much help - it is not where you want it.
        public override IPNMLModifier Of(string name)
        {
            // When the base mapping yields null for a name with no entry, the shared neverApply is
            // returned, so a lookup from this class never yields null.
            return base.Of(name) ?? neverApply;
        }
    }

    /// <summary>
    /// Serves each name from its own map, which holds PNMLRecursively wrappers around the modifiers
    /// of the wrapped manager, created on first lookup.
    /// </summary>
    public class PNMLRecursiveNetManager : PNMLNetManager
    {
        /// <summary>
        /// Source of the non-recursive modifiers that get wrapped.
        /// </summary>
        private readonly PNMLNetManager _mgr;
        /// <summary>
        /// Passed unchanged to every PNMLRecursively wrapper this manager creates.
        /// </summary>
        private readonly bool _bottomUp;

        public PNMLRecursiveNetManager(PNMLNetManager mgr, bool bottomUp)
        {
            this._mgr = mgr;
            this._bottomUp = bottomUp;
        }

        public override IPNMLModifier Of(string name)
        {
            // The wrapped manager is queried on every call, even when a wrapper is already stored;
            // its result is only used on the first lookup of a name.
            IPNMLModifier nonRecursive = _mgr.Of(name);
            // A null from the wrapped manager is passed on without storing anything.
            if (nonRecursive == null) return null;
            // base.Of is PNMLNetManager.Of, so an unknown name yields neverApply. Example: the
            // first Of("delete") gets neverApply here and stores a wrapper of the wrapped
            // manager's "delete"; later calls find that wrapper and return it. A neverApply from
            // the wrapped manager is wrapped and stored the same way.
            if (base.Of(name) == neverApply)
            {
                SetOf(name, nonRecursive);
            }
            return base.Of(name);
        }

        /// <summary>
        /// Every store goes through this override, so callers must pass the plain modifier; passing
        /// a PNMLRecursively would wrap it a second time.
        /// </summary>
        public override void SetOf(string name, IPNMLModifier nonRecursive) 
        {
            base.SetOf(name, new PNMLModifiers.PNMLRecursively(nonRecursive, _bottomUp));
        }
    }

	public class PNMLEditor : PNMLNetManager
	{
	    /// <summary>
	    /// The providers are delegates that the registered commands call when they run, not values
	    /// read now. Any exception from addCommands is caught and discarded, so commands registered
	    /// before the failure stay and later names resolve to neverApply.
	    /// </summary>
	    public PNMLEditor(PNMLProvider<PNML.PNMLElement> primarySelector, PointProvider pointer, SupportPointProvider supportPointer, SegmentProvider segmentPointer, PNMLProvider<PNML.PNMLElement> dropTargetProvider, GridProvider g, RectangleHitProvider where, PNMLProvider<System.Drawing.Size> tolerance)
		{   
		    try
		    {
				addCommands(primarySelector, pointer, supportPointer, segmentPointer, dropTargetProvider, g, where, tolerance);
		    }
		    catch (Exception)
		    {
		    }
        }
		
        /// <summary>
        /// Providers used by the parameterless constructor; this one reports no primary selection.
        /// </summary>
        private PNML.PNMLElement noPrimarySelection()
        {
            return null;
        }

	    private System.Drawing.Point pointZero()
        {
            return System.Drawing.Point.Empty;
        }
            
        private int noSupportPoint(PNMLArc arc)
        {
            return 0;
        }

        /// <summary>
        /// Reports -1 for every arc and point.
        /// </summary>
        private int noSegment(PNMLArc arc, System.Drawing.Point pt)
        {
            return -1;
        }

        /// <summary>
        /// Built from an empty size and PNMLNode.DefaultSize for both remaining arguments.
        /// </summary>
        private Drawing.Grid transWideGrid()
        {
            return new Drawing.Grid(System.Drawing.Size.Empty, PNMLNode.DefaultSize, PNMLNode.DefaultSize);
        }

        /// <summary>
        /// Reports OUTSIDE for every hit query.
        /// </summary>
        private Drawing.HitTesting.RectangleHit hitOutside()
        {
            return Drawing.HitTesting.RectangleHit.OUTSIDE;
        }

        /// <summary>Master constructor for default functionality - for test only</summary>
        public PNMLEditor()
		{   
            try 
            {
            // The primary selector and the drop target both use noPrimarySelection, and the
            // tolerance is an empty size.
            addCommands(new PNMLProvider<PNML.PNMLElement>(noPrimarySelection),
                        new PointProvider(pointZero),
                        new SupportPointProvider(noSupportPoint),
                        new SegmentProvider(noSegment),
                        new PNMLProvider<PNML.PNMLElement>(noPrimarySelection),
                        new GridProvider(transWideGrid),
                        new RectangleHitProvider(hitOutside),
                        new PNMLProvider<System.Drawing.Size>(()=> System.Drawing.Size.Empty));
			} 
            catch (Exception) 
            {
			}
		}
		
		/// <summary>
		/// The order of registration matters where a later entry reads an earlier one through Of
		/// while being built, as "merge nodes incl ports" and "inject workflow or merge node here"
		/// do.
		/// </summary>
		private void addCommands(PNMLProvider<PNML.PNMLElement> primarySelector, PointProvider pointer, SupportPointProvider supportPointer, SegmentProvider segmentPointer, PNMLProvider<PNML.PNMLElement> dropTargetProvider, GridProvider g, RectangleHitProvider where, PNMLProvider<System.Drawing.Size> tolerance)
		{
			// alignment	 
			
			SetOf("HAlign", new PNMLAlign(false));
			SetOf("VAlign", new PNMLAlign(true));
			SetOf("HDistr", new PNMLDistribute(false));
			SetOf("VDistr", new PNMLDistribute(true));
			// The first argument is twice the default node width plus height; if the default were
			// 40 by 40 it would be 2*(40+40) = 160.
			SetOf("springstep", new PNMLSpringStep(2*(PNMLNode.DefaultSize.Height+PNMLNode.DefaultSize.Width), 0.2F) );
			
			// selection stuff
			SetOf("select all", new PNMLSelectAll());
			SetOf("select components", new PNMLExtendSelectionToBeWeaklyConnected());
			SetOf("select components through blocks", new PNMLExtendSelectionToBeWeaklyConnectedThroughBlocks());
			SetOf("select members", new PNMLSelectMembers());
			SetOf("select subnettable", new PNMLSelectSubnettable());
			SetOf("clear selection", new PNMLClearSelection());
			
			SetOf("delete", new PNMLDelete());
			SetOf("duplicate", new PNMLDuplicate());
		
			SetOf("HFlip", new PNMLLinearlyTransformCentered(PNMLLinearlyTransform.HorizontalFlip));
			SetOf("VFlip", new PNMLLinearlyTransformCentered(PNMLLinearlyTransform.VerticalFlip));
			SetOf("LRotate", new PNMLLinearlyTransformCentered(PNMLLinearlyTransform.LeftRotate));
			SetOf("RRotate", new PNMLLinearlyTransformCentered(PNMLLinearlyTransform.RightRotate));
			
			SetOf("snap nodes", new PNMLSnapNodesToGrid(g, where));
			SetOf("snap arcs", new PNMLSnapArcsToGrid(g));
			// Builds its own snapping instances instead of reusing those stored under "snap nodes"
			// and "snap arcs".
			SetOf("Snap", new PNMLSequentialModifier(new PNMLSnapNodesToGrid(g, where), new PNMLSnapArcsToGrid(g)));
			
			SetOf("unoverlap", new PNMLSequentialModifier(new PNMLUnOverlapWithin(), new PNMLUnOverlapWithRest()));
			// Connects with the primary element deselected, then selects the primary again, joined
			// through PNMLConditionalAndModifier.
			SetOf("connect here", new PNMLConditionalAndModifier(new PNMLWithDeselectedPrimaryModifier(new PNMLConnectHere(primarySelector)), new PNMLSelectPrimary(primarySelector)));
			SetOf("extend", new PNMLExtendWithDuals());
			SetOf("invert flow", new PNMLEachElementModifier(new PNMLInvertArcFlow()));
			
			// names whose names differ
			// easiest to do here. could have been named PNMLChangeChannelTypeDependingOnType....

			foreach (string type in new [] {"inflow", "outflow", "biflow", "inhibitor","reset"}) 
                SetOf("change to " + type, new PNMLTestedOnPrimaryModifier(new PNMLEachElementModifier(new PNMLChangeChannelArcType(type)), primarySelector));

			// Each aspect adds two names, such as "change to creator" and "change to noncreator",
			// giving eight entries. The five channel arc types registered just above are wrapped
			// in PNMLTestedOnPrimaryModifier, while these are not.
			foreach(string type in new [] { "creator", "reader", "updater", "deleter" })
			{
		 		SetOf("change to " + type, new PNMLEachElementModifier(new PNMLChangeStoreArcAspect(type)));
		 		SetOf("change to non" + type, new PNMLEachElementModifier(new PNMLChangeStoreArcAspect("non"+type)));
			}
			
			// Reads the pointer position and the segment under it through the providers when the
			// command runs, acting on the primary element.
			SetOf("add point", new PNMLOnPrimaryModifier(new PNMLAddSupportPoint(pointer, segmentPointer), primarySelector));
			SetOf("delete point", new PNMLOnPrimaryModifier(new PNMLRemoveSupportPoint(supportPointer), primarySelector));
			SetOf("delete points", new PNMLEachElementModifier(new PNMLRemoveSupportPoints()));
			
			// transformers
			SetOf("wrap in block", new PNMLWrapInBlock());
			SetOf("change to transition", new PNMLChangeToTransition());
			
			SetOf("flatten subnets", new PNMLDissolvePages());
			
			SetOf("flatten ports", new PNMLDissolvePorts());
			SetOf("change to subnet", new PNMLChangeToSubnet());
			// Treats each element as its own selection and converts it only when that selection is
			// non-null and holds at least one transition, the same test as transitionIsSelected.
			SetOf("change to subnets", new PNMLEachElementAsSelModifier(new PNMLIfPropertyHolds((PNMLProperties.IPNMLProperty)new PNMLProperties.PNMLPredAsProperty(sel => sel != null && !sel.Transitions.IsEmpty), new PNMLChangeToSubnet())));
			SetOf("change to place xor", new PNMLChangeToPlaceXor());
			SetOf("change to interface", new PNMLChangeToPort());
			SetOf("change to pin", new PNMLChangeToPin());
			SetOf("change to timed", new PNMLEachElementModifier(new PNMLSetTimedness(true)));
			IPNMLModifier unTimed = new PNMLEachElementModifier(new PNMLSetTimedness(false));
			SetOf("change to untimed", unTimed);
			SetOf("change to xor", new PNMLEachElementModifier(new PNMLSetXorness(true)));
			IPNMLModifier and = new PNMLEachElementModifier(new PNMLSetXorness(false));
			SetOf("change to and", and);
			SetOf("change to case sensitive", new PNMLEachElementModifier(new PNMLSetCaseSensitivity(true)));
			IPNMLModifier caseInsensitive = new PNMLEachElementModifier(new PNMLSetCaseSensitivity(false));
			SetOf("change to case insensitive", caseInsensitive);
			SetOf("change to store", new PNMLEachElementModifier(new PNMLSetStoreness(true)));
			IPNMLModifier channel = new PNMLEachElementModifier(new PNMLSetStoreness(false));
			SetOf("change to channel", channel);
			
			SetOf("add token", new PNMLEachElementModifier(new PNMLSetNrOfTokens(1)));
			// Uses the same modifier type as "add token", with -1 instead of 1.
			SetOf("remove token", new PNMLEachElementModifier(new PNMLSetNrOfTokens(-1)));
			SetOf("Desel/Esparza abstraction", new wellformedfreechoice.PNMLAbstractionRule());
			SetOf("xor2and", new PNMLXor2And());

			// OTHER transformers
			//typically used in handling of postevent for some action such as gui push.
			SetOf("merge arcs", new PNMLConditionalAndModifier(new PNMLMergeArcs(), new PNMLEachElementModifier(new PNMLNormalizeSupportPoints(tolerance))));
			SetOf("merge nodes excl ports", new PNMLMergeNodes(primarySelector));
			SetOf("merge ports", new PNMLMergePorts(primarySelector));
			// Of is evaluated now, so both entries must be registered above; if this line came
			// first, neverApply would be built in for both parts.
			SetOf("merge nodes incl ports", new PNMLConditionalOrModifier(Of("merge ports"), Of("merge nodes excl ports")));
			// The merge target comes from dropTargetProvider, while the command as a whole acts on
			// the primary element.
			SetOf("merge node here", new PNMLOnPrimaryModifier(new PNMLConditionalOrModifier(new PNMLMergePorts(dropTargetProvider), new PNMLMergeNodes(dropTargetProvider)), primarySelector));
			
			SetOf("inject p-workflow", new PNMLWithDeselectedPrimaryModifier(new PNMLWorkflow.PlaceWorkflowInserter(primarySelector)));
			SetOf("inject t-workflow", new PNMLWithDeselectedPrimaryModifier(new PNMLWorkflow.TransitionWorkflowInserter(primarySelector)));
			SetOf("inject workflow", new PNMLWithDeselectedPrimaryModifier(new PNMLWorkflow.WorkflowInjecter(primarySelector)));
			SetOf("inject workflow here", new PNMLWithDeselectedPrimaryModifier(new PNMLWorkflow.WorkflowInjecter(dropTargetProvider)));
			// Depends on "inject workflow here" and "merge node here" being registered above, for
			// the same reason as "merge nodes incl ports".
			SetOf("inject workflow or merge node here", new PNMLConditionalAndModifier(Of("inject workflow here"), Of("merge node here")));

			SetOf("Transition Loop Addition", new PNMLSynthesis.Murata.PNMLLoopAddition());
			SetOf("Place Loop Addition", new PNMLSynthesis.Murata.PNMLPlaceLoopAddition());
			SetOf("Place Expansion", new PNMLSynthesis.Murata.ExpansionOfSeriesPlaces());
			// Expands each element separately, then runs PNMLCompactStretcher, joined through
			// PNMLConditionalAndModifier.
			SetOf("Transition Expansion", new PNMLEachElementAsSelModifier(new PNMLConditionalAndModifier(new PNMLSynthesis.Murata.ExpansionOfSeriesTransitions(), new PNMLCompactStretcher())));
			SetOf("Duplicate Node", new PNMLConditionalAndModifier(new PNMLSynthesis.Murata.PNMLDuplicateNode(), new PNMLCompactStretcher()));
			SetOf("Well Formed Free Choice reduction", new wellformedfreechoice.WellFormedFreeChoiceReduction());
                
    		// WorkflowNet reduction
        	SetOf("WorkflowReduction", new PNMLWorkflow.PNMLWorkflowReduction());
        	SetOf("AllWorkflowReduced", new PNMLWorkflow.PNMLWorkflowReduceAll());
        	
        	// reductions
        	SetOf("fusion of series places", new PNMLReductions.Murata.FusionOfSeriesPlaces());
			SetOf("fusion of series transitions", new PNMLReductions.Murata.FusionOfSeriesTransitions());
			SetOf("fusion of parallel places", new PNMLReductions.Murata.FusionOfParallelPlaces());
			SetOf("fusion of parallel transitions", new PNMLReductions.Murata.FusionOfParallelTransitions());
			SetOf("elimination of self-loop places", new PNMLReductions.Murata.EliminationOfSelfLoopPlaces());
			SetOf("elimination of self-loop transitions", new PNMLReductions.Murata.EliminationOfSelfLoopTransitions());
			SetOf("murata rules", new PNMLReductions.Murata.MurataRules());
			SetOf("identity transitions", new PNMLReductions.Berthelot.IdentityTransition());
			SetOf("identical transitions", new PNMLReductions.Berthelot.IdenticalTransition());
			SetOf("berthelot rules", new PNMLReductions.Berthelot.BerthelotRules());
			
			// executions
        	SetOf("syncproduct", new SyncProduct.SynchronousProduct());
        	
			SetOf("select interaction patterns", new PNMLSelectInteractionPatterns());
			SetOf("implement interaction patterns", new PNMLImplementInteractionPatterns());
			SetOf("select implementations", new PNMLSelectInterPatImpls());
			SetOf("select implementation endpoints", new PNMLSelectInterPatImplEPs());
		}
		
      	/// for available predefined features.
		static bool transitionIsSelected(PNML.IPNMLSelectionRO sel)
		{
			// True only for a non-null selection with at least one transition; an empty or null
			// selection gives false.
			return sel != null && !sel.Transitions.IsEmpty;
		}		

	}	
}
