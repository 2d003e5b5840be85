' When a row cell is edited, re-runs the EDP object's after-cell-update handling on a fixed set of
' other cells in that same row, chosen by the edited column's key, passing the original sender
' through.
Imports EarthSoft.EDP, EarthSoft.Common

Partial Public Class ZalriLiaHandler
    Inherits EarthSoft.EDP.EddCustomHandler


    Private Sub Pierina_Refresh(ByVal sender As Object, ByVal e As Object, ByVal edp As Object)

        ' The key is lowercased before matching, so each Case label must be written in lowercase;
        ' edits to any other column match nothing and refresh no cells.
        Select Case e.Cell.Column.Key.ToString.ToLower

            ' A changed station code re-runs the update handling on each of the nine
            ' field-measurement cells in the same row.
            Case "código_de_la_estación"
                edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("TEMP_A"))
                edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("TEMP_W"))
                edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("DO_CAM"))
                edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("pH_CAMPO"))
                edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("COND_CAM"))
                edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("TDS_CAM"))
                edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("TURB_CAM"))
                edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("FLUJO"))
                edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("PRES_BARO"))

            ' Same nine cells as the station case; keep both lists in step when adding a
            ' measurement column.
            Case "matriz_de_muestra"

                edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("TEMP_A"))
                edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("TEMP_W"))
                edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("DO_CAM"))
                edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("pH_CAMPO"))
                edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("COND_CAM"))
                edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("TDS_CAM"))
                edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("TURB_CAM"))
                edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("FLUJO"))
                edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("PRES_BARO"))

            Case "tipo_muestra (n/b/d)"
                ' Only this one cell is re-run when the sample type changes.
                edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("codigo_madre_muestra"))

        End Select


    End Sub


End Class
