Imports System.Drawing
Imports System.Collections

Namespace Velvonix.UserControls
Partial Friend Class RoleFireSelect
	Inherits UserControl

	''' <summary>
	''' The control starts hidden and is shown only on demand.
	''' </summary>
	Friend Sub New()
		' This call is required by the Windows Form Designer.
		Me.InitializeComponent()

		' Add any initialization after the InitializeComponent() call.
		Me.Hide()
	End Sub

	Private _mainform As MainForm

	Friend ReadOnly Property mainForm() As MainForm
		Get
			If _mainform Is Nothing Then
				Me.Hide()
			End If
			Return _mainform
		End Get
	End Property

	Private _role2box As New Hashtable()
	Private Sub initializeRoles()

		Me.SuspendLayout()
		'remove all boxes that where there
		Dim fireBox As RoleFire
		For Each fireBox In _role2box.Values
			Me.Controls.Remove(fireBox)
			fireBox.Dispose()
		Next
		'clear the list
		_role2box.Clear()

		'loop through roles
		Dim roleCount As Integer = 0
		Dim pnmlRole As PNML.PNMLRole
		For Each pnmlRole In mainForm.EditState.Net.document.roles
			'do not add empty roles..
			If Not pnmlRole.Transitions.IsEmpty() Then
				fireBox = New RoleFire()
				' Boxes sit in one row left to right: the third box starts at 2 * box width. Roles
				' without transitions take no slot.
				fireBox.Location = New Point(roleCount * fireBox.Width, 0)
				roleCount += 1
				Me.Controls.Add(fireBox)

				' Hashtable.Add throws if the same role is added twice.
				_role2box.Add(pnmlRole, fireBox)
				fireBox.Role = pnmlRole
			End If
		Next

		Me.UpdateTransitionsWhenVisible()
		Me.resizeRoleBoxes()
		Me.ResumeLayout()

	End Sub

	Private _updateWhenBecomingVisible As Boolean = False
	''' <summary>
	''' When hidden, only a pending flag is set instead of refreshing.
	''' </summary>
	Friend Sub UpdateTransitionsWhenVisible()
		If Not Me.Visible Then
			_updateWhenBecomingVisible = True
		Else
			Me.updateTransitions()
			_updateWhenBecomingVisible = False
		End If
	End Sub

	Private Sub updateTransitions()
		Dim fireBox As RoleFire
		For Each fireBox In _role2box.Values
			fireBox.UpdateTransitions()
		Next
	End Sub


	Private Sub resizeRoleBoxes()
		Dim scrollBarHeight As Integer = 0
		If Me.HScroll Then
			'get the height of the scrollbar
			For Each c As Control In Me.Controls
				If TypeOf c Is HScrollBar Then
					scrollBarHeight = c.Height
					Exit For
				End If
			Next
			'a bug in .net seems to errornius claim a scrollbar is shown at this point
			scrollBarHeight = 15
			Me.VScroll = False
		End If

		Dim fireBox As RoleFire
		For Each fireBox In _role2box.Values
			' Example: 136 - 0 - 15 - 3 gives a box height of 118.
			fireBox.Height = Me.Height - fireBox.Location.Y - scrollBarHeight - 3
		Next
	End Sub

	Private Sub roleFireSelect_VisibleChanged(ByVal sender As Object, ByVal e As EventArgs) Handles Me.VisibleChanged

		If Me.mainForm Is Nothing Then
			Me.Hide()
			Exit Sub
		End If
		If Me.Visible Then
			' Showing takes this control's height from the drawing area and hiding gives it back,
			' so both branches must use the same Height.
			Me.mainForm.dsfPetriNet.Height = Me.mainForm.dsfPetriNet.Height - _
			 Me.Height
			Me.initializeRoles()
		Else
			Me.mainForm.dsfPetriNet.Height = Me.mainForm.dsfPetriNet.Height + _
			 Me.Height
		End If
	End Sub

	Private Sub roleFireSelect_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
		'now we can get the mainform
		Me._mainform = DirectCast(Me.ParentForm, MainForm)
		If Me.mainForm Is Nothing Then
			Me.Hide()
			Exit Sub
		End If
		Me.initializeRoles()
	End Sub

	Private Sub roleFireSelect_SizeChanged(ByVal sender As Object, ByVal e As EventArgs) Handles Me.SizeChanged
		Me.resizeRoleBoxes()
	End Sub
End Class
End Namespace
