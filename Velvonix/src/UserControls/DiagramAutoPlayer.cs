/*
 * Runs an automatic, timed simulation of the token game on the net shown by the inherited diagram
 * viewer. Initialize builds a fresh PNMLGame, a PNMLSimulation that is given start and halt
 * callbacks and the stop predicate, and two reporters that count generated and completed cases.
 * The Start, StartFixed and Stop commands are offered through Applies, Executing and Apply, and a
 * run is initialized only on its first start, so later starts resume it. The stop limits come from
 * three observables assigned from outside, and the Set methods must run before the criteria are
 * read once a simulation exists. Consumption and production events from the game are queued onto
 * the control's thread as repaints.
 */
using System;
using System.Windows.Forms;
using System.ComponentModel;
using System.Drawing;

using BririBex.UserControls;
using PNML;
using PNML.Collections;
using PNMLUtilities;
using PNMLTokenGame;
using Velvonix.Globals;

namespace Velvonix.UserControls
{
    public class DiagramAutoPlayer : DiagramViewer
    {

        #region creation and initialization

        public DiagramAutoPlayer()
            : base()
        {
            this.InitializeComponent();
        }

        /// <summary>
        /// A running simulation is halted and waited for before any components are released.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && simulationIsRunning)
                _simulation.HaltIfRunningAndWait();
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Component Designer generated code

        /// <summary> 
        /// Required method for Designer support - do not modify 
        /// the contents of this method with the code editor.
        /// </summary>
        [System.Diagnostics.DebuggerStepThrough]
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            this.Load += new System.EventHandler(this.DiagramAutoPlayer_Load);
            this.EnabledChanged += new System.EventHandler(this.DiagramAutoPlayer_EnabledChanged);
            this.MouseClick += new System.Windows.Forms.MouseEventHandler(this.DiagramAutoPlayer_MouseClick);
        }
        #endregion

        /// <summary>
        /// Passing the observable already held returns early, so the same observer is not
        /// registered twice. Otherwise the new observable is stored, and any change to its value
        /// raises StopCriterionChanged.
        /// </summary>
        public void SetMaxTime(IDoubleObservable oble)
        {
            if (oble.Equals(m_maxTime))
                return;
            m_maxTime = oble;
            if (oble != null)
                oble.AddObserver(new ObserverDelegate(reflectStopCriterionChanged));
        }

        public void SetMaxNrCasesGenerated(IIntegerObservable oble)
        {
            if (oble.Equals(m_maxNrCasesGenerated))
                return;
            m_maxNrCasesGenerated = oble;
            if (oble != null)
                oble.AddObserver(new ObserverDelegate(reflectStopCriterionChanged));
        }

        public void SetMaxNrCasesCompleted(IIntegerObservable oble)
        {
            if (oble.Equals(m_maxNrCasesCompleted))
                return;
            m_maxNrCasesCompleted = oble;
            if (oble != null)
                oble.AddObserver(new ObserverDelegate(reflectStopCriterionChanged));
        }

        /// <summary>
        /// Returns false until Initialize has created a simulation. After that it returns true as
        /// soon as any one of the three limits has a value.
        /// </summary>
        private bool stopCriterionSet()
        {
            if (_simulation == null)
                return false;
            return m_maxTime.IsDefined
                || m_maxNrCasesGenerated.IsDefined
                || m_maxNrCasesCompleted.IsDefined;
        }

        /// <summary>
        /// This is the predicate handed to PNMLSimulation. It also reports true when no simulation
        /// exists. The time limit compares strictly: with a maximum of 10, a next consumption at 10
        /// keeps running, while one at 10.5 stops. The case limits use &gt;=, so with a maximum of
        /// 10 completed cases the run stops when the count reaches 10.
        /// </summary>
        private bool stopCriterionMet()
        {
            if (_simulation == null)
                return true;
            if (m_maxTime.IsDefined
                && autoGame.TaskProcessor.NextConsumptionTime() > m_maxTime.Value)
                return true;
            if (m_maxNrCasesGenerated.IsDefined
                && _nrCasesGeneratedReporter.Count >= m_maxNrCasesGenerated.Value)
                return true;
            if (m_maxNrCasesCompleted.IsDefined
                && _nrCasesCompletedReporter.Count >= m_maxNrCasesCompleted.Value)
                return true;
            return false;
        }

