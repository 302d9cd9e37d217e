Namespace Velvonix
Partial Class assignRoles
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents btCancel As System.Windows.Forms.Button
    Private WithEvents dgAssignRoles As System.Windows.Forms.DataGrid
    Private WithEvents dgTransitionNameColumnStyle As System.Windows.Forms.DataGridTextBoxColumn
    Private WithEvents dgRoleColumnStyle As System.Windows.Forms.DataGridBoolColumn
    Private WithEvents rbAllTasks As System.Windows.Forms.RadioButton
    Private WithEvents rbTasksInCurrentNet As System.Windows.Forms.RadioButton
    Private WithEvents dgTaskAssignmentTableStyle As System.Windows.Forms.DataGridTableStyle
    Private WithEvents gbTransitionsShown As System.Windows.Forms.GroupBox
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(assignRoles))
        Me.dgAssignRoles = New System.Windows.Forms.DataGrid
        Me.dgTaskAssignmentTableStyle = New System.Windows.Forms.DataGridTableStyle
        Me.dgTransitionNameColumnStyle = New System.Windows.Forms.DataGridTextBoxColumn
        Me.dgRoleColumnStyle = New System.Windows.Forms.DataGridBoolColumn
        Me.btnOK = New System.Windows.Forms.Button
        Me.btCancel = New System.Windows.Forms.Button
        Me.rbAllTasks = New System.Windows.Forms.RadioButton
        Me.rbTasksInCurrentNet = New System.Windows.Forms.RadioButton
        Me.gbTransitionsShown = New System.Windows.Forms.GroupBox
        CType(Me.dgAssignRoles, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.gbTransitionsShown.SuspendLayout()
        Me.SuspendLayout()
        '
        'dgAssignRoles
        '
        Me.dgAssignRoles.AllowSorting = False
        Me.dgAssignRoles.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.dgAssignRoles.BackgroundColor = System.Drawing.SystemColors.Control
        Me.dgAssignRoles.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.dgAssignRoles.CaptionVisible = False
        Me.dgAssignRoles.DataMember = ""
        Me.dgAssignRoles.HeaderForeColor = System.Drawing.SystemColors.ControlText
        Me.dgAssignRoles.Location = New System.Drawing.Point(16, 72)
        Me.dgAssignRoles.Name = "dgAssignRoles"
        Me.dgAssignRoles.PreferredColumnWidth = 100
        Me.dgAssignRoles.RowHeadersVisible = False
        Me.dgAssignRoles.Size = New System.Drawing.Size(272, 128)
        Me.dgAssignRoles.TabIndex = 0
        '
        'dgTaskAssignmentTableStyle
        '
        Me.dgAssignRoles.TableStyles.AddRange(New System.Windows.Forms.DataGridTableStyle() {Me.dgTaskAssignmentTableStyle})
        Me.dgTaskAssignmentTableStyle.DataGrid = Me.dgAssignRoles
        Me.dgTaskAssignmentTableStyle.GridColumnStyles.AddRange(New System.Windows.Forms.DataGridColumnStyle() {Me.dgTransitionNameColumnStyle, Me.dgRoleColumnStyle})
        Me.dgTaskAssignmentTableStyle.HeaderForeColor = System.Drawing.SystemColors.ControlText
        Me.dgTaskAssignmentTableStyle.MappingName = "task assignments"
        Me.dgTaskAssignmentTableStyle.RowHeadersVisible = False
        '
        'dgTransitionNameColumnStyle
        '
        Me.dgTransitionNameColumnStyle.Format = ""
        Me.dgTransitionNameColumnStyle.FormatInfo = Nothing
        Me.dgTransitionNameColumnStyle.HeaderText = "task"
        Me.dgTransitionNameColumnStyle.MappingName = "transitionName"
        Me.dgTransitionNameColumnStyle.ReadOnly = True
        Me.dgTransitionNameColumnStyle.Width = 75
        '
        'dgRoleColumnStyle
        '
        Me.dgRoleColumnStyle.Alignment = System.Windows.Forms.HorizontalAlignment.Center
        Me.dgRoleColumnStyle.AllowNull = False
        Me.dgRoleColumnStyle.FalseValue = False
        Me.dgRoleColumnStyle.HeaderText = "(role)"
        Me.dgRoleColumnStyle.MappingName = "role"
        Me.dgRoleColumnStyle.NullValue = Nothing
        Me.dgRoleColumnStyle.TrueValue = True
        Me.dgRoleColumnStyle.Width = 20
        '
        'btnOK
        '
        Me.btnOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btnOK.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnOK.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(102, Byte), Integer))
        Me.btnOK.Location = New System.Drawing.Point(126, 214)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.TabIndex = 1
        Me.btnOK.Text = "OK"
        '
        'btCancel
        '
        Me.btCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btCancel.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!)
        Me.btCancel.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(102, Byte), Integer))
        Me.btCancel.Location = New System.Drawing.Point(214, 214)
        Me.btCancel.Name = "btCancel"
        Me.btCancel.TabIndex = 5
        Me.btCancel.Text = "Cancel"
        '
        'rbAllTasks
        '
        Me.rbAllTasks.Checked = True
        Me.rbAllTasks.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!)
        Me.rbAllTasks.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(102, Byte), Integer))
        Me.rbAllTasks.Location = New System.Drawing.Point(24, 16)
        Me.rbAllTasks.Name = "rbAllTasks"
        Me.rbAllTasks.Size = New System.Drawing.Size(112, 24)
        Me.rbAllTasks.TabIndex = 32
        Me.rbAllTasks.TabStop = True
        Me.rbAllTasks.Text = "in whole net"
        '
        'rbTasksInCurrentNet
        '
        Me.rbTasksInCurrentNet.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!)
        Me.rbTasksInCurrentNet.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(102, Byte), Integer))
        Me.rbTasksInCurrentNet.Location = New System.Drawing.Point(144, 16)
        Me.rbTasksInCurrentNet.Name = "rbTasksInCurrentNet"
        Me.rbTasksInCurrentNet.Size = New System.Drawing.Size(128, 24)
        Me.rbTasksInCurrentNet.TabIndex = 33
        Me.rbTasksInCurrentNet.Text = "in current net"
        '
        'gbTransitionsShown
        '
        Me.gbTransitionsShown.Controls.Add(Me.rbAllTasks)
        Me.gbTransitionsShown.Controls.Add(Me.rbTasksInCurrentNet)
        Me.gbTransitionsShown.Location = New System.Drawing.Point(8, 8)
        Me.gbTransitionsShown.Name = "gbTransitionsShown"
        Me.gbTransitionsShown.Size = New System.Drawing.Size(280, 48)
        Me.gbTransitionsShown.TabIndex = 34
        Me.gbTransitionsShown.TabStop = False
        Me.gbTransitionsShown.Text = "tasks shown:"
        '
        'assignRoles
        '
        Me.AcceptButton = Me.btnOK
        Me.AutoScale = False
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.CancelButton = Me.btCancel
        Me.ClientSize = New System.Drawing.Size(304, 245)
        Me.ControlBox = False
        Me.Controls.Add(Me.gbTransitionsShown)
        Me.Controls.Add(Me.btCancel)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.dgAssignRoles)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "assignRoles"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Assign roles to tasks"
        CType(Me.dgAssignRoles, System.ComponentModel.ISupportInitialize).EndInit()
        Me.gbTransitionsShown.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

#End Region

End Class
End Namespace
