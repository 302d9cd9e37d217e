Imports Microsoft.VisualBasic
Imports System
Namespace Velvonix


Partial Class TransitionArcEditorForm
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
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

    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents ucTransitionArcEditor As Velvonix.UserControls.NodeListEditor

    '<remarks>
    'Required method for Designer support - do not modify
    'the contents of this method with the code editor.
    '</remarks>
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(TransitionArcEditorForm))
        Me.btnCancel = New System.Windows.Forms.Button
        Me.btnOK = New System.Windows.Forms.Button
        Me.ucTransitionArcEditor = New Velvonix.UserControls.NodeListEditor
        Me.SuspendLayout()
        '
        'btnCancel
        '
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(88, 184)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.TabIndex = 10
        Me.btnCancel.Text = "Cancel"
        '
        'btnOK
        '
        Me.btnOK.Location = New System.Drawing.Point(8, 184)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.TabIndex = 9
        Me.btnOK.Text = "OK"
        '
        'ucTransitionArcEditor
        '
        Me.ucTransitionArcEditor.Location = New System.Drawing.Point(8, 8)
        Me.ucTransitionArcEditor.Name = "ucTransitionArcEditor"
        Me.ucTransitionArcEditor.Size = New System.Drawing.Size(152, 176)
        Me.ucTransitionArcEditor.TabIndex = 11
        '
        'TransitionArcEditorForm
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(168, 213)
        Me.Controls.Add(Me.ucTransitionArcEditor)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnOK)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "TransitionArcEditorForm"
        Me.Tag = "inflow"
        Me.Text = "input places"
        Me.ResumeLayout(False)

    End Sub

End Class
End Namespace
