' Re-runs the cell-update handling on the dependent cells of a laboratory results row after one of
' its cells changes. The changed column's key picks which sibling cells are passed to
' edp.AfterCellUpdate. For several columns, UpdateRowCells then refreshes the row, in an order
' that differs per case.
Imports EarthSoft.EDP
Imports EarthSoft.Common.Windows.Forms

Partial Public Class ZalriLiaHandler
	Inherits EddCustomHandler

	Private Sub Resultados_de_Laboratorio_Refresh(sender As Object, e As Object, edp As Object)

		' The key is lowercased before matching, so every Case label is written in lowercase; a
		' column with no matching label causes no action.
		Select Case e.Cell.Column.Key.ToString.ToLower

			' A CAS number change refreshes the result value before UpdateRowCells, and the
			' sampling date and chemical name after it.
			Case "cas_rn"
				edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("valor_del_resultado"))
				UpdateRowCells(sender, e, edp)
				edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("fecha_hora_de_muestreo"))
				edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("nómbre_quimico"))

			Case "codigo_madre_muestra"
				edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("valor_del_resultado"))
				UpdateRowCells(sender, e, edp)

			Case "codigo_unico_muestra"
				edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("valor_del_resultado"))
				edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("fecha_hora_de_muestreo"))
				UpdateRowCells(sender, e, edp)

			Case "comentarios"
				edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("valor_del_resultado"))

			' The analysis date and the sampling date each refresh the other, so editing either
			' one re-checks both.
			Case "fecha_de_análisis"
				edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("fecha_hora_de_muestreo"))

			Case "fecha_hora_de_muestreo"
				edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("fecha_de_análisis"))

			Case "indicador_de_detección"
				edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("valor_del_resultado"))
				edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("límite_de_detección"))

			Case "matriz_de_muestra"
				edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("valor_del_resultado"))

			Case "nombre_de_método_anl_de_laboratorio"
				edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("valor_del_resultado"))
				UpdateRowCells(sender, e, edp)

			' A sample type change reaches the most cells: the detection flag, the result value,
			' both sample codes and the sampling date, then the whole row.
			Case "tipo_muestra (n/b/d)"
				edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("Indicador_De_Detección"))
				edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("valor_del_resultado"))
				edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("codigo_madre_muestra"))
				edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("Codigo_unico_muestra"))
				edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("fecha_hora_de_muestreo"))
				UpdateRowCells(sender, e, edp)

			Case "total_o_disuelto"
				edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("valor_del_resultado"))
				UpdateRowCells(sender, e, edp)

			Case "unidad_de_resultado"
				edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("valor_del_resultado"))
				UpdateRowCells(sender, e, edp)

			' The result value and its unit refresh each other, like the two dates.
			Case "valor_del_resultado"
				edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("unidad_de_resultado"))
				UpdateRowCells(sender, e, edp)

		End Select
	End Sub

End Class
