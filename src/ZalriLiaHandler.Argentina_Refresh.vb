' Re-runs the passed processor's cell-update handling on dependent cells in the same row whenever
' a key or unit column changes, so checks that rely on another column of that row are evaluated
' again. The changed column's key picks which sibling cells are refreshed, and a column not listed
' here triggers no refresh.
Imports EarthSoft.EDP
Partial Public Class ZalriLiaHandler
    Inherits EddCustomHandler

    ''' <summary>
    ''' sender, e and edp are untyped, so Cell, Row and AfterCellUpdate are resolved by late binding
    ''' at run time; each refresh passes the original sender with a different cell of the same row.
    ''' </summary>
    Private Sub Argentina_Refresh(ByVal sender As Object, ByVal e As Object, ByVal edp As Object)

        ' Keys are lowercased before matching, so every Case label must be written in lowercase,
        ' keeping the accents and the spaces and parentheses of the sample-type key.
        Select Case e.Cell.Column.Key.ToString.ToLower()

            Case "cn_detectado"
                edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("CN_Libre"))

            Case "código_de_la_estación"
                edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("Temperatura_ambiente"))
                edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("Temperatura_del_Agua"))
                edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("DO_Campo"))
                edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("pH_CAMPO"))
                edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("COND_Campo"))
                edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("TDS_Campo"))
                edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("Turbidez"))
                edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("Caudal"))
                edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("CN_Libre"))
                edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("Na_porcentaje"))

            ' Refreshes the same ten field cells as the station code, in the same order.
            Case "código_matriz_de_muestra"
                edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("Temperatura_ambiente"))
                edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("Temperatura_del_Agua"))
                edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("DO_Campo"))
                edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("pH_CAMPO"))
                edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("COND_Campo"))
                edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("TDS_Campo"))
                edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("Turbidez"))
                edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("Caudal"))
                edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("CN_Libre"))
                edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("Na_porcentaje"))

            Case "cond_campo"
                edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("COND_Campo_Unidad"))

            Case "cond_campo_unidad"
                edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("COND_Campo"))

            Case "tds_campo_unidad"
                edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("TDS_Campo"))

            Case "tipo_muestra (n/b/d)"
                edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("codigo_madre_muestra"))

        End Select
    End Sub

End Class
