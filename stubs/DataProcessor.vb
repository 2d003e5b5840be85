' Stand-in for the host's API (EDP data processor): the host object handed to the grid hooks as
' edp. AfterCellUpdate re-checks one cell by writing its value back, which raises ColumnChanged.
Imports EarthSoft.Common.Windows.Forms

Namespace EarthSoft.EDP
    Public Class DataProcessor
        Public Sub AfterCellUpdate(ByVal sender As Object, ByVal cell As Object)
            Dim gridCell As GridCell = CType(cell, GridCell)
            Dim row As DataRow = gridCell.Row.ListObject.Row
            row(gridCell.Column.Key) = row(gridCell.Column.Key)
        End Sub
    End Class
End Namespace
