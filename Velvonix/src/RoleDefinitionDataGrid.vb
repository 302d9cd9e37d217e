' A DataGrid that can look up the data row under its current position.
Imports System
Imports System.ComponentModel
Imports System.Data
Imports System.Windows.Forms


Namespace Velvonix


Class RoleDefinitionDataGrid
    Inherits DataGrid

    Private ReadOnly Property currentRow() As DataRow
        Get
            ' Takes the grid's CurrencyManager, reads its list as a DataView and indexes it by the
            ' current position; any failure, such as a source that is not a DataView, gives
            ' Nothing.
            Try
                Dim cm As CurrencyManager = _
                CType(BindingContext(Me.DataSource, Me.DataMember), _
                CurrencyManager)
                Dim dv As DataView = CType(cm.List, DataView)
                Return dv.Item(cm.Position).Row
            Catch e As Exception
                Return Nothing
            End Try
        End Get
    End Property
End Class
End Namespace
