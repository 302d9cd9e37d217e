' Shows a PNMLRole in a group box and lists the role's transitions that the parent MainForm's game
' state allows to fire, so the user can pick one to activate. Assigning Role only sets the caption
' and enabled state, so UpdateTransitions must be called to fill the list. Selecting exactly one
' listed transition passes it, with the role, to the form's dsfPetriNet.
Option Explicit On 
Option Strict On

Imports PNML

Namespace Velvonix.UserControls
Friend Class RoleFire

#Region " Code "

    Friend Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    Private pRole As PNMLRole = Nothing

    Friend Property Role() As PNMLRole
        Get
            Return pRole
        End Get
        Set(ByVal Value As PNMLRole)

            If pRole Is Value Then Return

            pRole = Value

            If Value Is Nothing Then
                Me.Enabled = False

                Me.lbTransitions.Items.Clear()
                Me.gbRole.Text = ""

            Else
                Me.gbRole.Text = Role.name
                Me.Enabled = True
            End If

        End Set
    End Property

    Friend Sub UpdateTransitions()

        If Me.Role Is Nothing Then Return

        ' The control must be hosted on a MainForm, or CType throws an InvalidCastException.
        Dim myMainForm As MainForm = CType(Me.ParentForm, MainForm)

        Me.lbTransitions.BeginUpdate()

        Me.lbTransitions.Items.Clear()

        ' The list stays empty while the game state can produce; otherwise it gets only the
        ' transitions that CanConsume accepts.
        If Not myMainForm.GameState.CanProduce Then
            For Each transition As PNMLTransition In Me.Role.Transitions
                If myMainForm.GameState.CanConsume(transition) Then
                    Me.lbTransitions.Items.Add(transition)
                End If
            Next
        End If

        Me.lbTransitions.EndUpdate()

    End Sub

#End Region

    Private Sub lbTransitions_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lbTransitions.SelectedValueChanged

        If Me.Role Is Nothing Then Return

        If Me.lbTransitions.SelectedItems.Count <> 1 Then Return

        Dim myMainForm As Velvonix.MainForm = CType(Me.ParentForm, Velvonix.MainForm)

        Dim transition As PNMLTransition = DirectCast(Me.lbTransitions.SelectedItem, PNMLTransition)
        If Not transition Is Nothing Then
            myMainForm.dsfPetriNet.activateTransitionFromRole(transition, Me.Role)
        End If

    End Sub

End Class
End Namespace
