Namespace UserControls
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class NetTreeView
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub
    Private WithEvents gbTreeview As System.Windows.Forms.GroupBox
    Private WithEvents tvNet As System.Windows.Forms.TreeView
    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.gbTreeview = New System.Windows.Forms.GroupBox
        Me.tvNet = New System.Windows.Forms.TreeView
        Me.gbTreeview.SuspendLayout()
        Me.SuspendLayout()
        '
        'gbTreeview
        '
        Me.gbTreeview.Controls.Add(Me.tvNet)
        Me.gbTreeview.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gbTreeview.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.gbTreeview.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.gbTreeview.Location = New System.Drawing.Point(0, 0)
        Me.gbTreeview.Name = "gbTreeview"
        Me.gbTreeview.Size = New System.Drawing.Size(150, 150)
        Me.gbTreeview.TabIndex = 39
        Me.gbTreeview.TabStop = False
        Me.gbTreeview.Text = "hierarchy"
        '
        'tvNet
        '
        Me.tvNet.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tvNet.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.tvNet.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tvNet.ImageIndex = -1
        Me.tvNet.LabelEdit = True
        Me.tvNet.Location = New System.Drawing.Point(10, 16)
        Me.tvNet.Name = "tvNet"
        Me.tvNet.SelectedImageIndex = -1
        Me.tvNet.Size = New System.Drawing.Size(128, 126)
        Me.tvNet.Sorted = True
        Me.tvNet.TabIndex = 16
        '
        'NetTreeView
        '
        Me.Controls.Add(Me.gbTreeview)
        Me.Name = "NetTreeView"
        Me.gbTreeview.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
End Class
End Namespace
