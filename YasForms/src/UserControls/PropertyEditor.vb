Imports PNML

Namespace UserControls
Public Class PropertyEditor

  Public Sub New()
    MyBase.New()

    'This call is required by the Windows Form Designer.
    InitializeComponent()

  End Sub

  Public Property SelectedObject() As PNML.IPNMLObject
    Get
      ' The grid is only set through this property, so the cast holds.
      Return DirectCast(Me.pg.SelectedObject, PNML.IPNMLObject)
    End Get
    Set(ByVal Value As PNML.IPNMLObject)
      Me.pg.SelectedObject = Value
    End Set
  End Property
End Class
End Namespace
