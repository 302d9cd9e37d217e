Namespace Velvonix
Partial Public Class AutoGameViewSwitch
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private WithEvents rbViewReport As System.Windows.Forms.RadioButton
    Private WithEvents rbViewDiagram As System.Windows.Forms.RadioButton
    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.rbViewReport = New System.Windows.Forms.RadioButton()
        Me.rbViewDiagram = New System.Windows.Forms.RadioButton()
        Me.SuspendLayout()
        '
        'rbViewReport
        '
        Me.rbViewReport.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.rbViewReport.Location = New System.Drawing.Point(72, 0)
        Me.rbViewReport.Name = "rbViewReport"
        Me.rbViewReport.Size = New System.Drawing.Size(56, 24)
        Me.rbViewReport.TabIndex = 1
        Me.rbViewReport.Text = "report"
        '
        'rbViewDiagram
        '
        Me.rbViewDiagram.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.rbViewDiagram.Location = New System.Drawing.Point(8, 0)
        Me.rbViewDiagram.Name = "rbViewDiagram"
        Me.rbViewDiagram.Size = New System.Drawing.Size(56, 24)
        Me.rbViewDiagram.TabIndex = 0
        Me.rbViewDiagram.Text = "model"
        '
        'AutoGameViewSwitch
        '
        Me.Controls.Add(Me.rbViewReport)
        Me.Controls.Add(Me.rbViewDiagram)
        Me.Name = "AutoGameViewSwitch"
        Me.Size = New System.Drawing.Size(128, 24)
        Me.ResumeLayout(False)

    End Sub

End Class
End Namespace
