Namespace UserControls
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DataGridWithSaving
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents pnBottom As System.Windows.Forms.Panel

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Friend WithEvents btnSave As System.Windows.Forms.Button
    Friend WithEvents DataGridTableStyle1 As System.Windows.Forms.DataGridTableStyle
    Friend WithEvents dg As YasForms.UserControls.AutoResizingDataGrid
    Friend WithEvents sfdSave As System.Windows.Forms.SaveFileDialog
    Friend ClonableDataGridTextBoxColumn1 As YasForms.UserControls.AutoResizingDataGrid.ClonableDataGridTextBoxColumn
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.pnBottom = New System.Windows.Forms.Panel
        Me.btnSave = New System.Windows.Forms.Button
        Me.DataGridTableStyle1 = New System.Windows.Forms.DataGridTableStyle
        Me.dg = New YasForms.UserControls.AutoResizingDataGrid(Me.components)
        Me.ClonableDataGridTextBoxColumn1 = New YasForms.UserControls.AutoResizingDataGrid.ClonableDataGridTextBoxColumn
        Me.sfdSave = New System.Windows.Forms.SaveFileDialog
        Me.pnBottom.SuspendLayout()
        CType(Me.dg, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'pnBottom
        '
        Me.pnBottom.Controls.Add(Me.btnSave)
        Me.pnBottom.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.pnBottom.Location = New System.Drawing.Point(0, 328)
        Me.pnBottom.Name = "pnBottom"
        Me.pnBottom.Size = New System.Drawing.Size(456, 40)
        Me.pnBottom.TabIndex = 0
        '
        'btnSave
        '
        Me.btnSave.Location = New System.Drawing.Point(8, 8)
        Me.btnSave.Name = "btnSave"
        Me.btnSave.Size = New System.Drawing.Size(80, 24)
        Me.btnSave.TabIndex = 0
        Me.btnSave.Text = "Save report"
        '
        'DataGridTableStyle1
        '
        Me.DataGridTableStyle1.DataGrid = Me.dg
        Me.DataGridTableStyle1.GridColumnStyles.AddRange(New System.Windows.Forms.DataGridColumnStyle() {Me.ClonableDataGridTextBoxColumn1})
        Me.DataGridTableStyle1.HeaderForeColor = System.Drawing.SystemColors.ControlText
        Me.DataGridTableStyle1.MappingName = ""
        Me.DataGridTableStyle1.RowHeadersVisible = False
        '
        'dg
        '
        Me.dg.BackgroundColor = System.Drawing.SystemColors.Control
        Me.dg.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.dg.CaptionBackColor = System.Drawing.SystemColors.Control
        Me.dg.CaptionFont = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.dg.CaptionForeColor = System.Drawing.SystemColors.ControlText
        Me.dg.CaptionText = "aggregated:"
        Me.dg.CaptionVisible = False
        Me.dg.CausesValidation = False
        Me.dg.DataMember = ""
        Me.dg.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dg.HeaderForeColor = System.Drawing.SystemColors.ControlText
        Me.dg.Location = New System.Drawing.Point(0, 0)
        Me.dg.Name = "dg"
        Me.dg.ParentRowsVisible = False
        Me.dg.ReadOnly = True
        Me.dg.RowHeadersVisible = False
        Me.dg.Size = New System.Drawing.Size(456, 328)
        Me.dg.TabIndex = 10
        Me.dg.TableStyles.AddRange(New System.Windows.Forms.DataGridTableStyle() {Me.DataGridTableStyle1})
        '
        'ClonableDataGridTextBoxColumn1
        '
        Me.ClonableDataGridTextBoxColumn1.Format = "#######0.##"
        Me.ClonableDataGridTextBoxColumn1.FormatInfo = Nothing
        Me.ClonableDataGridTextBoxColumn1.MappingName = ""
        Me.ClonableDataGridTextBoxColumn1.Width = 90
        '
        'DataGridWithSaving
        '
        Me.Controls.Add(Me.dg)
        Me.Controls.Add(Me.pnBottom)
        Me.Name = "DataGridWithSaving"
        Me.Size = New System.Drawing.Size(456, 368)
        Me.pnBottom.ResumeLayout(False)
        CType(Me.dg, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

End Class
End Namespace
