' When a station code, sample matrix or sample-type cell changes, passes that row's dependent
' cells back through edp's AfterCellUpdate so their handling reruns against the new value.
Partial Public Class ZalriLiaHandler
    Inherits EarthSoft.EDP.EddCustomHandler

    ''' <summary>
    ''' All parameters are Object, so members of e and edp are resolved late at run time; e must
    ''' expose Cell.Column.Key and Cell.Row.Cells.
    ''' </summary>
    Private Sub Lag_Norte_Refresh(sender As Object, e As Object, edp As Object)
        ' The key is lowercased first, so "Matriz_De_Muestra" matches "matriz_de_muestra"; labels
        ' must stay lowercase, and other columns do nothing.
        Select Case e.Cell.Column.Key.ToString.ToLower
            ' Nine measurement cells are re-updated in this order, repeated for the matrix column.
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
            ' Only the parent-sample code depends on sample type.
            Case "tipo_muestra (n/b/d)"
                edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("codigo_madre_muestra"))
        End Select
    End Sub

End Class