        /// <summary>
        /// Does nothing if any limit is already defined. Otherwise it chooses 10 completed cases
        /// when the game may be able to complete cases. Failing that, it chooses 10 generated cases
        /// if the net is case-sensitive, and a time of 10 in all other cases.
        /// </summary>
        private void setSomeStopCriterion()
        {
            if (stopCriterionSet())
                return;
            if (autoGame.MayBeAbleToCompleteCases)
                m_maxNrCasesCompleted.Value = 10;
            else
                if (((PNMLNet)EditState.Net.Document).IsCaseSensitive) m_maxNrCasesGenerated.Value = 10;
                else m_maxTime.Value = 10;
            
        }

        private PNMLGame autoGame { get { return _autoGame; } }

        private bool simulationIsRunning {
            get { return _simulation != null && _simulation.IsRunning; }
        }

        /// <summary>
        /// Any running simulation is halted first. _hasBeenStarted is then cleared, so the next
        /// start calls InitializeRun on the new game.
        /// </summary>
        public override void Initialize(IPNMLSelection sel)
        {
            if (simulationIsRunning)
                _simulation.HaltIfRunningAndWait();
            _hasBeenStarted = false;
            base.Initialize(sel);
            this.Selection.Clear();
            // The timed task processor works on the document's transition marking.
            _autoGame = new PNMLGame(EditState.Net.Document, new PNMLTimedTaskProcessor(EditState.Net.Document.GameState.TransitionMarking));
            // The new game takes the current FIFO setting before any run begins.
            reflectFifoness();
            autoGame.Consumed += new PNMLGame.ConsumedEventHandler(reflectPossibleMarkingChange);
            autoGame.Produced += new PNMLGame.ProducedEventHandler(reflectPossibleMarkingChange);
            _simulation = new PNMLSimulation (autoGame, new ObserverDelegate(reflectSimulationStart), new ObserverDelegate(reflectSimulationHalt), new Predicate(stopCriterionMet), this);
            _nrCasesGeneratedReporter = new PNMLNrGeneratedCasesReporter (autoGame, null);
            _nrCasesCompletedReporter = new PNMLNrCompletedCasesReporter (autoGame, null);

            // If the user answers No, the method returns here. At that point the game and
            // simulation already exist, but no default stop criterion is set and Initialized is
            // not raised.
            if (EditState.Net.Document.GameState.PlaceMarking.SomeCasedToken != null)
            {
                if (DialogResult.No==
                    MessageBox.Show ("Tokens with case ids are present; with them, simulation is not well-defined. " + Environment.NewLine + "Delete them?", "Delete tokens with case?", MessageBoxButtons.YesNo, MessageBoxIcon.Question))
                    return;
                EditState.Net.Document.GameState.PlaceMarking.ClearCased();
            }

            if (Velvonix.Globals.General.Settings.automaticTokenGameRequiresStopCriterion.Value)
                setSomeStopCriterion();

            if (InitializedEvent != null)
                InitializedEvent(autoGame);
        }

        public void ReleaseAllJobs()
        {
            if (autoGame != null)
                autoGame.ForceAllPendingJobs();
        }

        public delegate void InitializedEventHandler
            (PNMLGame newGame);
        public delegate void StartedEventHandler();
        public delegate void StoppedEventHandler();
        public delegate void StopCriterionChangedEventHandler();

