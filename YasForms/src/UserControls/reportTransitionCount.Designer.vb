Imports PNMLUtilities

Namespace UserControls
Partial Class reportTransitionCount
  Inherits System.Windows.Forms.UserControl

  'UserControl overrides dispose to clean up the component list.
  Protected Overrides Sub Dispose(ByVal disposing As Boolean)
    If disposing Then
      If Not (components Is Nothing) Then
        components.Dispose()
      End If
    End If
    MyBase.Dispose(disposing)
  End Sub

  'Required by the Windows Form Designer
  Private components As System.ComponentModel.IContainer

  Friend WithEvents dg As BaseControls.UserControls.DataGridWithSaving

  'NOTE: The following procedure is required by the Windows Form Designer
  'It can be modified using the Windows Form Designer.  
  'Do not modify it using the code editor.
  <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
    Me.Name = "reportTransitionCount"
    Me.Size = New System.Drawing.Size(440, 368)
    Me.components = New System.ComponentModel.Container
    Me.dg = New BaseControls.UserControls.DataGridWithSaving
    Me.SuspendLayout()
    '
    'dgReportOnResources
    '
    Me.dg.Dock = System.Windows.Forms.DockStyle.Fill
    Me.dg.Location = New System.Drawing.Point(0, 0)
    Me.dg.Name = "dgReportOnResources"
    Me.dg.Size = New System.Drawing.Size(672, 488)
    Me.dg.TabIndex = 10
    '
    'reportTabResources
    '
    Me.Controls.Add(Me.dg)
    Me.Text = "Transition Count"
    Me.Name = "reportTabResources"
    Me.Size = New System.Drawing.Size(672, 488)
    Me.ResumeLayout(False)

  End Sub

End Class
End Namespace
