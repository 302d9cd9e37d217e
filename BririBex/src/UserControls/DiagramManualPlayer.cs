/*
 * A diagram viewer for playing the token game by hand: clicks on transitions, places and pages are
 * turned into moves on a PNMLGame. Each consumption or production the game reports is pushed to a
 * firing-sequence handler, raises MarkingChanged and repaints the control. resetGame rebuilds the
 * game on load, when the task-processor provider changes, and when the edited net switches to
 * another document; every rebuild clears undo history and the recorded firing sequence. Every move
 * is bracketed by the undo manager: ToUndo saves the game state first, and UnToUndo discards that
 * save when the game refuses the move. An optional role picker is refilled on every marking or net
 * change, and the highlighted selection is recomputed from the game on each paint.
 */
using System;
using System.Diagnostics;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;
using PNML;
using PNML.Collections;
using PNMLUtilities;
using PNMLTokenGame;

namespace BririBex.UserControls
{
	public class DiagramManualPlayer : DiagramViewer
	{
		private System.ComponentModel.Container components;

		public delegate void MarkingChangedEventHandler();
		/// <summary>
		/// Null until resetGame first runs. Members that may run before that, such as
		/// ConsumptionIsFifo, check for null.
		/// </summary>
		private PNMLGame _game;
		private IPNMLRolePicker _rolePicker;
		private TaskProcessorProvider _taskProcessorSelector;
		//---------------------------------------------------------
		public DiagramManualPlayer()
		{
			InitializeComponent();
			
			// The default provider builds a PNMLTimedTaskProcessor over the document's game-state
			// transition marking. SetTaskProcessorSelector can replace it.
			_taskProcessorSelector = new TaskProcessorProvider(defaultTaskProcessorSelector);
		}

		protected override void Dispose( bool disposing )
		{
			if( disposing && components != null )
				components.Dispose();
			base.Dispose( disposing );
		}

		#region Component Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify 
		/// the contents of this method with the code editor.
		/// </summary>
		[System.Diagnostics.DebuggerStepThrough()]
		private void InitializeComponent()
		{
			this.SuspendLayout();
			// 
			// DiagramManualPlayer
			// 
			this.Name = "DiagramManualPlayer";

			this.SelectionColor = System.Drawing.Color.Crimson;
			this.Load += new System.EventHandler(this.DiagramManualPlayer_Load);
			this.MouseDown += new System.Windows.Forms.MouseEventHandler(this.DiagramViewer_MouseDown);
			this.ResumeLayout(false);
		}
		#endregion
		public event MarkingChangedEventHandler MarkingChanged;

