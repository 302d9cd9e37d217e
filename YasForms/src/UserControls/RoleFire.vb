' Shows, in a group box titled with a role's name, the tasks a supplied provider returns for that
' role, and passes a single selected task to a supplied consumer. Callers set the provider,
' consumer and role, then call UpdateContent; the control hides itself when the list is empty and
' keeps the count for a parent's layout.
Imports PNML
Imports PNML.Collections
Imports System.ComponentModel

Namespace UserControls
Public Class RoleFire

  Public Sub New()
    MyBase.New()
    InitializeComponent()
  End Sub

  Private _tasksProvider As TasksProvider
  Private _consumer As Consumer

  Public Sub SetTasksProvider(ByVal tp As TasksProvider)
    _tasksProvider = tp
  End Sub

  Public Sub SetConsumer(ByVal c As Consumer)
    _consumer = c
  End Sub

  Private _role As PNMLRole = Nothing

  Private ReadOnly Property role() As PNMLRole
    Get
      Return _role
    End Get
  End Property

  ''' <summary>
  ''' A Nothing role is allowed: the title goes blank and Nothing is still passed on to the provider
  ''' and the consumer.
  ''' </summary>
  Public Sub SetRole(ByVal newRole As PNMLRole)
    _role = newRole
    If newRole Is Nothing Then
      gbRole.Text = ""
    Else
      gbRole.Text = newRole.Name
    End If
  End Sub

  Public Sub UpdateContent()
    lbTasks.BeginUpdate()
    lbTasks.Items.Clear()
    If Not _tasksProvider Is Nothing Then
      Dim t As PNMLTask
      ' The provider is asked again on every refresh, so a new role shows only after the next
      ' UpdateContent.
      For Each t In _tasksProvider.Invoke(Me.role)
        lbTasks.Items.Add(t)
      Next
    End If
    lbTasks.EndUpdate()
    Me.Visible = lbTasks.Items.Count > 0
    _nrTasks = lbTasks.Items.Count
  End Sub

  Private _nrTasks As Integer = 0
  Friend ReadOnly Property NrTasks() As Integer
    Get
      Return _nrTasks
    End Get
  End Property

  Private Sub lbTasks_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs) Handles lbTasks.SelectedValueChanged
    ' Only exactly one selected item fires the consumer, so clearing the selection does nothing.
    If lbTasks.SelectedItems.Count <> 1 Then
      Exit Sub
    End If
    If _consumer Is Nothing Then
      Exit Sub
    End If
    Dim task As PNMLTask = DirectCast(lbTasks.SelectedItem, PNMLTask)
    _consumer.Invoke(task.Transition, task.TokenCase, Me.role)
  End Sub
End Class
End Namespace
