' A diagram viewer that lets the user play a token game on a Petri net with the mouse. Clicks on
' pages and reference places move between nets, and clicks on transitions and places ask the game
' to activate or consume. Each such attempt is wrapped in an undo step. Consumption and production
' callbacks record half-firings in a firing-sequence handler and raise MarkingChanged. Named
' commands go through Applies and then Apply, which keeps the undo manager and the firing-sequence
' handler in step. Every repaint rebuilds the highlighted selection from what the game can
' currently consume or produce.
Imports PNML
Imports PNMLUtilities
Imports PNMLTokenGame

Namespace UserControls
Public Class DiagramManualPlayer
    Inherits DiagramViewer

    Public Event MarkingChanged()

    Private _game As PNMLTokenGame.PNMLGame
    ''' <summary>
    ''' By default the task processor is built from the transition marking of the document's game
    ''' state. Replacing the selector through SetTaskProcessorSelector also resets the game.
    ''' </summary>
    Private _taskProcessorSelector As TaskProcessorProvider = AddressOf defaultTaskProcessorSelector
    ''' <summary>
    ''' Starts as a plain handler and can be swapped through SetFsqHandler.
    ''' </summary>
    Private _fsqHandler As New FiringSequenceHandler

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        SelectionColor = System.Drawing.Color.Red

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    ''' <summary>
    ''' With no game the getter returns False and the setter does nothing, so a value set before a
    ''' game exists is lost.
    ''' </summary>
    Public Property ConsumptionIsFifo() As Boolean
        Get
            If Game Is Nothing Then
                Return False
            Else
                Return Game.ConsumptionIsFifo
            End If
        End Get
        Set(ByVal value As Boolean)
            If Game Is Nothing Then Return
            Game.ConsumptionIsFifo = value
        End Set
    End Property

    Private ReadOnly Property Game() As PNMLTokenGame.PNMLGame
        Get
            Return _game
        End Get
    End Property

    Friend Function Consumptions(ByVal role As PNML.PNMLRole) As PNML.Collections.IPNMLTasksCountableRO
        ' Game is not checked here, so the caller must only use this once a game has been created.
        Return Game.Consumptions(role)
    End Function

    Friend Sub Consume(ByVal trans As PNML.PNMLTransition, ByVal tokenCase As PNML.PNMLCase, ByVal role As PNML.PNMLRole)
        ' An undo step is opened before the attempt, and UntoUndo is called when the game reports
        ' failure, so a refused activation does not stay in the undo history.
        handgameUndoer.ToUndo()
        If Not Game.ActivateTaskFromRole(trans, tokenCase, role) Then
            handgameUndoer.UntoUndo()
        End If
    End Sub

    Private Function defaultTaskProcessorSelector(ByVal doc As PNMLDocument) As IPNMLTimedTaskProcessor
        Return New PNMLTimedTaskProcessor(doc.GameState.TransitionMarking)
    End Function
    Public Sub SetTaskProcessorSelector(ByVal tps As TaskProcessorProvider)
        ' Nothing is ignored, which keeps both the current selector and the current game.
        If tps Is Nothing Then Return
        _taskProcessorSelector = tps
        resetGame()
    End Sub

    Private Sub reflectConsumption(ByVal job As PNMLJob, _
                                   ByVal trans As PNMLTransition, _
                                   ByVal tokens As PNML.Collections.IPNMLPlaceMarkingRO)
        reflectPossibleMarkingChange(trans)
        ' True marks the consuming half of a firing; reflectProduction passes False for the
        ' producing half.
        fsqHandler.Push(New PNML.PNMLHalfFiring(True, job, trans, tokens))
    End Sub

    Private Sub reflectProduction(ByVal job As PNMLJob, _
                                  ByVal trans As PNMLTransition, _
                                  ByVal tokens As PNML.Collections.IPNMLPlaceMarkingRO)
        reflectPossibleMarkingChange(trans)
        fsqHandler.Push(New PNML.PNMLHalfFiring(False, job, trans, tokens))
    End Sub

    Private Sub reflectPossibleMarkingChange(ByVal activeTrans As PNMLTransition)
        ' Shows the net that contains the active transition, so the user sees where tokens moved.
        ' Undo events pass Nothing and keep the current net.
        If Not activeTrans Is Nothing Then EditState.Net = activeTrans.Container
        RaiseEvent MarkingChanged()
        Invalidate()
    End Sub

    Private Sub onUndoManagerEvent()
        reflectPossibleMarkingChange(Nothing)
    End Sub

    Private Function gameStateProvider() As PNMLUtilities.IRestorable
        ' Undo snapshots capture the game state of the document whose net is shown at the moment
        ' of the call.
        Return EditState.Net.Document.GameState
    End Function
    Private ReadOnly Property handgameUndoer() As IUndoManager
        Get
            ' A Static local, so one undo manager is created on first access and reused
            ' afterwards. Both of its callbacks only refresh the marking display without changing
            ' nets.
            Static undoer As New PNMLUtilities.ObservantUndoManager _
                (New UndoManager(AddressOf gameStateProvider), AddressOf onUndoManagerEvent, AddressOf onUndoManagerEvent)
            Return undoer
        End Get
    End Property

    Public Sub UpdateForWE()
        Game.TryToAdvanceToNextRoledConsumption()
        Invalidate()
    End Sub
    Public Sub ReleaseAllJobs()
        ' Pending jobs are forced only once at least one undoable step exists.
        If Not Game Is Nothing AndAlso _
           handgameUndoer.CanUndo Then
            Game.ForceAllPendingJobs()
        End If
    End Sub

    Private Sub mouseDownAndGameMode(ByVal e As MouseEventArgs)
        ' Only single left clicks play; double clicks and other buttons are ignored.
        If Not (e.Button = MouseButtons.Left And e.Clicks = 1) Then Return

        '+ selection
        Dim obj As PNMLNetElement
        Dim pt = System.Drawing.Point.Round(meToPnml(New System.Drawing.PointF(e.X, e.Y)))
        ' Only the first visible element under the point is handled, because of the Exit For.
        For Each obj In VisibleElements(pt)
            elementSelectedAndGameMode(obj)
            Exit For
        Next
    End Sub
    Private Sub elementSelectedAndGameMode(ByVal obj As PNMLNetElement)

        ' + enters nets of clicked subnets
        If obj Is Nothing Then Return

        If TypeOf obj Is PNMLPage Then
            EditState.Net = DirectCast(obj, PNMLPage).net

            '+ a refplace without disambiguation goes to the net of its arc
        ElseIf TypeOf obj Is PNML.PNMLReferencePlace AndAlso _
                Game.DisambiguatingPlaces(obj.Container).Of(obj) Is Nothing Then
            EditState.Net = DirectCast(obj, PNML.PNMLReferencePlace).Arc.Container

            '+ triggers transitions
        ElseIf TypeOf obj Is PNML.PNMLTransition Then
            Dim trans = DirectCast(obj, PNML.PNMLTransition)
            Dim actor = Game.AnyAvailableActorFor(trans)
            handgameUndoer.ToUndo()
            If Not Game.ActivateInManualGameMode(trans, actor) Then
                handgameUndoer.UntoUndo()
            End If

            '+ consumes tokens
        ElseIf TypeOf obj Is PNML.PNMLRefOrPlace Then

            handgameUndoer.ToUndo()
            If Not Game.ActivateInManualGameModePickingAnActorP(DirectCast(obj, PNML.PNMLRefOrPlace)) Then
                handgameUndoer.UntoUndo()
            End If
        End If

    End Sub
    Private ReadOnly Property fsqHandler() As FiringSequenceHandler
        Get
            Return _fsqHandler
        End Get
    End Property
    Private Function applyHalfFiring(ByVal hf As PNMLHalfFiring) As Boolean
        ' A Nothing result from Game.Apply counts as a failed half-firing.
        Return Game.Apply(hf) IsNot Nothing
    End Function

    Public Sub SetFsqHandler(ByVal fsqHP As FsqHandlerProvider)
        If fsqHP Is Nothing Then Return

        ' The provider receives the edit state, the undo manager and the apply callback. If it
        ' returns Nothing, the existing handler is kept.
        Dim fsqh = fsqHP(EditState, handgameUndoer, AddressOf applyHalfFiring)
        If fsqh Is Nothing Then Return
        _fsqHandler = fsqh
    End Sub


    ' 5.1 . 2 Declared commands
    Public Overrides Function Applies(ByVal cmdName As String) As Boolean
        Select Case cmdName
            Case "undo", "undo all"
                Return handgameUndoer.CanUndo
            Case "redo", "redo all"
                Return handgameUndoer.CanRedo
            Case "export fsq"
                Return fsqHandler.CanExport
            Case "import fsq"
                Return fsqHandler.CanImport
            Case Else
                Return False
        End Select
    End Function
    ' 5.1 . 8 Triggered actions
    Public Overrides Sub Apply(ByVal cmdName As String)
        ' Commands that do not currently apply return at once, with no repaint.
        If Not Applies(cmdName) Then Return

        Select Case cmdName
            Case "undo"
                ' Each undo or redo is followed by the matching Reflect call, so the recorded
                ' firing sequence follows the restored game state.
                handgameUndoer.Undo()
                fsqHandler.ReflectUndo()

            Case "undo all"
                handgameUndoer.UndoAll()
                fsqHandler.ReflectUndoAll()

            Case "redo"
                handgameUndoer.Redo()
                fsqHandler.ReflectRedo()

            Case "redo all"
                handgameUndoer.RedoAll()
                fsqHandler.ReflectRedoAll()

            Case "export fsq"
                Try
                    fsqHandler.Export()
                Catch ex As Exception
                    MessageBox.Show("exporting failed: " & ex.Message)
                End Try
                ' Returning here skips Invalidate, since exporting changes no marking.
                Return

            Case "import fsq"
                fsqHandler.Import()

            Case Else
        End Select
        Invalidate()
    End Sub


    Protected Sub setSelection()
        If Me.DesignMode Then Return
        ' The selection is rebuilt from scratch on each call, so nothing selected earlier
        ' survives.
        SelectedObjects.Clear()
        Dim obj As PNMLRefOrPlace
        For Each obj In Game.DisambiguatingPlaces(SelectedObjects.Net).Domain
            SelectedObjects.Add(obj)
        Next
        Dim trans As PNMLTransition
        ' While production is possible somewhere, transitions and pages that can produce are
        ' highlighted. Otherwise, those that can consume are highlighted.
        If Game.CanProduceAnywhere Then
            For Each trans In EditState.Net.trans
                If Game.CanProduceAsAnd(trans) Then
                    SelectedObjects.Add(trans)
                End If
            Next
            Dim page As PNMLPage
            For Each page In EditState.Net.page
                If Game.CanProduce(page.net) Then
                    SelectedObjects.Add(page)
                End If
            Next
        Else
            For Each trans In EditState.Net.trans
                If Game.CanConsume(trans) Then
                    SelectedObjects.Add(trans)
                End If
            Next
            Dim page As PNMLPage
            For Each page In EditState.Net.page
                If Game.CanConsume(page.net) Then
                    SelectedObjects.Add(page)
                End If
            Next
        End If
    End Sub

    Protected Overrides Sub reflectNetChanged(ByVal oldNet As PNML.PNMLNet, ByVal newNet As PNML.PNMLNet)
        ' The game is reset only when the document changes. Moving between nets of the same
        ' document keeps the game and its undo history.
        If oldNet.Document IsNot newNet.Document Then
            resetGame()
        End If
        MyBase.reflectNetChanged(oldNet, newNet)

    End Sub

    Protected Overrides Sub DrawContents(ByVal g As System.Drawing.Graphics)
        ' Because the selection is recomputed on every paint, the Invalidate calls after game
        ' changes are what refresh the highlights.
        setSelection()
        MyBase.DrawContents(g)
    End Sub

    Private Sub DiagramManualPlayer_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        If Not (Me.DesignMode) Then
            Try
                ' A MissingMethodException from resetGame is caught and ignored, so loading still
                ' completes.
                resetGame()
            Catch ex As System.MissingMethodException

            End Try
        End If
    End Sub
    Private Sub DiagramViewer_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs) _
    Handles MyBase.MouseDown
        mouseDownAndGameMode(e)
    End Sub

End Class
End Namespace
