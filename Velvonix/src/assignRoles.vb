' Lets the user tick which roles each transition may take, using a DataTable bound to a DataGrid
' with one Boolean column per document role. Load disables the main form and builds the table: a
' visible name column, a hidden column holding the transition object itself, then the role
' columns. It then fills the rows and sizes the columns. The radio buttons switch between the
' current net's transitions and all transitions in the document, and adjustRowsForTransitions adds
' or prunes rows to match. OK writes only the changed ticks back to the transitions, and both OK
' and Cancel close this form and re-enable the main form.
Imports PNML
Imports PNMLImaging

Namespace Velvonix
Friend Class assignRoles

    Friend Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    ''' <summary>
    ''' Must be assigned before the form loads, because Load and both buttons dereference it without
    ''' a check.
    ''' </summary>
    Friend mainform As MainForm

    ''' <summary>
    ''' Load replaces this instance with a named table before binding it to the grid.
    ''' </summary>
    Private WithEvents _dt As DataTable = New DataTable()
    Private ReadOnly Property dt() As DataTable
        Get
            Return _dt
        End Get
    End Property


    ''' <summary>
    ''' Column names are "role" plus the role name, so two roles with equal names share one column.
    ''' A grid style is created only when none with that mapping exists, and it copies its settings
    ''' from the dgRoleColumnStyle template.
    ''' </summary>
    Private Sub addRoleColumnIfMissing(ByVal role As PNMLRole)
        If Not dt.Columns.Contains("role" + role.name) Then
            If Not dgTaskAssignmentTableStyle.GridColumnStyles.Contains("role" + role.name) Then
                Dim dgNewColumnStyle As DataGridBoolColumn = New DataGridBoolColumn
                dgTaskAssignmentTableStyle.GridColumnStyles.Add(dgNewColumnStyle)
                dgNewColumnStyle.MappingName = "role" + role.name
                dgNewColumnStyle.HeaderText = role.name
                dgNewColumnStyle.AllowNull = dgRoleColumnStyle.AllowNull
                dgNewColumnStyle.FalseValue = dgRoleColumnStyle.FalseValue
                dgNewColumnStyle.TrueValue = dgRoleColumnStyle.TrueValue
                dgNewColumnStyle.NullValue = dgRoleColumnStyle.NullValue
                dgNewColumnStyle.ReadOnly = dgRoleColumnStyle.ReadOnly
            End If
            Dim dc As DataColumn = New DataColumn("role" + role.name, System.Type.GetType("System.Boolean"))
            dt.Columns.Add(dc)
            ' New columns reject nulls and default to True, so existing rows start ticked for a
            ' newly added role.
            dc.AllowDBNull = False
            dc.DefaultValue = True
        End If
    End Sub

    ''' <summary>
    ''' The row is added to the table before its role cells are filled. Each cell for a role in the
    ''' transition's document is then overwritten with that role's current membership in
    ''' PossibleRoles.
    ''' </summary>
    Private Sub addRowForTransition(ByVal trans As PNMLTransition)
        Dim dr As DataRow = dt.NewRow()
        dr("transitionName") = Features.NameToDisplay(trans)
        dr("transition") = trans
        dt.Rows.Add(dr)
        For Each role As PNMLRole In trans.document.roles
            dr("role" + role.name) = trans.PossibleRoles.Contains(role)
        Next role
    End Sub

    ''' <summary>
    ''' Rows are matched by object identity with a linear scan, so filling the table costs one full
    ''' scan per transition.
    ''' </summary>
    Private ReadOnly Property existingRowForTransition(ByVal trans As PNMLTransition) As DataRow
        Get
            For Each d As DataRow In dt.Rows
                If d("transition") Is trans Then
                    Return d
                End If
            Next d
            Return Nothing
        End Get
    End Property


    ''' <summary>
    ''' The first pass sums the measured natural width of each visible column that has a grid style.
    ''' Visible columns without a style reserve PreferredColumnWidth. The second pass scales each
    ''' styled column to its share of the leftover width. Example: grid width 403 with no row
    ''' headers gives 400 spare; natural widths 100 and 60 become 250 and 150.
    ''' </summary>
    Private Sub resizeColumns()
        Dim requiredColumnWidth As Integer = 0
        Dim columnsShown As Integer = 0
        Dim columnsHidden As Integer = 0
        For Each dc As DataColumn In dt.Columns
            If dc.ColumnMapping <> MappingType.Hidden Then
                If dgTaskAssignmentTableStyle.GridColumnStyles(dc.ColumnName) IsNot Nothing Then
                    requiredColumnWidth += properColumnSize(dc)
                    columnsShown += dgTaskAssignmentTableStyle.GridColumnStyles(dc.ColumnName).Width
                Else
                    columnsHidden += dgTaskAssignmentTableStyle.PreferredColumnWidth
                End If
            End If
        Next dc
        ' A 3-pixel margin, plus the row header width when row headers are shown.
        Dim firstColWidth As Integer = 3
        If dgTaskAssignmentTableStyle.RowHeadersVisible Then
            firstColWidth += dgTaskAssignmentTableStyle.RowHeaderWidth
        End If
        Dim spareColumnSpace As Integer = dgAssignRoles.Width - firstColWidth
        spareColumnSpace -= columnsHidden
        For Each dc As DataColumn In dt.Columns
            If dc.ColumnMapping <> MappingType.Hidden AndAlso dgTaskAssignmentTableStyle.GridColumnStyles(dc.ColumnName) IsNot Nothing Then
                dgTaskAssignmentTableStyle.GridColumnStyles(dc.ColumnName).Width = CInt(properColumnSize(dc) * spareColumnSpace / requiredColumnWidth)
            End If
        Next dc
    End Sub

    ''' <summary>
    ''' Measures the column name, including any "role" prefix, and, for string columns, every cell
    ''' value, each with a 500-pixel layout width. Returns the widest result rounded to an integer.
    ''' The Graphics object comes from the grid's handle and is disposed before returning.
    ''' </summary>
    Private Function properColumnSize(ByVal dc As DataColumn) As Integer
        Dim colName As String = dc.ColumnName
        Dim _graphics As Graphics = Graphics.FromHwnd(dgAssignRoles.Handle)
        Dim sTransFormat As New StringFormat(StringFormat.GenericTypographic)
        Dim tsize As SizeF = _graphics.MeasureString(colName, dgAssignRoles.Font, 500, sTransFormat)
        Dim maxWidth As Double = tsize.Width
        If dc.DataType Is System.Type.GetType("System.String") Then
            For Each dlf As DataRow In dc.Table.Rows
                Dim s As String = dlf(colName).ToString()
                If Not IsDBNull(s) Then
                    tsize = _graphics.MeasureString(s, dgAssignRoles.Font, 500, sTransFormat)
                    If tsize.Width > maxWidth Then
                        maxWidth = tsize.Width
                    End If
                End If
            Next dlf
        End If
        _graphics.Dispose()
        Return CInt(maxWidth)
    End Function

    Private Sub setRowsForTransitions()
        ' Clearing first makes adjustRowsForTransitions take its full-fill branch when the
        ' current-net option is checked.
        dt.Rows.Clear()
        adjustRowsForTransitions()
    End Sub

    ''' <summary>
    ''' In current-net mode, an empty table is filled with that net's transitions that CanHaveRoles.
    ''' A non-empty table is only pruned of rows whose transition lies in another container; nothing
    ''' is added. In all-tasks mode, missing transitions from the whole document are appended and
    ''' existing rows are kept, so unsaved ticks survive a switch between modes.
    ''' </summary>
    Private Sub adjustRowsForTransitions()
        If rbTasksInCurrentNet.Checked Then
            If dt.Rows.Count = 0 Then
                For Each trans As PNMLTransition In mainform.EditState.Net.trans
                    If trans.CanHaveRoles Then
                        If existingRowForTransition(trans) Is Nothing Then
                            addRowForTransition(trans)
                        End If
                    End If
                Next trans
            Else
                ' Iterating backwards keeps the remaining indices valid while rows are removed.
                For RowNo As Integer = dt.Rows.Count - 1 To 0 Step -1
                    Dim dr As DataRow = dt.Rows(RowNo)
                    Dim trans As PNMLTransition = CType(dr("transition"), PNMLTransition)
                    If trans.container IsNot mainform.EditState.Net Then
                        dt.Rows.Remove(dr)
                    End If
                Next RowNo
            End If
        ElseIf rbAllTasks.Checked Then
            For Each trans As PNMLTransition In mainform.EditState.Net.document.AllTransitions
                If trans.CanHaveRoles Then
                    If existingRowForTransition(trans) Is Nothing Then
                        addRowForTransition(trans)
                    End If
                End If
            Next trans
        End If
        resizeColumns()
    End Sub

    Private Sub Me_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        mainform.Enabled = False
        _dt = New DataTable("task assignments")

        _transitionNamesAreEditable = False
        dgAssignRoles.DataSource = dt
        dt.Columns.Add(New DataColumn("transitionName", System.Type.GetType("System.String")))
        dt.Columns("transitionName").ReadOnly = Not _transitionNamesAreEditable
        dt.Columns("transitionName").AllowDBNull = False
        ' A throwaway transition is built only to obtain the runtime type used for the hidden
        ' object column.
        Dim transTypeExample As PNMLTransition = New PNMLTransition(PNMLTransition.e_firingSemantics.and, New Point(), New Size(), New PNMLDocument())
        Dim transType As Type = transTypeExample.GetType()
        dt.Columns.Add(New DataColumn("transition", transType))
        ' Hidden mapping keeps the transition object in each row without the grid showing it.
        dt.Columns("transition").ColumnMapping = MappingType.Hidden
        dt.Columns("transition").ReadOnly = True

        For Each role As PNMLRole In mainform.EditState.Net.document.roles
            addRoleColumnIfMissing(role)
        Next role

        setRowsForTransitions()
        resizeColumns()
        ' Blocks adding and deleting rows through the grid; rows are managed only by the methods
        ' above.
        dt.DefaultView.AllowDelete = False
        dt.DefaultView.AllowNew = False
    End Sub


    ''' <summary>
    ''' Each role cell is compared with the transition's current PossibleRoles. AddRole or
    ''' RemoveRole is called only where they differ, so unchanged pairs are left alone. A cell that
    ''' cannot be read, such as one for a role without a column, skips just that role.
    ''' </summary>
    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        For Each dr As DataRow In dt.Rows
            Dim trans As PNMLTransition
            Try
                trans = CType(dr("transition"), PNMLTransition)
            Catch ex As Exception
                trans = Nothing
            End Try
            If trans IsNot Nothing Then
                For Each role As PNMLRole In mainform.EditState.Net.document.roles
                    Try
                        Dim thisTransPossiblyHasThisRole As Boolean = CBool(dr("role" + role.name))
                        Dim thisTransPossiblyHasThisRoleAlready As Boolean = trans.PossibleRoles.Contains(role)
                        If ((thisTransPossiblyHasThisRole) AndAlso (Not thisTransPossiblyHasThisRoleAlready)) Then
                            trans.AddRole(role)
                        ElseIf Not thisTransPossiblyHasThisRole AndAlso thisTransPossiblyHasThisRoleAlready Then
                            trans.RemoveRole(role)
                        End If
                    Catch
                    End Try
                Next
                ' Load sets this flag to False, so names are not written back as the form stands.
                If _transitionNamesAreEditable Then
                    trans.name = CType(dr("transitionName"), String)
                End If
            End If
        Next dr
        Close()
        mainform.Enabled = True
        mainform.Select()
        mainform.Focus()
    End Sub
    ''' <summary>
    ''' Closing without touching the transitions discards every tick made in the table.
    ''' </summary>
    Private Sub btCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btCancel.Click
        Close()
        mainform.Enabled = True
        mainform.Select()
        mainform.Focus()
    End Sub

    Private _transitionNamesAreEditable As Boolean

    ''' <summary>
    ''' CheckedChanged fires both when this button becomes checked and when it becomes unchecked.
    ''' That means choosing all tasks also arrives here and runs the all-tasks branch.
    ''' </summary>
    Private Sub rbTasksInCurrentNet_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rbTasksInCurrentNet.CheckedChanged
        adjustRowsForTransitions()
    End Sub

    Private Sub dgAssignRoles_SizeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgAssignRoles.SizeChanged
        resizeColumns()
    End Sub

    ''' <summary>
    ''' A mouse-up inside a cell inverts a Boolean cell's value. Cells holding other types, such as
    ''' the name column, throw InvalidCastException, which is ignored.
    ''' </summary>
    Private Sub dgAssignRoles_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles dgAssignRoles.MouseUp
        Dim hti As DataGrid.HitTestInfo = dgAssignRoles.HitTest(e.X, e.Y)
        If hti.Type = DataGrid.HitTestType.Cell Then
            Try
                dgAssignRoles(hti.Row, hti.Column) = Not DirectCast(dgAssignRoles(hti.Row, hti.Column), Boolean)
            Catch ex As InvalidCastException
            End Try
        End If
    End Sub
End Class
End Namespace
