' Stand-in for the host's API (EDP data processor): the grid control over a section's DataTable,
' with just the members that the handler reaches late-bound after a cell edit.
Namespace EarthSoft.Common.Windows.Forms
    Public Class Grid
        Public ReadOnly Property Rows As New List(Of GridRow)

        Public Sub New(ByVal table As DataTable)
            Dim band As New GridBand(Me)
            For Each view As DataRowView In table.DefaultView
                Rows.Add(New GridRow(view, band))
            Next
        End Sub
    End Class

    Public Class GridBand
        Public ReadOnly Property Layout As GridLayout

        Public Sub New(ByVal grid As Grid)
            Layout = New GridLayout(grid)
        End Sub
    End Class

    Public Class GridLayout
        Public ReadOnly Property Grid As Grid

        Public Sub New(ByVal grid As Grid)
            Me.Grid = grid
        End Sub
    End Class

    Public Class GridRow
        Public ReadOnly Property ListObject As DataRowView
        Public ReadOnly Property Band As GridBand
        Public ReadOnly Property Cells As GridCellCollection

        Public Sub New(ByVal view As DataRowView, ByVal band As GridBand)
            ListObject = view
            Me.Band = band
            Cells = New GridCellCollection(Me)
        End Sub
    End Class

    ''' <summary>The cells of a row, by column key, ignoring case.</summary>
    Public Class GridCellCollection
        Private ReadOnly _row As GridRow

        Public Sub New(ByVal row As GridRow)
            _row = row
        End Sub

        Default Public ReadOnly Property Item(ByVal key As String) As GridCell
            Get
                Return New GridCell(_row, New GridColumn(_row.ListObject.Row.Table.Columns(key).ColumnName))
            End Get
        End Property
    End Class

    Public Class GridColumn
        Public ReadOnly Property Key As String

        Public Sub New(ByVal key As String)
            Me.Key = key
        End Sub
    End Class

    Public Class GridCell
        Public ReadOnly Property Row As GridRow
        Public ReadOnly Property Column As GridColumn

        Public Sub New(ByVal row As GridRow, ByVal column As GridColumn)
            Me.Row = row
            Me.Column = column
        End Sub

        Public ReadOnly Property Value As Object
            Get
                Return Row.ListObject.Row(Column.Key)
            End Get
        End Property
    End Class

    Public Class CellEventArgs
        Inherits EventArgs

        Public ReadOnly Property Cell As GridCell

        Public Sub New(ByVal cell As GridCell)
            Me.Cell = cell
        End Sub
    End Class
End Namespace