        /// <summary>
        /// These accessors only forward to the private delegate fields, which the reflect methods
        /// invoke when they are not null.
        /// </summary>
        public event InitializedEventHandler Initialized { add { this.InitializedEvent += value; } remove { this.InitializedEvent -= value; } }
        public event StartedEventHandler Started { add { this.StartedEvent += value; } remove { this.StartedEvent -= value; } }
        public event StoppedEventHandler Stopped { add { this.StoppedEvent += value; } remove { this.StoppedEvent -= value; } }
        public event StopCriterionChangedEventHandler StopCriterionChanged { add { this.StopCriterionChangedEvent += value; } remove { this.StopCriterionChangedEvent -= value; } }

        private void reflectSimulationStart()
        {
            if (this.StartedEvent != null)
                this.StartedEvent();
        }

        private void reflectSimulationHalt()
        {
            if (this.StoppedEvent != null)
                this.StoppedEvent();
        }

        private void reflectStopCriterionChanged()
        {
            if (StopCriterionChangedEvent != null)
                StopCriterionChangedEvent();
        }

        /// <summary>
        /// When the setting requires a stop criterion, starting is blocked until at least one limit
        /// is defined. Only then is the simulation's own CanStart consulted.
        /// </summary>
        private bool canStart
        {
            get
            {
                if (Velvonix.Globals.General.Settings.automaticTokenGameRequiresStopCriterion.Value
                    && !stopCriterionSet())
                    return false;
                return _simulation != null && _simulation.CanStart;
            }
        }

        /// <summary>
        /// The setting stores the non-FIFO option, so its value is negated here.
        /// </summary>
        private void reflectFifoness()
        {
            if (this.autoGame != null)
                this.autoGame.ConsumptionIsFifo = !Velvonix.Globals.General.Settings.automaticTokenGameIsNonFifo.Value;
        }

        #endregion


        #region reflections
        private void reflectAutomaticMarkingChange()
        {
            this.Invalidate(); 
        }

        private IRestorable gameStateProvider()
        {
            return this.EditState.Net.Document.GameState;
        }

        private ObserverDelegate _reflectPossibleMarkingChange_rpms;

        /// <summary>
        /// BeginInvoke queues the repaint on the control's thread without blocking the caller. The
        /// delegate is created on first use and reused for every event after that.
        /// </summary>
        private void reflectPossibleMarkingChange(PNMLJob job, PNMLTransition trans, IPNMLPlaceMarkingRO tokens)
        {
            if (_reflectPossibleMarkingChange_rpms == null)
                _reflectPossibleMarkingChange_rpms = new ObserverDelegate(reflectAutomaticMarkingChange);
            this.BeginInvoke(_reflectPossibleMarkingChange_rpms);
        }

        #endregion

        #region commands

        /// <summary>
        /// Before any run, both start commands apply if canStart allows. Once a run has begun, only
        /// the command matching its mode applies, so a fixed run can be resumed only with
        /// StartFixed and a normal run only with Start. Stop applies only while the simulation
        /// runs.
        /// </summary>
        public override bool Applies(string cmdName)
        {
            switch (cmdName)
            {
                case "Start":
                    return (!_hasBeenStarted || !_latestRunWasFixed) && canStart;
                case "StartFixed":
                    return (!_hasBeenStarted || _latestRunWasFixed) && canStart;
                case "Stop":
                    return simulationIsRunning;
            }

            return false;
        }

        /// <summary>
        /// Reports true only for the command whose mode matches the current run, and only while the
        /// simulation is running.
        /// </summary>
        public bool Executing(string cmdName)
        {
            switch (cmdName)
            {
                case "Start":
                    return (_hasBeenStarted && !_latestRunWasFixed) && simulationIsRunning;
                case "StartFixed":
                    return (_hasBeenStarted && _latestRunWasFixed) && simulationIsRunning;
            }

            return false;
        }


