Namespace UserControls
Partial Class PropertyEditor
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

  Private WithEvents pg As System.Windows.Forms.PropertyGrid

  'NOTE: The following procedure is required by the Windows Form Designer
  'It can be modified using the Windows Form Designer.  
  'Do not modify it using the code editor.
  <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
    Me.pg = New System.Windows.Forms.PropertyGrid()
    Me.SuspendLayout()
    '
    'pg
    '
    Me.pg.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.pg.CommandsVisibleIfAvailable = True
    Me.pg.LargeButtons = False
    Me.pg.LineColor = System.Drawing.SystemColors.ScrollBar
    Me.pg.Location = New System.Drawing.Point(8, 8)
    Me.pg.Name = "pg"
    Me.pg.Size = New System.Drawing.Size(208, 304)
    Me.pg.TabIndex = 0
    Me.pg.Text = "properties"
    Me.pg.ViewBackColor = System.Drawing.SystemColors.Window
    Me.pg.ViewForeColor = System.Drawing.SystemColors.WindowText
    '
    'PropertyEditor
    '
    Me.Controls.Add(Me.pg)
    Me.Name = "PropertyEditor"
    Me.Size = New System.Drawing.Size(224, 320)
    Me.ResumeLayout(False)

  End Sub

End Class
End Namespace
