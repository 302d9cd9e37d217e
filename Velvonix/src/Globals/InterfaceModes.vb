' Tracks which interface mode is active, starting in editing, and tells registered observers when
' it changes. Observers are called only on a real change, so callers such as ModeDependency
' re-evaluate just once per switch.
Imports PNMLUtilities

Namespace Velvonix.Globals
Module InterfaceModes
    Friend Enum e_mode
        editing = 1
        handGaming = 2
        autoGameDiagramming = 3
        autoGameReporting = 4
    End Enum
    Dim _mode As e_mode = e_mode.editing
    Dim _modeChangeObservers As New Observatory

    Friend Sub OnModeChange(ByVal obs As ObserverDelegate)
        _modeChangeObservers.OnChange(obs)
    End Sub
    Friend Property Mode() As e_mode
        Set(ByVal newValue As e_mode)
            ' Assigning the current mode again returns early, without notifying observers.
            If newValue = _mode Then
                Return
            End If
            _mode = newValue
            _modeChangeObservers.Notify()
        End Set
        Get
            Return _mode
        End Get
    End Property

    Friend ReadOnly Property InEditMode As Boolean
        Get
            Return Mode = e_mode.editing
        End Get
    End Property

    Friend ReadOnly Property InManualGameMode As Boolean
        Get
            Return Mode = e_mode.handGaming
        End Get
    End Property

    Friend ReadOnly Property InAutogameMode As Boolean
        Get
            ' Both automatic game modes count, diagramming as well as reporting.
            Return _
                Mode = e_mode.autoGameReporting OrElse _
                Mode = e_mode.autoGameDiagramming
        End Get
    End Property

    Friend ReadOnly Property ReportingAutogame As Boolean
        Get
            Return Mode = e_mode.autoGameReporting
        End Get
    End Property


End Module


End Namespace
