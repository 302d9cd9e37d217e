' Keeps a DataGrid's columns filling its width. On every size or data-source change, ResizeColumns
' first makes sure the grid has a managed table style with a template text-box column. It then
' adds a clone of the template for each DataTable column not yet styled and gives every visible
' column an equal share of the width, with hidden columns set to width 0. It listens to the bound
' table's ColumnChanged through the myDataTable field, which is set only after a complete resize,
' and resizes again when the number of visible columns changes.
Option Strict On

Imports System.ComponentModel
Imports System.Data
Imports System.Drawing
Imports System.Windows.Forms

Public Class AutoResizingDataGrid

    ' Dieser Constructor wurde vom Windows Form-Designer erforderlich.

    Public Sub New(ByVal Container As IContainer)
        ' Chains to the parameterless constructor so InitializeComponent runs before the grid
        ' joins the container.
        MyClass.New()

        'Erforderlich für die Unterstützung des Windows Form-Designers
        Container.Add(Me)
    End Sub
    Public Sub New()
        MyBase.New()

        'Dieser Aufruf wird vom Windows Form-Designer benötigt.
        InitializeComponent()

        'Hinzugefügten Code nach dem InitializeComponent()-Aufruf einfügen
    End Sub

    ''' <summary>
    ''' Table style this grid manages; setMyTableStyles compares it with TableStyles(0) to tell
    ''' whether setup is already done.
    ''' </summary>
    Private WithEvents myTableStyle As DataGridTableStyle = Nothing
    ''' <summary>
    ''' Template column: it keeps an empty MappingName so it binds to no data column, and Clone
    ''' copies its format and width into each new column.
    ''' </summary>
    Private WithEvents myTextBoxColumnStyle As ClonableDataGridTextBoxColumn = Nothing
    ''' <summary>
    ''' Bound table whose ColumnChanged is handled; assigning it attaches the handler and assigning
    ''' Nothing detaches it.
    ''' </summary>
    Private WithEvents myDataTable As DataTable = Nothing

    Private Sub setMyTableStyles()
        If TableStyles.Count > 0 Then
            ' The current first style is already the managed one, so there is nothing left to set
            ' up.
            If myTableStyle Is TableStyles(0) Then
                Exit Sub
            End If
            myTableStyle = TableStyles(0)
        Else
            myTableStyle = New DataGridTableStyle
        End If
        If myTextBoxColumnStyle Is Nothing Then
            myTextBoxColumnStyle = New ClonableDataGridTextBoxColumn
        Else
            Dim myColumnStyle As DataGridColumnStyle
            ' With an old template present, text-box columns of the adopted style get an empty
            ' MappingName so they stop showing data; if the template itself is found among them,
            ' the loop jumps to the setup below without making a new template.
            For Each myColumnStyle In myTableStyle.GridColumnStyles
                If myColumnStyle Is myTextBoxColumnStyle Then
                    GoTo stylesReady  'wurde bereits erledigt
                End If
                If TypeOf myColumnStyle Is DataGridTextBoxColumn Then
                    myColumnStyle.MappingName = ""
                End If
            Next
            myTextBoxColumnStyle = New ClonableDataGridTextBoxColumn
        End If
