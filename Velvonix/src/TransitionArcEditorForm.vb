' A dialog that hosts the transition arc editor control for one transition and arc type. OK
' commits the control's edits and redraws the main form's net view, while Cancel only hides the
' dialog.
Imports PNML
Namespace Velvonix


Partial Class TransitionArcEditorForm

    Private _mainForm As MainForm

    Friend Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    Friend Sub LoadTransitionArcs(
    ByVal mainForm As MainForm,
    ByVal trans As PNMLTransition, 
    ByVal arcType As String)
        ' With no transition the dialog just hides, and the previous main form reference is kept.
        If trans Is Nothing Then
            Me.Hide()
            Return
        End If

        _mainForm = mainForm
        ucTransitionArcEditor.LoadTransitionArcs(trans, arcType)
    End Sub


    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnOK.Click
        ucTransitionArcEditor.Commit()
        Me.Hide()
        ' _mainForm stays Nothing until a load with a transition has run, so the redraw is skipped
        ' in that case.
        If _mainForm IsNot Nothing Then _mainForm.dsfPetriNet.Invalidate()
    End Sub

    Private Sub btnCancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnCancel.Click
        ' Closes without calling Commit.
        Me.Hide()
    End Sub

End Class
End Namespace