		//--------------------------------------------------
		public bool ConsumptionIsFifo 
		{
			// Before a game exists, reads give false and writes are dropped. Once a game exists,
			// resetGame copies the setting into each replacement game.
			get
			{
				if(Game == null)
					return false;
				return Game.ConsumptionIsFifo;
			}
			set
			{
				if(Game == null)
					return;
				Game.ConsumptionIsFifo = value;
			}
		}
		//---------------------------------------------------------
		private PNMLGame Game {get {return _game;}}
		/// <summary>
		/// A null picker is stored, but no handlers are attached. A non-null picker is hooked to
		/// net and marking changes and filled at once.
		/// </summary>
		public void SetRolePicker(IPNMLRolePicker picker)
		{
			_rolePicker = picker;
			if(_rolePicker != null)
			{
				EditState.NetChanged += reflectNetChangeForRolePicker;
				MarkingChanged += resetRolePicker;
				resetRolePicker();
			}
		}
		private void reflectNetChangeForRolePicker(IPNMLNet oldNet, IPNMLNet newNet)
		{
			if(_rolePicker != null)
				resetRolePicker();
		}
		private void resetRolePicker()
		{
			// The picker is handed consume as its firing callback and consumptions as its per-role
			// task list. Both go through whatever Game is current when they are called.
			_rolePicker.StartPickingRolesFor(EditState.Net, 
				new Consumer(consume), 
				new TasksProvider(consumptions));
		}
		private IPNMLsCountableRO<PNMLTask> consumptions(PNMLRole role)
		{
			return Game.Consumptions(role);
		}
		private void consume(PNMLTransition trans, PNMLCase tokenCase, PNMLRole role)
		{
		
			// Saves the game state, tries the move, and drops the save again when the game rejects
			// it, so only accepted moves can be undone.
			handgameUndoer.ToUndo();
			if(Game.ActivateTaskFromRole(trans, tokenCase, role))
				return;
			handgameUndoer.UnToUndo();
		}
		private IPNMLTimedTaskProcessor defaultTaskProcessorSelector(PNMLDocument doc)
		{
			return new PNMLTimedTaskProcessor(doc.GameState.TransitionMarking);
		}
		public void SetTaskProcessorSelector(TaskProcessorProvider tps)
		{
			if(tps==null)return;
			_taskProcessorSelector = tps;
			// Installing a provider rebuilds the game immediately, which discards the current run
			// and its undo history.
			resetGame();
		}
		//---------------------------------------------------------
		private void resetGame()
		{
			if(Game == null)
				_game = new PNMLGame((EditState.Net as IPNMLObject).Document, _taskProcessorSelector((EditState.Net as IPNMLObject).Document));
			else{
				// Handlers are detached from the old game before it is replaced, so its events no
				// longer reach this control.
				Game.Consumed		-= reflectConsumption;
				Game.Produced		-= reflectProduction;

				// The FIFO consumption setting is carried over to the new game. Other game
				// settings are not copied.
				bool consLev = Game.ConsumptionIsFifo;
				_game = new PNMLGame((EditState.Net as IPNMLObject).Document, _taskProcessorSelector((EditState.Net as IPNMLObject).Document));
				Game.ConsumptionIsFifo = consLev;
			}

			Game.Consumed		+= reflectConsumption;
			Game.Produced		+= reflectProduction;
			// Undo states and the recorded sequence belong to the discarded game, so both are
			// cleared before the new run starts.
			handgameUndoer.Clear();
			fsqHandler.ReflectClear();
			Game.InitializeRun();
			// Null is passed because the new run was not caused by any single transition.
			reflectPossibleMarkingChange(null);
		}
		private void reflectConsumption(PNMLJob job, PNMLTransition trans, IPNMLPlaceMarkingRO tokens)
		{
			reflectPossibleMarkingChange(trans);
			fsqHandler.Push(new PNMLHalfFiring(true, job, trans, tokens));
		}
		private void reflectProduction(PNMLJob job, PNMLTransition trans, IPNMLPlaceMarkingRO tokens)
		{
			reflectPossibleMarkingChange(trans);
			fsqHandler.Push(new PNMLHalfFiring(false, job, trans, tokens));
		}
		private void reflectPossibleMarkingChange(PNMLTransition activeTrans)
		{
			uptoClosestActiveNet();
			if(MarkingChanged != null)
				MarkingChanged();
			this.Invalidate();
		}
		//---------------------------------------------------------
		private bool uptoClosestActiveNet()
		{
			// sets current editnet to the closest supernet in which something can be consumed or produced
			IPNMLNet possibleTarget = EditState.Net;
			// Walks up from the edited net until it finds one where the game can consume or
			// produce. A subnet's Container is the element holding it, and that element's
			// Container is the enclosing net. The walk also stops at the first net that is not a
			// subnet, even when that net is inactive. For example, if neither an inner subnet nor
			// its parent subnet can act, the edited net becomes the top-level net.
			while(possibleTarget is IPNMLSubnet)
				if(Game.CanConsume(possibleTarget)
					|| Game.CanProduce(possibleTarget))
					break;
				else
					possibleTarget = ((IPNMLElement)((IPNMLSubnet)possibleTarget).Container).Container;
			if(EditState.Net != possibleTarget)
			{
				EditState.Net = possibleTarget;
				// Returns true only when the edited net actually moved.
				return true;
			}
			return false;
		}
		//---------------------------------------------------------
		private void onUndoManagerEvent()
		{
			// Registered as both observer delegates of the undo manager, so undo and redo refresh
			// the view and the role picker.
			reflectPossibleMarkingChange(null);
		}
		//---------------------------------------------------------
		private IRestorable gameStateProvider()
		{
			// The game state is fetched through the current net on each call, so saves follow the
			// document being edited.
			return (EditState.Net as IPNMLObject).Document.GameState;
		}
		private IUndoManager handgameUndoer_um;
		private IUndoManager handgameUndoer
		{
			get
			{
				// Created lazily on first use and then kept for the life of the control. resetGame
				// only clears it.
				if(handgameUndoer_um == null)
					handgameUndoer_um = new ObservantUndoManager(
						new UndoManager(
						     new IRestorableProvider(gameStateProvider)),
							new ObserverDelegate(onUndoManagerEvent),
							new ObserverDelegate(onUndoManagerEvent));
				return handgameUndoer_um;
			}
		}
		public void UpdateForWE()
		{
			Game.TryToAdvanceToNextRoledConsumption();
			this.Invalidate();
		}
		public void ReleaseAllJobs()
		{
			// Jobs are forced only when there is something to undo, that is, after at least one
			// accepted move since the last clear.
			if(Game!=null && handgameUndoer.CanUndo)
				Game.ForceAllPendingJobs();
		}
		//--------------------------------------------------
		private void mouseDownAndGameMode(System.Windows.Forms.MouseEventArgs e)
		{
			// Only single left clicks start a move; double clicks and other buttons are ignored.
			if (e.Button != MouseButtons.Left || e.Clicks != 1) return;


			// The mouse position is converted to diagram coordinates. Only the first visible
			// element at that point is used, because of the break below.
			Point p = Point.Round(meToPnml(new PointF((float)e.X, (float)e.Y)));
			foreach(PNMLElement element in VisibleElements(p))
			{
				elementSelectedAndGameMode(element);
				break;
			}
		}
		private void elementSelectedAndGameMode(PNMLElement obj)
		{
			if (obj == null) return;

			// A page click enters its net. A reference place with no disambiguating entry in its
			// container jumps to the net that holds its arc.
			if (obj is PNMLPage)
				EditState.Net = ((PNMLPage)obj).net;
			else if(obj is PNMLReferencePlace 
				&& Game.DisambiguatingPlaces(obj.Container).Of(obj)==null)
				EditState.Net=((PNMLReferencePlace)obj).Arc.Container;
			else if(obj is PNMLTransition){
				PNMLTransition trans = (PNMLTransition)obj;
				// Fires the transition with whichever actor the game reports as available. A
				// failed activation drops the saved undo state.
				IPNMLActor actor = Game.AnyAvailableActorForTrans(trans);
				handgameUndoer.ToUndo();
				if(Game.ActivateInManualGameMode(trans,actor))
					return;
				handgameUndoer.UnToUndo();
			}
			else if(obj is PNMLRefOrPlace){
				handgameUndoer.ToUndo();
				if(Game.ActivateInManualGameModePickingAnActorP((PNMLRefOrPlace)obj))
					return;
				handgameUndoer.UnToUndo();
			}
		}
		//-------------------------------------------
		private FiringSequenceHandler _fsqHandler = new FiringSequenceHandler();
		private FiringSequenceHandler fsqHandler {get {return _fsqHandler;}}
		//-------------------------------------------
		bool applyHalfFiring(PNMLHalfFiring hf)
		{
			// A half firing counts as applied when Game.Apply returns a non-null result.
			return (Game.Apply(hf)!=null);
		}
		//-------------------------------------------
		public void SetFsqHandler(FsqHandlerProvider fsqHP)
		{
			if(fsqHP==null)return;
			// The provider receives the edit state, the undo manager and an applier bound to this
			// game. A null provider or a null handler leaves the current handler in place.
			FiringSequenceHandler fsh  = fsqHP(EditState, handgameUndoer, new PNMLHalfFiringApplier(applyHalfFiring));
			if(fsh==null) return;
			_fsqHandler = fsh;
		}
		//-------------------------------------------
		//-------------------------------------------
		public override bool Applies(string cmdName)
		{
			// Undo and redo availability comes from the hand-game undo manager. Any command not
			// listed here is rejected.
			if(cmdName=="undo" || cmdName=="undo all")
				return handgameUndoer.CanUndo;
			if(cmdName=="redo" || cmdName=="redo all")
				return handgameUndoer.CanRedo;
			if(cmdName=="export fsq")
				return fsqHandler.CanExport;
			if(cmdName=="import fsq")		
				return fsqHandler.CanImport;
			return false;
		}

