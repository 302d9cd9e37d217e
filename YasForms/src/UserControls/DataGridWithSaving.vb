' Pairs a grid with a save button. Assigning DataSource binds a DataTable to the grid, or clears
' and disables the grid for Nothing. Clicking save asks for a file name and writes the text that
' ToCSV builds from that same table.
Imports System.IO
Imports System.Text
Imports System.Data

Namespace UserControls
Public Class DataGridWithSaving
    Dim _datatable As DataTable = Nothing
    Public Property DataSource() As DataTable
        Get
            Return _datatable
        End Get
        Set(ByVal value As DataTable)

            _datatable = value
            If value Is Nothing Then
                dg.DataSource = Nothing
                dg.Enabled = False
            Else
                dg.Enabled = True
                ' Layout of the grid is put off while the new table is bound and resumed once
                ' binding is done.
                dg.SuspendLayout()
                dg.DataSource = _datatable
                dg.ResumeLayout()
            End If
        End Set
    End Property

    Private Sub btnSave_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSave.Click
        ' Without a table there is nothing to write, and ToCSV reads the table's columns directly.
        If Me.DataSource Is Nothing Then Exit Sub
        sfdSave.Filter = "Comma Separated Values Format (*.csv)|*.csv|All files (*.*)|*.*"
        sfdSave.Title = "Save report"
        Dim ret As System.Windows.Forms.DialogResult = sfdSave.ShowDialog(Me.ParentForm)

        If ret = Windows.Forms.DialogResult.OK Then
            Dim filename As String = sfdSave.FileName
            saveTable(filename)
            MessageBox.Show("Report saved to: " & filename, "Report saved", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If

    End Sub

    Private Sub saveTable(ByVal filename As String)
        ' FileMode.Create overwrites an existing file of the same name.
        Dim fs As New FileStream(filename, FileMode.Create)
        Dim sw As New StreamWriter(fs)
        sw.Write(ToCSV)
        sw.Close()
        fs.Close()
    End Sub
    ''' <summary>
    ''' Writes a header line of column names, then one line per row, with fields joined by ";" and
    ''' no separator after the last one; columns A,B with one row (1,"x") give "A;B" and then "1;x".
    ''' </summary>
    Public Function ToCSV() As String
        Dim sb As New StringBuilder("")
        Dim cnt = 1
        For Each col As DataColumn In _datatable.Columns
            sb.Append(col.ColumnName)
            ' cnt runs from 1 to the column count, so a separator is added only between names.
            If cnt < _datatable.Columns.Count Then sb.Append(";")
            cnt += 1
        Next
        sb.Append(Environment.NewLine)
        For Each row As DataRow In _datatable.Rows
            Dim o() As Object = row.ItemArray
            Dim i = 1
            For Each v As Object In o
                ' A DBNull field prints as an empty string.
                sb.Append(v.ToString)
                If i < o.Length Then sb.Append(";")
                i += 1
            Next
            sb.Append(Environment.NewLine)
        Next
        Return sb.ToString
    End Function
End Class
End Namespace
