/*
 * Holds the application's user preferences in one lazily created shared instance, reached through
 * Settings. Many preferences are public HKCU observable fields, each built from a key string and a
 * default value. The drawing switches instead wrap feature objects from PNMLImaging under a key in
 * a Hashtable, and their properties look them up through the private indexer. The constructor runs
 * initOnce, which registers those wrapped features first and only then gathers the
 * visibility-related preferences into an array. That order matters because reading such a property
 * before its key exists creates an unrelated default-false entry.
 */
namespace Velvonix.Globals
{
    using PNMLUtilities;
    using System;
    using Velvonix.Registry;

    public class General
    {
        /// <summary>
        /// Stays null until a construction succeeds; Settings assigns it at most once per
        /// successful construction.
        /// </summary>
        private static General _me;
        /// <summary>
        /// Filled only at the end of initOnce, so it stays null if initOnce threw before reaching
        /// the array.
        /// </summary>
        private BooleanObservable[] _userPreferencesAffectingObjectVisibility;

        public static General Settings
        {
            get
            {
                // If the constructor throws, _me stays null, this access returns null, and the
                // next access tries to construct again.
                if (_me == null)
                {
                    try
                    {
                        _me = new General();
                    }
                    catch (Exception)
                    {
                    }
                }
                return _me;
            }
        }
        /// <summary>
        /// Maps a key string such as "drawShadows" to the AsHKCUBooleanObservable that add created
        /// for it; the indexer casts entries back to BooleanObservable.
        /// </summary>
        private readonly System.Collections.Hashtable _key2bo = new System.Collections.Hashtable();
        /// <summary>
        /// The first argument is the key and the second the default, the same pattern every HKCU
        /// observable in this class follows.
        /// </summary>
        public HKCUBooleanObservable printerPaperFitToDiagram = new HKCUBooleanObservable("printerPaperFitToDiagram", false);
        public HKCUDoubleObservable exportedBitmapScale = new HKCUDoubleObservable("exportedBitmapScale", 1);
        public HKCUBooleanObservable newPlacesAreCaseSensitive = new HKCUBooleanObservable("newPlacesAreCaseSensitive", false);
        public HKCUBooleanObservable newTransitionsAreTimed = new HKCUBooleanObservable("newTransitionsAreTimed", false);
        public HKCUBooleanObservable autoMergeNode = new HKCUBooleanObservable("autoMergeNode", true);
        /// <summary>
        /// The key "autoInjectWorkflows" is spelled differently from the field name.
        /// </summary>
        public HKCUBooleanObservable autoInjectWorkflow = new HKCUBooleanObservable("autoInjectWorkflows", true);
        public HKCUBooleanObservable autoSnapToGrid = new HKCUBooleanObservable("autoSnapToGrid", false);
        public HKCUBooleanObservable autoFixOverlap = new HKCUBooleanObservable("autoFixOverlap", true); // Should probably be autoRearrange.
        public HKCUBooleanObservable autoCenter = new HKCUBooleanObservable("autoCenter", false);
        public HKCUBooleanObservable autoZoom = new HKCUBooleanObservable("autoZoom", false);
        public HKCUBooleanObservable autoSelectBlockMembers = new HKCUBooleanObservable("autoSelectBlockMembers", false);

        public HKCUBooleanObservable dragIsJump = new HKCUBooleanObservable("redrawWhileDragging", false); // Wrong name, should be "dragIsJump".

        public HKCUBooleanObservable interactiveTokenGameIsTimeless = new HKCUBooleanObservable("interactiveTokenGameIsTimeless", true);
        public HKCUBooleanObservable interactiveTokenGameIsNonFifo = new HKCUBooleanObservable("interactiveTokenGameIsNonFifo", true);
        public HKCUBooleanObservable automaticTokenGameIsNonFifo = new HKCUBooleanObservable("automaticTokenGameIsNonFifo", false);
        public HKCUBooleanObservable automaticTokenGameRequiresStopCriterion = new HKCUBooleanObservable("automaticTokenGameRequiresStopCriterion", false);
        public HKCUBooleanObservable nodesAreResizable = new HKCUBooleanObservable("nodesAreResizable", false);