        public override void Apply(String cmdName)
        {
            switch (cmdName)
            {
                case "Start":
                    if (simulationIsRunning) return;
                    // Only the first start of a run initializes it and records its mode. Later
                    // starts resume the existing run.
                    if (!_hasBeenStarted)
                    {
                        autoGame.InitializeRun();
                        _hasBeenStarted = true;
                        _latestRunWasFixed = false;
                    }
                    _simulation.StartIfPossible();
                    break;
                case "StartFixed":
                    if (simulationIsRunning) return;
                    if (!_hasBeenStarted)
                    {
                        autoGame.InitializeRun();
                        _hasBeenStarted = true;
                        // The random generator is reset to its fixed state after InitializeRun,
                        // which is what distinguishes this mode from a plain Start.
                        autoGame.ResetRandomGeneratorToFixed();
                        _latestRunWasFixed = true;
                    }
                    _simulation.StartIfPossible();
                    break;
                case "Stop":
                    // Unlike Dispose and the EnabledChanged handler, this call does not wait for
                    // the halt to finish.
                    if (this._simulation != null) this._simulation.HaltIfRunning();
                    break;
            }
        }

        #endregion

        private void DiagramAutoPlayer_Load(object sender, EventArgs e)
        {
            // The observer keeps the game's FIFO flag in step with later changes to the setting.
            Velvonix.Globals.General.Settings.automaticTokenGameIsNonFifo.AddObserver(new ObserverDelegate(this.reflectFifoness));
            reflectFifoness();
            this.EditState.NetChanged += new PNMLEditState.NetChangedEventHandler(this.reflectNetChanged);
        }

        private void DiagramAutoPlayer_EnabledChanged(object sender, EventArgs e)
        {
            // Disabling the control halts a running simulation and waits for it to stop.
            if (Enabled == false && simulationIsRunning)
                _simulation.HaltIfRunningAndWait();
        }

        private void DiagramAutoPlayer_MouseClick(object sender, MouseEventArgs e)
        {
            // The click position is converted to diagram coordinates, and only the first visible
            // element at that point is used.
            Point pt = Point.Round(this.meToPnml(new System.Drawing.PointF(e.X, e.Y)));
            PNMLElement elemToSelect = null;
            foreach (PNMLElement elem in this.VisibleElements(pt))
            {
                elemToSelect = elem;
                break;
            }
            if (elemToSelect == null)
            {
                return;
            }
            // Clicking a subnet container switches the edit state to its subnet. Clicking a
            // reference place switches to the net that contains the referenced place. Any other
            // element is ignored.
            if (elemToSelect is IPNMLSubnetContainer)
            {
                this.EditState.Net = (IPNMLNet)(elemToSelect as IPNMLSubnetContainer).Subnet;
                
            }
            else if (elemToSelect is PNMLReferencePlace)
            {
                this.EditState.Net = (elemToSelect as PNMLReferencePlace).Ref.Container;
            }
        }

        #region data

        private System.ComponentModel.Container components = null;

        private IDoubleObservable m_maxTime = null;
        private IIntegerObservable m_maxNrCasesGenerated = null;
        private IIntegerObservable m_maxNrCasesCompleted = null;

        private PNMLGame _autoGame = null;

        private PNMLSimulation _simulation = null;
        /// <summary>
        /// These two flags drive Applies, Executing and Apply together. _hasBeenStarted stays true
        /// until the next Initialize, and _latestRunWasFixed records which start command began the
        /// run.
        /// </summary>
        private bool _latestRunWasFixed = false;
        private bool _hasBeenStarted = false;

        private InitializedEventHandler InitializedEvent = null;
        private StartedEventHandler StartedEvent = null;
        private StoppedEventHandler StoppedEvent = null;
        private StopCriterionChangedEventHandler StopCriterionChangedEvent = null;

        /// <summary>
        /// These reporters count cases on the current game, and stopCriterionMet compares their
        /// counts against the case limits.
        /// </summary>
        private PNMLNrGeneratedCasesReporter _nrCasesGeneratedReporter = null;
        private PNMLNrCompletedCasesReporter _nrCasesCompletedReporter = null;

        #endregion

    }
}
