' Re-runs the cell-update logic for dependent cells in the same row after one of three columns
' changes, by calling AfterCellUpdate on the passed edp object once for each dependent cell. All
' three parameters are typed Object, so every member access here is resolved late, at run time.
Imports EarthSoft.Common
Imports EarthSoft.EDP

Partial Public Class ZalriLiaHandler
    Inherits EddCustomHandler

#Region " Pascua"

    Private Sub Pascua_Refresh(sender As Object, e As Object, edp As Object)

        Dim updateColumn As String

        ' The key is lowercased before it is compared, so a column keyed "Código_De_La_Estación"
        ' becomes "código_de_la_estación" and matches the first branch. The literals below must
        ' therefore stay lowercase.
        updateColumn = e.Cell.Column.Key.ToString.ToLower

        If updateColumn = "código_de_la_estación" Then

            ' The first two branches re-process the same nine cells in the same order, so a change
            ' to one list should be copied to the other.
            edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("Aire_Temperatura_C"))
            edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("Agua_Temperatura_C"))
            edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("Conductividad_Campo_uS"))
            edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("Oxigeno_Disuelto_mg"))
            edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("pH_CAMPO"))
            edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("Sal_Campo"))
            edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("TDS"))
            edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("Turbiedad_Ntu"))
            edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("Flujo"))

        ElseIf updateColumn = "código_matriz_de_muestra" Then

            edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("Aire_Temperatura_C"))
            edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("Agua_Temperatura_C"))
            edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("Conductividad_Campo_uS"))
            edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("Oxigeno_Disuelto_mg"))
            edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("pH_CAMPO"))
            edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("Sal_Campo"))
            edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("TDS"))
            edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("Turbiedad_Ntu"))
            edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("Flujo"))

        ElseIf updateColumn = "tipo_de_muestra" Then

            ' Only this one cell is refreshed for this column. Changes to any column not named
            ' above fall through, and nothing is re-run.
            edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("ID_de_muestra_de_origen"))

        End If

    End Sub
#End Region

End Class
