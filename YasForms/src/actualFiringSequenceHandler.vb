' Connects a firing-sequence panel to a net that is being executed. Each half firing pushed by the
' panel is recorded in one export sequence per handler. The Reflect methods move that sequence's
' cursor in step with undo, redo and clear, using startsUndoBlock to find block boundaries. Replay
' applies an imported sequence step by step through the half-firing applier and opens a new undo
' block before each step that starts one, after first rewinding to the initial marking if there is
' history. Import and export go through an injectable importer/exporter.
Imports PNML
Imports FiringSequences
Imports PNMLUtilities

''' <summary>
''' i. e. given a net and a start marking for it we want to execute it
''' </summary>
Public Class ActualFiringSequenceHandler
    Inherits FiringSequenceHandler

    ''' <summary>
    ''' Arguments that are Nothing keep the field defaults: a new edit state, an undo manager built
    ''' on gameStateProvider, an applier that refuses every step, and a dummy importer/exporter.
    ''' </summary>
    Public Sub New(ByVal es As PNMLEditState, ByVal um As IUndoManager, _
        ByVal ha As PNML.PNMLHalfFiringApplier, ByVal fsqImEx As IFsqImExporter)
        MyBase.New()
        If Not es Is Nothing Then _editState = es
        If Not um Is Nothing Then _gameUndoer = um
        If Not ha Is Nothing Then _halfFiringApplier = ha
        If Not fsqImEx Is Nothing Then _fsqImExporter = fsqImEx
    End Sub

    Private Shared Function dummyApplier(ByVal hf As PNMLHalfFiring) As Boolean
        Return False
    End Function

    ''' <summary>
    ''' Reads the field at each call, so the default undo manager follows whatever edit state the
    ''' constructor stored.
    ''' </summary>
    Private Function gameStateProvider() As PNMLUtilities.IRestorable
        Return _editState
    End Function

    Private _fsqImExporter As FiringSequences.IFsqImExporter = New FiringSequences.DummyFsqImExporter

    Private _editState As New PNML.PNMLEditState
    Private ReadOnly Property editState() As PNML.PNMLEditState
        Get
            Return _editState
        End Get
    End Property

    Private _gameUndoer As IUndoManager = New UndoManager(AddressOf gameStateProvider)

    Private _halfFiringApplier As PNML.PNMLHalfFiringApplier = AddressOf dummyApplier

    Private ReadOnly Property fsqToExport() As FiringSequences.FiringSequence
        Get
            ' One sequence per handler instance, created on first access; Push and every Reflect
            ' method work on it.
            Static fsq As New FiringSequences.FiringSequence
            Return fsq
        End Get
    End Property

    ' if you have current marking m and apply hf, you should start a new undoblock (only needed for timed transitions)
    Private Shared Function startsUndoBlock(ByVal hf As PNML.PNMLHalfFiring) As Boolean
        ' AndAlso binds tighter than OrElse: consumptions always start a block, timed transitions
        ' only when nets are configured to appear timeless.
        Return hf.IsConsumption OrElse _
               hf.Transition.IsTimed AndAlso PNML.DefaultConfiguration.Features.NetsAppearTimeless.Value
    End Function


    ' ------------------ interface towards the FiringSequencesPanel 
    Public Overrides Sub Push(ByVal hf As PNML.PNMLHalfFiring)
        fsqToExport.Push(hf)
    End Sub

    Public Overrides ReadOnly Property CanImport() As Boolean
        Get
            Return True
        End Get
    End Property

    Public Overrides ReadOnly Property CanExport() As Boolean
        Get
            Return Not fsqToExport.IsEmpty
        End Get
    End Property

    Public Overrides Sub Export()
        ' The net file's name without extension is handed to the exporter; for example, a.pnml
        ' gives a.
        _fsqImExporter.Export(fsqToExport, IO.Path.GetFileNameWithoutExtension(_editState.Net.Document.FilePath))
    End Sub
    Public Overrides Sub Import()
        Dim fsq As FiringSequences.FiringSequence = Nothing
        Try
            ' Import exceptions are shown to the user, and a Nothing result just ends the import.
            fsq = _fsqImExporter.Import()
        Catch exc As Exception
            MessageBox.Show("importing the firing sequence failed: " & exc.Message)
            Exit Sub
        End Try
        If fsq Is Nothing Then Exit Sub
        Replay(fsq)
    End Sub

    Public Sub Replay(ByVal fsq As FiringSequences.FiringSequence, Optional ByVal giveOutput As Boolean = True)
        ' Playback starts from the initial marking: with history present the user must agree to
        ' rewind, and the export sequence is reset along with the undo history.
        If _gameUndoer.CanUndo Then
            If MessageBox.Show("Rewind to the initial marking and apply the firing sequence?", "Must rewind to apply ...", MessageBoxButtons.YesNo) = DialogResult.No Then
                Return
            End If
            _gameUndoer.UndoAll()
            ReflectUndoAll()
        End If
        Dim probleem As Boolean = False
        ' Counts steps attempted, including one that failed, so 0 means the sequence yielded none.
        ' Example: steps 1 and 2 succeed and step 3 fails, giving nrHf = 3 and the partial
        ' message.
        Dim nrHf As Integer = 0
        While fsq.MoveNext
            nrHf += 1
            ' Each step is resolved against the current net's document; a step that cannot be
            ' resolved stops playback.
            Dim hf As PNMLHalfFiring = fsq.Current(_editState.Net.Document)
            If hf Is Nothing Then
                probleem = True ' bad luck!
                Exit While
            End If
            If startsUndoBlock(hf) Then
                ' Called before the step is applied, so the block boundary comes before the step
                ' that starts it.
                _gameUndoer.ToUndo()
            End If
            If Not _halfFiringApplier(hf) Then
                probleem = True ' bad luck!
                Exit While
            End If
        End While

        If Not giveOutput Then Exit Sub
        If nrHf = 0 Then
            MessageBox.Show("The firing sequence contains no firings.", "Firing sequence playback:")
        ElseIf probleem Then
            MessageBox.Show("The firing sequence has been applied partially, stopping when a step could not be executed.", "Firing sequence playback:")
        Else
            MessageBox.Show("The firing sequence has been applied in full.", "Firing sequence playback:")
        End If
    End Sub

    ' editing the export firing sequence, not the export of the actualsequence
    ' pop all fs-elements until you have popped a net.
    Public Overrides Sub ReflectUndo()
        ' Walks back to the element that begins the undone block, then one step further, leaving
        ' the cursor just before that block.
        While fsqToExport.MovePrevious
            If startsUndoBlock(fsqToExport.Current(_editState.Net.Document)) Then
                fsqToExport.MovePrevious()
                Exit Sub
            End If
        End While
    End Sub
    Public Overrides Sub ReflectRedo()
        ' The first move passes the element that began the block being redone; the loop then stops
        ' at the next block start and steps back so that element is left for the next redo.
        If Not fsqToExport.MoveNext() Then Exit Sub
        While fsqToExport.MoveNext
            If startsUndoBlock(fsqToExport.Current(_editState.Net.Document)) Then
                fsqToExport.MovePrevious()
                Exit Sub
            End If
        End While
    End Sub

    Public Overrides Sub ReflectUndoAll()
        ' Back to the start, matching an undo of everything.
        fsqToExport.Reset()
    End Sub
    Public Overrides Sub ReflectRedoAll()
        ' Moves the cursor past the last element.
        While fsqToExport.MoveNext
        End While
    End Sub

    Public Overrides Sub ReflectClear()
        fsqToExport.Clear()
    End Sub

End Class