		//-------------------------------------------
		public override void Apply(string cmdName)
		{
			// Each undo or redo is mirrored on the firing-sequence handler so its recorded
			// sequence stays aligned with the game state.
			if(!Applies(cmdName))	return ;
			if(cmdName=="undo")
			{				
				handgameUndoer.Undo();
				fsqHandler.ReflectUndo();
			}
			else if(cmdName=="undo all")
			{
				handgameUndoer.UndoAll();
				fsqHandler.ReflectUndoAll();
			}
			else if(cmdName=="redo")
			{
				handgameUndoer.Redo();
				fsqHandler.ReflectRedo();
			}
			else if(cmdName=="redo all")
			{
				handgameUndoer.RedoAll();
				fsqHandler.ReflectRedoAll();
			}
			else if(cmdName=="export fsq")
			{
				fsqHandler.Export();
				// Export does not change the game, so it returns without repainting.
				return;
			}
			else if(cmdName=="import fsq")
			{
				fsqHandler.Import();
			}
			this.Invalidate();
			
		}
		//--------------------------------------------------
		protected void setSelection()
		{
			if(this.DesignMode)return;
			// The selection highlights what can be played: disambiguating places first, then
			// productions when any production is pending, otherwise consumptions.
			Selection.Clear();
			foreach(PNMLRefOrPlace p in Game.DisambiguatingPlaces(Selection.Net).Domain)
				Selection.Add(p);
			if(Game.CanProduceAnywhere)
			{
				foreach(PNMLTransition trans in EditState.Net.trans)
					if(Game.CanProduceAsAnd(trans))
						Selection.Add(trans);
				foreach(IPNMLSubnetContainer port in EditState.Net.PortsThenPages)
					if(Game.CanProduce(port.Subnet))
						Selection.Add(port as PNMLElement);
			}
			else
			{
				foreach(PNMLTransition trans in EditState.Net.trans)
					if(Game.CanConsume(trans))
						Selection.Add(trans);
				foreach(IPNMLSubnetContainer port in EditState.Net.PortsThenPages)
					if(Game.CanConsume(port.Subnet))
						Selection.Add(port as PNMLElement);
			}
		}
		protected override void reflectNetChanged(IPNMLNet oldNet, IPNMLNet newNet)
		{
			// Moving between nets of the same document keeps the current run. Only a change of
			// document rebuilds the game.
			if((oldNet as IPNMLObject).Document!=(newNet as IPNMLObject).Document)
				resetGame();
			base.reflectNetChanged (oldNet, newNet);
		}
		//--------------------------------------------------
		protected override void DrawContents(Graphics g) 
		{
			// updates the selection based on the current state of the game.
			setSelection();
			// The selection is recomputed before every paint, so the highlighting always matches
			// the current game state.
			base.DrawContents(g);
		}
		//--------------------------------------------------
		private void DiagramManualPlayer_Load(object sender, System.EventArgs e)
		{
			if(!this.DesignMode)
			{
				try{
					// A MissingMethodException from resetGame is ignored here, so the control
					// still finishes loading.
					resetGame();
				}
				catch(MissingMethodException)
				{
			
				}
			}
		}
		//--------------------------------------------------
		private void DiagramViewer_MouseDown(object sender, System.Windows.Forms.MouseEventArgs e)
		{
			//--------------------------------
			mouseDownAndGameMode(e);
		}
		//--------------------------------------------------
	}
}