        /// <summary>
        /// The key adds "Arcs" to the field name, and the next field's key does the same.
        /// </summary>
        public HKCUBooleanObservable biflowAllowed = new HKCUBooleanObservable("biflowArcsAllowed", true);
        public HKCUBooleanObservable oppositeFlowAllowed = new HKCUBooleanObservable("oppositeFlowArcsAllowed", true);
        public HKCUBooleanObservable useSubnetTreeview = new HKCUBooleanObservable("useSubnetTreeview", true);
        public HKCUBooleanObservable useNetAssignmentList = new HKCUBooleanObservable("useNetAssignmentList", false);

        public HKCUBooleanObservable drawGrid = new HKCUBooleanObservable("drawGrid", true);
        public HKCUBooleanObservable gridAround = new HKCUBooleanObservable("gridAround", true);
        /// <summary>
        /// Takes only a start value, 33, and no key string, unlike the HKCU fields around it.
        /// </summary>
        public IntegerObservable gridSize = new IntegerObservable(33); // Why is this not a registry object/preference?
        /// <summary>
        /// The inner observable uses key "zoom" with default 1; the outer one also receives
        /// 0.00390625 (1/256) and 0x100 (256), two reciprocals on either side of that default.
        /// </summary>
        public LtdDoubleObservable zoom = new LtdDoubleObservable(new HKCUDoubleObservable("zoom", 1), 0.00390625, 0x100);
        
        public HKCUBooleanObservable showTipsOnStartup = new HKCUBooleanObservable("showTipsOnStartup", true);
        public HKCUBooleanObservable showSplashScreen = new HKCUBooleanObservable("showSplashScreen", true);
        /// <summary>
        /// Field initializers have already run when this body starts, so the public fields exist
        /// even if initOnce throws. That exception is swallowed, and the instance keeps whatever
        /// keys were registered before the failure.
        /// </summary>
        private General()
        {
            try
            {
                this.initOnce();
            }
            catch (Exception)
            {
            }
        }

        public void OnOfferExperimentalOptions(ObserverDelegate obs)
        {
        }

        /// <summary>
        /// Determines whether the Experimental Options should be offered to the user.
        /// </summary>
        public bool OfferingExperimentalOptions
        {
            get
            {
                // A constant false, so this getter never offers the experimental options.
                return false;
            }
        }

        /// <summary>
        /// Wraps bo under the same key before storing it. Hashtable.Add throws ArgumentException
        /// for a key that is already present, so each key can be added only once and must not have
        /// been created earlier through the indexer.
        /// </summary>
        private void add(string key, BooleanObservable bo)
        {
            _key2bo.Add(key, new AsHKCUBooleanObservable(key, bo));
        }

        /// <summary>
        /// For an unregistered key, registers a new false-valued BooleanObservable through add, so
        /// the getter never returns null. For example, the first this["x"] on an empty table adds
        /// "x", and later calls return that same wrapper.
        /// </summary>
        private BooleanObservable this[string key]
        {
            get
            {
                if (!_key2bo.Contains(key))
                {
                    this.add(key, new BooleanObservable(false));
                }
                return (BooleanObservable) _key2bo[key];
            }
        }

