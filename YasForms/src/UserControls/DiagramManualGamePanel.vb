Imports PNML
Imports PNMLUtilities

Namespace UserControls
Public Class DiagramManualGamePanel

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    Public ReadOnly Property DiagramViewer() As DiagramManualPlayer
        Get
            Return ucDiagramManualPlayer
        End Get
    End Property


    ''' <summary>
    ''' The nets are not needed; any net change refreshes the selector.
    ''' </summary>
    Private Sub reflectNetChange(ByVal oldNet As PNMLNet, ByVal newNet As PNMLNet)
        updateRoleFireSelect()
    End Sub

    Private Sub ucDiagramManualPlayer_Load(ByVal sender As Object, ByVal e As System.EventArgs) _
    Handles ucDiagramManualPlayer.Load
        '² updates when ucDiagramManualPlayer change net
        AddHandler DiagramViewer.EditState.NetChanged, _
        AddressOf reflectNetChange

        '² updates when game marking changes
        AddHandler DiagramViewer.MarkingChanged, _
        AddressOf updateRoleFireSelect

        ' Fills the selector once for the initial state, before any event fires.
        updateRoleFireSelect()
    End Sub

End Class
End Namespace
