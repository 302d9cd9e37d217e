' Builds one RoleFire box for each role in the merged role list of the net's transitions, plus one
' role-less box when some transition has no roles and the document is case-sensitive. It lays the
' boxes out left to right in a panel. Hookup stores the net, consumer and provider that the
' rebuild reads; the rebuild also runs on Load and whenever the control becomes visible, while
' resizing only re-places the boxes. Boxes are reused across rebuilds: surplus ones are disposed,
' missing ones created, then each is given its role again.
Imports PNML
Imports PNML.Collections

Namespace UserControls
Public Class RoleFireSelect
  Public Sub New()
    MyBase.New()
    'The Me.InitializeComponent call is required for Windows Forms designer support.
    Me.InitializeComponent()
  End Sub

  ''' <summary>
  ''' Mirrors the RoleFire controls in pnDummy; its order fixes the left-to-right order and which
  ''' box gets which role, merged roles first and the role-less box last.
  ''' </summary>
  Private _roleBoxes As ArrayList = New ArrayList

  Private _net As PNMLNet
  Private _consumer As Consumer
  Private _tasksProvider As TasksProvider

  Public Sub Hookup(ByVal net As PNMLNet, _
    ByVal consumer As Consumer, _
    ByVal prov As TasksProvider _
    )
    _net = net
    _consumer = consumer
    _tasksProvider = prov
    updateRoleBoxes()
  End Sub

  Private Sub updateRoleBoxes()
    Me.SuspendLayout()

    Dim nrRoleBoxes As Integer
    Dim nr As Integer

    Dim mergedRoles As New PNMLRoles

    Dim noRole As Boolean = False
    Dim t As PNMLTransition

    For Each t In _net.Document.AllTransitions
      If t.PossibleRoles.IsEmpty Then
        noRole = True
      Else
        Dim role As PNMLRole
        For Each role In t.PossibleRoles
          mergedRoles.Add(role)
        Next
      End If
    Next


    ' Transitions without roles get a box only when the document is case-sensitive.
    If noRole Then
      noRole = _net.Document.IsCaseSensitive
    End If

    nrRoleBoxes = mergedRoles.Count

    If noRole Then
      nrRoleBoxes += 1
    End If

    ' Each pass drops the last list entry and the last RoleFire found in the panel, until the
    ' counts match.
    Do While _roleBoxes.Count > nrRoleBoxes
      _roleBoxes.RemoveAt(_roleBoxes.Count - 1)
      For i As Integer = pnDummy.Controls.Count - 1 To 0 Step -1
        If TypeOf pnDummy.Controls(i) Is RoleFire Then
          Dim oldBox As Control = pnDummy.Controls(i)
          pnDummy.Controls.RemoveAt(i)
          oldBox.Dispose()
          Exit For
        End If
      Next
    Loop

    If nrRoleBoxes = 0 Then
      Me.Visible = False
      Me.ResumeLayout()
      Exit Sub
    Else
      Do While _roleBoxes.Count < nrRoleBoxes
        Dim newrolebox As New RoleFire
        pnDummy.Controls.Add(newrolebox)
        If _roleBoxes.Count > 0 Then
          Dim oldRolebox As RoleFire = DirectCast(_roleBoxes.Item(_roleBoxes.Count - 1), RoleFire)
          ' This offset is only a start; placeRoleBoxes sets the final positions.
          newrolebox.Left = oldRolebox.Right + 2
        End If
        _roleBoxes.Add(newrolebox)
      Loop
    End If

    nr = 0
    Dim role2 As PNMLRole
    For Each role2 In mergedRoles
      Dim roleBox As RoleFire = DirectCast(_roleBoxes.Item(nr), RoleFire)
      roleBox.SetRole(role2)
      roleBox.SetConsumer(_consumer)
      roleBox.SetTasksProvider(_tasksProvider)
      nr += 1
    Next
    If noRole Then
      ' Here nr equals mergedRoles.Count, so the role-less box is the last one in the list.
      Dim noRoleBox As RoleFire = DirectCast(_roleBoxes.Item(nr), RoleFire)
      noRoleBox.SetRole(Nothing)
      noRoleBox.SetConsumer(_consumer)
      noRoleBox.SetTasksProvider(_tasksProvider)
    End If

    updateContent()
    Me.ResumeLayout()
    Me.Visible = True
  End Sub

  Private Sub updateContent()
    Dim r As RoleFire
    For Each r In _roleBoxes
      r.UpdateContent()
    Next
    placeRoleBoxes()
  End Sub

  Private Sub placeRoleBoxes()
    Dim l As Integer = 0
    Dim r As RoleFire
    For Each r In _roleBoxes
      ' Boxes with no tasks have hidden themselves and are skipped, leaving no gap: with widths
      ' 100, 100, 100 and the middle box empty, the lefts are 0 and 102, and l ends at 204.
      If r.NrTasks > 0 Then
        r.Left = l
        l += r.Width + 2
      End If
    Next

    Dim bDel As Integer = 0
    ' l - 2 is the width used; when it is wider than the control, each box's height leaves 15
    ' pixels free at the bottom.
    If (l - 2) > Me.Width Then
      bDel = 15
    End If

    For Each r In _roleBoxes
      If r.NrTasks > 0 Then
        r.Height = Me.Height - r.Top - bDel
      End If
    Next
  End Sub

  Private Sub roleFireSelect_VisibleChanged(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.VisibleChanged
    If Me.Visible Then
      updateRoleBoxes()
    End If
  End Sub

  Private Sub roleFireSelect_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
    updateRoleBoxes()
  End Sub

  Private Sub roleFireSelect_SizeChanged(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.SizeChanged
    placeRoleBoxes()
  End Sub

End Class
End Namespace