        /// <summary>
        /// Called from the constructor. After the adds, it builds the visibility array by reading
        /// properties, which mixes the public HKCU fields with the indexer-backed drawing switches.
        /// </summary>
        private void initOnce()
        {
            #region AsObservableHaveTheApp
            // These adds must come before the array below. Its getters go through the indexer,
            // which would otherwise insert default-false entries and make these adds throw on
            // duplicate keys.
            this.add("drawAssignedNames", PNMLImaging.Features.DrawAssignedNames);
            this.add("drawIdentifiers", PNMLImaging.Features.DrawIdentifiers);
            this.add("drawStores", PNMLImaging.Features.DrawStores);
            this.add("drawJoinAndSplitChannels", PNMLImaging.Features.DrawJoinAndSplitChannels);
            this.add("drawOneToOneChannels", PNMLImaging.Features.DrawOneToOneChannels);
            this.add("drawCapacityChannels", PNMLImaging.Features.DrawCapacityChannels);
            this.add("drawBeginAndEndChannels", PNMLImaging.Features.DrawBeginAndEndChannels);
            this.add("markTimednessOnUntimedTransitions", PNMLImaging.Features.MarkTimednessOnUntimedTransitions);
            this.add("drawJoinAndSplitTransitions", PNMLImaging.Features.DrawJoinAndSplitTransitions);
            this.add("drawOneToOneTransitions", PNMLImaging.Features.DrawOneToOneTransitions);
            this.add("drawConnectionTypeArrows", PNMLImaging.Features.DrawConnectionTypeArrows);
            this.add("drawInhibitorArcs", PNMLImaging.Features.DrawInhibitorArcs);
            this.add("drawResetterArcs", PNMLImaging.Features.DrawResetterArcs);
            this.add("drawBiflows", PNMLImaging.Features.DrawBiflows);
            this.add("drawArcsAsSplines", PNMLImaging.Features.DrawArcsAsSplines);
            this.add("drawResetterArcsDashed", PNMLImaging.Features.DrawResetArcsDashed);
            this.add("drawShadows", PNMLImaging.Features.DrawShadows);
            #endregion
            // Really shouldn't these be named userPreferences... instead?

            this._userPreferencesAffectingObjectVisibility = new BooleanObservable[] 
            {    this.drawGrid, this.gridAround, 
                this.drawShadows, this.drawStores, 
                this.drawJoinAndSplitChannels, this.drawOneToOneChannels, this.drawCapacityChannels,
                this.drawBeginAndEndChannels, this.markTimednessOnUntimedTransitions, 
                this.drawOneToOneTransitions, this.drawConnectionTypeArrows,
                this.drawResetterArcs, this.drawInhibitorArcs, this.drawBiflows,
                this.drawAssignedNames, this.drawIdentifiers, 
                this.drawArcsAsSplines, this.drawResetArcsDashed,
                this.interactiveTokenGameIsTimeless, this.interactiveTokenGameIsNonFifo,
                this.automaticTokenGameIsNonFifo, this.biflowAllowed, this.oppositeFlowAllowed
            };
        }

        #region AsObservableHaveTheApp

        /// <summary>
        /// Each property in this region and below returns the stored wrapper for its key, so
        /// repeated reads give the same object.
        /// </summary>
        public BooleanObservable drawAssignedNames
        {
            get
            {
                return this["drawAssignedNames"];
            }
        }

        public BooleanObservable drawIdentifiers
        {
            get
            {
                return this["drawIdentifiers"];
            }
        }

        public BooleanObservable drawStores
        {
            get
            {
                return this["drawStores"];
            }
        }

        public BooleanObservable drawJoinAndSplitChannels
        {
            get
            {
                return this["drawJoinAndSplitChannels"];
            }
        }

        public BooleanObservable drawOneToOneChannels
        {
            get
            {
                return this["drawOneToOneChannels"];
            }
        }

        public BooleanObservable drawCapacityChannels
        {
            get
            {
                return this["drawCapacityChannels"];
            }
        }

        public BooleanObservable drawBeginAndEndChannels
        {
            get
            {
                return this["drawBeginAndEndChannels"];
            }
        }

        public BooleanObservable markTimednessOnUntimedTransitions
        {
            get
            {
                return this["markTimednessOnUntimedTransitions"];
            }
        }

        public BooleanObservable drawJoinAndSplitTransitions
        {
            get
            {
                return this["drawJoinAndSplitTransitions"];
            }
        }

        public BooleanObservable drawOneToOneTransitions
        {
            get
            {
                return this["drawOneToOneTransitions"];
            }
        }

        public BooleanObservable drawConnectionTypeArrows
        {
            get
            {
                return this["drawConnectionTypeArrows"];
            }
        }

        public BooleanObservable drawResetterArcs
        {
            get
            {
                return this["drawResetterArcs"];
            }
        }

        /// <summary>
        /// Reads key "drawResetterArcsDashed", the key initOnce registers, not the property name;
        /// any other string would get a separate default-false entry from the indexer.
        /// </summary>
        public BooleanObservable drawResetArcsDashed
        {
            get
            {
                return this["drawResetterArcsDashed"];
            }
        }
        #endregion

        public BooleanObservable drawShadows
        {
            get
            {
                return this["drawShadows"];
            }
        }

        public BooleanObservable drawBiflows
        {
            get
            {
                return this["drawBiflows"];
            }
        }
        public BooleanObservable drawInhibitorArcs
        {
            get
            {
                return this["drawInhibitorArcs"];
            }
        }

        public BooleanObservable drawArcsAsSplines
        {
            get
            {
                return this["drawArcsAsSplines"];
            }
        }
        /// <summary>
        /// Returns the array itself rather than a copy, and null if initOnce did not reach it.
        /// </summary>
        public BooleanObservable[] userPreferencesAffectingObjectVisibility { get { return _userPreferencesAffectingObjectVisibility; } }

    }
}
