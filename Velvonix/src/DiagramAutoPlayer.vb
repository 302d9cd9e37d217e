' Runs an automatic token game on the shown diagram by driving a simulation, and wraps each run in
' an undo manager so the marking from before the run can be restored. Commands arrive by name:
' Applies says whether one is allowed now, Executing says whether its run is active, and Apply
' carries it out. Apply records the game state through the undoer before it sets up a new run, so
' undo returns to the marking before the run. The stop criterion reads the three limits passed to
' the setters and two case reporters, so the setters are expected to be called before a simulation
' runs. A marking change reported by the game is queued onto the control's own thread before the
' diagram repaints.
Imports System.Windows.Forms

Imports PN = PNML
Imports PNU = PNMLUtilities
Imports PNE = PNMLExtension
Imports PNTG = PNMLTokenGame
Imports PNSEQ = FiringSequences
Imports PNWF = PNMLWorkflow
Imports YasForms.UserControls
Imports YasForms.Dialogs


Namespace Velvonix

Partial Public Class DiagramAutoPlayer
  Inherits DiagramViewer

  Private _maxTime As PNU.IDoubleObservable
  Private _maxNrCasesGenerated, _maxNrCasesCompleted As PNU.IIntegerObservable
  Private _autoGame As PNTG.PNMLGame
  Private _simulation As PNTG.PNMLSimulation
  ''' <summary>
  ''' Whether the run held in the undo history was started with the fixed random generator. After
  ''' StartFixed and then Stop, CanUndo is True and this flag is True, so Applies offers only
  ''' StartFixed to resume that run.
  ''' </summary>
  Private _latestRunWasFixed As Boolean = False

  Private _nrCasesGeneratedReporter As PNTG.PNMLNrGeneratedCasesReporter
  Private _nrCasesCompletedReporter As PNTG.PNMLNrCompletedCasesReporter

  Public Sub New()
    MyBase.New()

    ' This call is required by the Windows Form Designer.
    InitializeComponent()

    ' Add any initialization after the InitializeComponent() call.

  End Sub

  Public Sub SetMaxTime(ByVal oble As PNU.IDoubleObservable)
    _maxTime = oble
  End Sub

  Public Sub SetMaxNrCasesGenerated(ByVal oble As PNU.IIntegerObservable)
    _maxNrCasesGenerated = oble
  End Sub

  Public Sub SetMaxNrCasesCompleted(ByVal oble As PNU.IIntegerObservable)
    _maxNrCasesCompleted = oble
  End Sub

  ''' <summary>
  ''' Returns True when there is no simulation, or when any defined limit is reached. Limits that
  ''' are not defined are skipped. For example, with a generated-case limit of 10, a reporter count
  ''' of 10 gives True.
  ''' </summary>
  Private Function stopCriterionMet() As Boolean
    If _simulation Is Nothing Then
      Return True
    End If
    ' The comparison is strict, so a next consumption time equal to the limit still lets the run
    ' go on.
    If _maxTime.IsDefined AndAlso autoGame.TaskProcessor.NextConsumptionTime > _maxTime.Value Then
      Return True
    End If
    If _maxNrCasesGenerated.IsDefined AndAlso _nrCasesGeneratedReporter.Count >= _maxNrCasesGenerated.Value Then
      Return True
    End If
    If _maxNrCasesCompleted.IsDefined AndAlso _nrCasesCompletedReporter.Count >= _maxNrCasesCompleted.Value Then
      Return True
    End If
    Return False
  End Function

  Private ReadOnly Property autoGame() As PNTG.PNMLGame
    Get
      Return Me._autoGame

    End Get
  End Property

  Private ReadOnly Property simulationIsRunning() As Boolean
    Get
      If Me._simulation Is Nothing OrElse Not Me._simulation.IsRunning Then
        Return False
      Else
        Return True
      End If
    End Get
  End Property

  Public Sub ReleaseAllJobs()
    ' Pending jobs are forced only while the undoer holds a run that can be undone, which means a
    ' run has been set up.
    If Not autoGame Is Nothing AndAlso autogameUndoer.CanUndo Then
      autoGame.ForceAllPendingJobs()
    End If
  End Sub

  Private Sub reflectSimulationStart()
    RaiseEvent Started()
  End Sub

  Private Sub reflectSimulationHalt()
    RaiseEvent Stopped()
  End Sub

  Private ReadOnly Property canStart() As Boolean
    Get
      If Me._simulation Is Nothing OrElse Not Me._simulation.CanStart Then
        Return False
      Else
        Return True
      End If
    End Get
  End Property

  Private Sub reflectFifoness()
    If Not autoGame Is Nothing Then
      autoGame.ConsumptionIsFifo = Not Globals.General.Settings.automaticTokenGameIsNonFifo.Value
    End If
  End Sub

  Private Sub reflectAutomaticMarkingChange()
    Invalidate()
  End Sub

  Private Function gameStateProvider() As PNU.IRestorable
    Return editState.Net.Document.GameState
  End Function

  Private ReadOnly Property autogameUndoer() As PNU.IUndoManager
    Get
      ' A Static local in an instance property is kept per instance and built on first access. Its
      ' snapshots come from gameStateProvider, the game state of the current document. Both hooks
      ' point at reflectAutomaticMarkingChange, so undo and redo repaint the diagram.
      Static result As PNU.ObservantUndoManager = New PNU.ObservantUndoManager( _
           New PNU.UndoManager(AddressOf gameStateProvider), _
           AddressOf reflectAutomaticMarkingChange, _
           AddressOf reflectAutomaticMarkingChange)
      Return result
    End Get
  End Property

  Private Sub reflectPossibleMarkingChange(ByVal job As PN.PNMLJob, ByVal trans As PN.PNMLTransition, ByVal tokens As PN.Collections.IPNMLPlaceMarkingRO)
    Static notifyObservers As New PNU.ObserverDelegate(AddressOf reflectAutomaticMarkingChange)
    ' The job, transition and tokens are ignored. BeginInvoke queues the repaint on the thread
    ' that owns the control and does not block the caller.
    BeginInvoke(notifyObservers)
  End Sub

  Protected Overrides Sub reflectNetChanged(ByVal oldNet As PNML.PNMLNet, ByVal newNet As PNML.PNMLNet)
    ' Only a switch to a net in another document clears the undo history and rebuilds simulation
    ' and reporting. A new net in the same document keeps both.
    If oldNet.Document IsNot newNet.Document Then
      autogameUndoer.Clear()
      initSimulationAndReporting()
    End If
    MyBase.reflectNetChanged(oldNet, newNet)
  End Sub

  Default Public Overrides ReadOnly Property Applies(ByVal cmdName As String) As Boolean
    Get
      Select Case cmdName
        Case "undo", "undo all"
          If Me.autogameUndoer.CanUndo AndAlso Not simulationIsRunning Then
            Return True
          Else
            Return False
          End If
        Case "redo", "redo all"
          If Me.autogameUndoer.CanRedo AndAlso Not simulationIsRunning Then
            Return True
          Else
            Return False
          End If
        Case "Start"
          ' Start applies either when no run is held to undo, or when the held run was not fixed
          ' and can be resumed.
          If Me.canStart AndAlso (Not Me.autogameUndoer.CanUndo OrElse Not Me._latestRunWasFixed) Then
            Return True
          Else
            Return False
          End If
        Case "StartFixed"
          If Me.canStart AndAlso (Not Me.autogameUndoer.CanUndo OrElse Me._latestRunWasFixed) Then
            Return True
          Else
            Return False
          End If
        Case "Stop"
          Return Me.simulationIsRunning
        Case Else
          Return False
      End Select
    End Get
  End Property

  Public Function Executing(ByVal cmdName As String) As Boolean
    Select Case cmdName
      Case "Start"
        If Me.simulationIsRunning AndAlso Not Me._latestRunWasFixed Then
          Return True
        Else
          Return False
        End If
      Case "StartFixed"
        If Me.simulationIsRunning AndAlso Me._latestRunWasFixed Then
          Return True
        Else
          Return False
        End If
      Case Else
        Return False
    End Select
  End Function

  Public Overrides Sub Apply(ByVal cmdName As String)
    Select Case cmdName
      Case "undo"
        autogameUndoer.Undo()
      Case "undo all"
        autogameUndoer.UndoAll()
      Case "redo"
        With autogameUndoer
          .Redo()
        End With
      Case "redo all"
        autogameUndoer.RedoAll()
      Case "Start", "StartFixed"
        If Not simulationIsRunning Then
          ' A run that can be undone is already set up, so it is resumed without a new snapshot.
          ' Otherwise ToUndo records the state before the run, then the run is initialized, and
          ' StartFixed resets the random generator to its fixed state.
          If Me.autogameUndoer.CanUndo Then
            Me._simulation.StartIfPossible()
          Else
            With autogameUndoer
              .ToUndo()
              Me.autoGame.InitializeRun()
              If cmdName = "StartFixed" Then
                Me.autoGame.ResetRandomGeneratorToFixed()
                Me._latestRunWasFixed = True
              Else
                Me._latestRunWasFixed = False
              End If
              Me._simulation.StartIfPossible()
            End With
          End If
        End If
      Case "Stop"
        If Not Me._simulation Is Nothing Then
          Me._simulation.HaltIfRunning()
        End If
    End Select
  End Sub

  Private Sub DiagramAutoPlayer_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
    ' The observer tracks later changes to the setting, and the direct call applies its current
    ' value at once.
    Globals.General.Settings.automaticTokenGameIsNonFifo.AddObserver(AddressOf reflectFifoness)
    reflectFifoness()
    AddHandler editState.NetChanged, AddressOf reflectNetChanged
  End Sub

  Private Sub DiagramAutoPlayer_EnabledChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.EnabledChanged
    If Not Me.Enabled AndAlso simulationIsRunning Then
      ' Unlike the Stop command, this call waits for the halt to finish before the disabled
      ' control goes on.
      Me._simulation.HaltIfRunningAndWait()
    End If
  End Sub

  Friend Event GameReassigned(ByVal newGame As PNTG.PNMLGame)
  Friend Event Started()
  Friend Event Stopped()

End Class
End Namespace