stylesReady:
        TableStyles.AddRange(New DataGridTableStyle() {myTableStyle})
        myTableStyle.DataGrid = Me
        myTableStyle.GridColumnStyles.AddRange(New DataGridColumnStyle() {myTextBoxColumnStyle})
        myTableStyle.HeaderForeColor = SystemColors.ControlText
        myTableStyle.MappingName = ""
        myTableStyle.RowHeadersVisible = False

        ' Shows at most two decimals and at least one integer digit, e.g. 1234.567 as 1234.57;
        ' clones inherit this format and the 90-pixel width.
        myTextBoxColumnStyle.Format = "#######0.##"
        myTextBoxColumnStyle.FormatInfo = Nothing
        myTextBoxColumnStyle.MappingName = ""
        myTextBoxColumnStyle.Width = 90
    End Sub

    Public Sub ResizeColumns()
        setMyTableStyles()
        ' Detaches from the previous table first; it is reattached at the end only if every column
        ' was styled, so early exits leave no table watched.
        myDataTable = Nothing
        Dim table As DataTable
        Try
            ' A DataSource that is not a DataTable, such as a DataSet, makes the cast throw and
            ' ends the resize; a null DataSource casts to Nothing and is handled below.
            table = CType(Me.DataSource, DataTable)
        Catch e As InvalidCastException
            Exit Sub
        Catch e As NullReferenceException
            Exit Sub
        End Try
        If table Is Nothing Then Return
        If table.Columns.Count = 0 Then
            Exit Sub
        End If
        Dim nrVisCols As Integer = nrVisibleColumns(table)
        If nrVisCols = 0 Then Exit Sub
        Dim totalwidth As Integer = 3
        If (myTableStyle.RowHeadersVisible) Then totalwidth += Me.RowHeaderWidth
        ' Example: Width 400, row headers hidden, 3 visible columns gives (400 - 3) / 3 = 132.33,
        ' which Convert.ToInt32 rounds to 132, and 130 after the next line.
        Dim colWidth As Integer = Convert.ToInt32(CDbl(Me.Width - totalwidth) / CDbl((nrVisCols)))
        colWidth -= 2
        myTableStyle.MappingName = table.TableName
        Dim myColumn As System.Data.DataColumn
        For Each myColumn In table.Columns
            ' Columns already styled under their name keep their style and only get a new width;
            ' new ones get a template clone mapped and titled by column name.
            If Not myTableStyle.GridColumnStyles.Contains(myColumn.ColumnName) Then
                Dim x As ClonableDataGridTextBoxColumn = myTextBoxColumnStyle.Clone()
                x.MappingName = myColumn.ColumnName
                x.HeaderText = myColumn.ColumnName
                myTableStyle.GridColumnStyles.Add(x)
            End If
            ' Hidden columns stay in the style but take no space, matching nrVisibleColumns, which
            ' leaves them out of the divisor.
            If myColumn.ColumnMapping = MappingType.Hidden Then
                myTableStyle.GridColumnStyles(myColumn.ColumnName).Width = 0
            Else
                myTableStyle.GridColumnStyles(myColumn.ColumnName).Width = colWidth
            End If
        Next
        myDataTable = table
    End Sub

    ''' <summary>
    ''' Counts columns whose ColumnMapping is not Hidden; ResizeColumns divides the width by this
    ''' count.
    ''' </summary>
    Private Shared Function nrVisibleColumns(ByVal dt As DataTable) As Integer
        Dim result As Integer = 0
        Dim myColumn As System.Data.DataColumn
        For Each myColumn In dt.Columns
            If myColumn.ColumnMapping = MappingType.Hidden Then Continue For
            result += 1
        Next
        Return result

    End Function
    ''' <summary>
    ''' Every size change redoes the width split, so the columns keep filling the grid as it is
    ''' resized.
    ''' </summary>
    Private Sub me_SizeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.SizeChanged
        ResizeColumns()
    End Sub

    Private Sub me_DataSourceChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.DataSourceChanged
        ResizeColumns()
    End Sub

    ''' <summary>
    ''' Runs on each cell value change in the bound table, but resizes only when the visible-column
    ''' count differs from the one last seen here.
    ''' </summary>
    Private Sub me_ColumnChanged(ByVal sender As Object, ByVal e As DataColumnChangeEventArgs) Handles myDataTable.ColumnChanged
        ' Per-instance memory of the last count; it starts at 0, so the first change in a table
        ' with visible columns triggers a resize.
        Static _nrVisibleCols As Integer = 0
        Dim x As Integer = nrVisibleColumns(myDataTable)
        If _nrVisibleCols = x Then Exit Sub
        _nrVisibleCols = x
        ResizeColumns()
    End Sub

#Region " *** class ClonableDataGridTextBoxColumn *** "

    Friend Class ClonableDataGridTextBoxColumn
        Inherits DataGridTextBoxColumn

        Public Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' Copies the display settings but not MappingName, which ResizeColumns sets on each clone.
        ''' </summary>
        Friend Function Clone() As ClonableDataGridTextBoxColumn
            Dim result As New ClonableDataGridTextBoxColumn
            result.Alignment = Alignment
            result.Format = Format
            result.FormatInfo = FormatInfo
            result.HeaderText = HeaderText
            result.Site = Site
            result.Width = Width
            Return result

        End Function

    End Class
#End Region


End Class
