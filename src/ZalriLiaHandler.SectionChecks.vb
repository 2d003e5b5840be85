' Validates rows as their column values change. Each Check_ handler takes the
' DataColumnChangeEventArgs of one change, calls ERR37 first and then picks further checks by the
' lower-cased name of the changed column. ERR01 compares a numeric field result with warning
' limits from the action-level dataset, converting units when needed, and then sets or clears
' ERR21 on that result column. ERR01 also reads the station code, the sample matrix and some unit
' or detection columns of the same row, so changing one of those columns re-runs ERR01 on every
' result column that depends on it. ERR01 needs ds_ActionLevels to hold dt_action_level_parameter
' and rt_unit_conversion_factor and actionLevelsList to have entries; otherwise it only clears
' ERR21.
Imports EarthSoft.EDP
Imports EarthSoft.Common

Partial Public Class ZalriLiaHandler
	Inherits EarthSoft.EDP.EddCustomHandler

#Region "SCREEN CHECKS BY TABLE"
	''' <summary>
	''' Column names are lower-cased before matching, so every Case label must be written in lower
	''' case, including the accented station-code name; a column that matches no label gets only
	''' ERR37.
	''' </summary>
	Sub Check_CR10X(ByVal sender As Object, ByVal e As System.Data.DataColumnChangeEventArgs)
		ERR37(e)
		Select Case e.Column.ColumnName.ToLower
			Case "código_de_la_estación"
				ERR21(e)
			Case "ws"
				ERR08(e)
			Case "wd"
				ERR09(e)
			Case "at_2m"
				ERR10(e)
			Case "at_10m"
				ERR10(e)
			Case "rh"
				ERR11(e)
			Case "bp"
				ERR12(e)
			Case "rn"
				ERR13(e)
			Case "rnacc"
				ERR14(e)
			Case "wsmax"
				ERR15(e)
			Case "wsmin"
				ERR16(e)
			Case "atmax"
				ERR17(e)
			Case "atmin"
				ERR18(e)
		End Select

	End Sub

	''' <summary>
	''' The station code picks the action-level code and the matrix filters the limit rows, so a
	''' change to either re-checks all nine result columns. A change to a single result column
	''' re-checks only that column.
	''' </summary>
	Sub Check_Pierina(ByVal sender As Object, ByVal e As System.Data.DataColumnChangeEventArgs)
		ERR37(e)
		Select Case e.Column.ColumnName.ToLower
			' These names go through ERR01's own lower-cased Select, so "pH_CAMPO" reaches the
			' "ph_campo" case there.
			Case "matriz_de_muestra"
				ERR01(e, "TEMP_A")
				ERR01(e, "TEMP_W")
				ERR01(e, "DO_CAM")
				ERR01(e, "pH_CAMPO")
				ERR01(e, "COND_CAM")
				ERR01(e, "TDS_CAM")
				ERR01(e, "TURB_CAM")
				ERR01(e, "FLUJO")
				ERR01(e, "PRES_BARO")
			Case "código_de_la_estación"
				ERR21(e)
				ERR01(e, "TEMP_A")
				ERR01(e, "TEMP_W")
				ERR01(e, "DO_CAM")
				ERR01(e, "pH_CAMPO")
				ERR01(e, "COND_CAM")
				ERR01(e, "TDS_CAM")
				ERR01(e, "TURB_CAM")
				ERR01(e, "FLUJO")
				ERR01(e, "PRES_BARO")
			Case "cond_cam"
				ERR01(e, e.Column.ColumnName)
			Case "do_cam"
				ERR01(e, e.Column.ColumnName)
			Case "fecha_hora_de_muestreo"
				ERR33(e)
			Case "flujo"
				ERR01(e, e.Column.ColumnName)
			Case "ph_campo"
				ERR01(e, e.Column.ColumnName)
				ERR22(e)
			Case "pres_baro"
				ERR01(e, e.Column.ColumnName)
			Case "temp_a"
				ERR01(e, e.Column.ColumnName)
			Case "temp_w"
				ERR01(e, e.Column.ColumnName)
			Case "tds_cam"
				ERR01(e, e.Column.ColumnName)
			Case "turb_cam"
				ERR01(e, e.Column.ColumnName)
			Case "codigo_madre_muestra"
				ERR26(e)
				ERR28(e, "Codigo_unico_muestra", e.Column.ColumnName)
			Case "tipo_muestra (n/b/d)"
				ERR26(e)
		End Select
	End Sub

	''' <summary>
	''' Checks the same columns in the same way as Check_Pierina. ERR01 treats this table's matrix
	''' column the same way, through Lag_Norte.TableName.
	''' </summary>
	Sub Check_Lag_Norte(ByVal sender As Object, ByVal e As System.Data.DataColumnChangeEventArgs)
		ERR37(e)
		Select Case e.Column.ColumnName.ToLower
			Case "matriz_de_muestra"
				ERR01(e, "TEMP_A")
				ERR01(e, "TEMP_W")
				ERR01(e, "DO_CAM")
				ERR01(e, "pH_CAMPO")
				ERR01(e, "COND_CAM")
				ERR01(e, "TDS_CAM")
				ERR01(e, "TURB_CAM")
				ERR01(e, "FLUJO")
				ERR01(e, "PRES_BARO")
			Case "código_de_la_estación"
				ERR21(e)
				ERR01(e, "TEMP_A")
				ERR01(e, "TEMP_W")
				ERR01(e, "DO_CAM")
				ERR01(e, "pH_CAMPO")
				ERR01(e, "COND_CAM")
				ERR01(e, "TDS_CAM")
				ERR01(e, "TURB_CAM")
				ERR01(e, "FLUJO")
				ERR01(e, "PRES_BARO")
			Case "cond_cam"
				ERR01(e, e.Column.ColumnName)
			Case "do_cam"
				ERR01(e, e.Column.ColumnName)
			Case "fecha_hora_de_muestreo"
				ERR33(e)
			Case "flujo"
				ERR01(e, e.Column.ColumnName)
			Case "ph_campo"
				ERR01(e, e.Column.ColumnName)
				ERR22(e)
			Case "pres_baro"
				ERR01(e, e.Column.ColumnName)
			Case "temp_a"
				ERR01(e, e.Column.ColumnName)
			Case "temp_w"
				ERR01(e, e.Column.ColumnName)
			Case "tds_cam"
				ERR01(e, e.Column.ColumnName)
			Case "turb_cam"
				ERR01(e, e.Column.ColumnName)
			Case "codigo_madre_muestra"
				ERR26(e)
				ERR28(e, "Codigo_unico_muestra", e.Column.ColumnName)
			Case "tipo_muestra (n/b/d)"
				ERR26(e)
		End Select
	End Sub

	''' <summary>
	''' ERR01 reads the units for COND_Campo and TDS_Campo from their "_unidad" columns and only
	''' checks CN_Libre when CN_Detectado is "Y". For that reason those columns re-run ERR01 on the
	''' result they govern.
	''' </summary>
	Private Sub Check_Argentina(ByVal sender As Object, ByVal e As System.Data.DataColumnChangeEventArgs)
		ERR37(e)
		Select Case e.Column.ColumnName.ToLower
			Case "código_de_la_estación"
				ERR21(e)
				ERR01(e, "Temperatura_ambiente")
				ERR01(e, "Temperatura_del_Agua")
				ERR01(e, "DO_Campo")
				ERR01(e, "PH_campo")
				ERR01(e, "COND_Campo")
				ERR01(e, "TDS_Campo")
				ERR01(e, "Turbidez")
				ERR01(e, "Caudal")
				ERR01(e, "CN_Libre")
				ERR01(e, "Na_porcentaje")
			Case "código_matriz_de_muestra"
				ERR01(e, "Temperatura_ambiente")
				ERR01(e, "Temperatura_del_Agua")
				ERR01(e, "DO_Campo")
				ERR01(e, "PH_campo")
				ERR01(e, "COND_Campo")
				ERR01(e, "TDS_Campo")
				ERR01(e, "Turbidez")
				ERR01(e, "Caudal")
				ERR01(e, "CN_Libre")
				ERR01(e, "Na_porcentaje")
			' A change to the detection flag can turn the CN_Libre limit check on or off.
			Case "cn_detectado"
				ERR01(e, "CN_Libre")
			Case "fecha_de_muestreo"
				ERR33(e)
			Case "temperatura_ambiente"
				ERR01(e, e.Column.ColumnName)
			Case "temperatura_del_agua"
				ERR01(e, e.Column.ColumnName)
			Case "do_campo"
				ERR01(e, e.Column.ColumnName)
			Case "ph_campo"
				ERR01(e, e.Column.ColumnName)
				ERR22(e)
			Case "cond_campo"
				ERR01(e, e.Column.ColumnName)
				ERR35(e)
			Case "turbidez"
				ERR01(e, e.Column.ColumnName)
			Case "caudal"
				ERR01(e, e.Column.ColumnName)
			Case "cn_libre"
				ERR01(e, e.Column.ColumnName)
			Case "na_porcentaje"
				ERR01(e, e.Column.ColumnName)
			Case "tds_campo"
				ERR01(e, e.Column.ColumnName)
			' A new unit can change the converted value of TDS_Campo, so its limits are checked
			' again.
			Case "tds_campo_unidad"
				ERR01(e, "TDS_Campo")
			Case "cond_campo_unidad"
				ERR01(e, "COND_Campo")
				ERR35(e)
			Case "codigo_madre_muestra"
				ERR26(e)
				ERR28(e, "Código_de_muestra", e.Column.ColumnName)
			Case "tipo_muestra (n/b/d)"
				ERR26(e)
		End Select
	End Sub

	''' <summary>
	''' The matrix is read from código_matriz_de_muestra, as for Argentina, because ERR01 matches
	''' this table by the literal name "Pascua".
	''' </summary>
	Private Sub Check_Pascua(ByVal sender As Object, ByVal e As System.Data.DataColumnChangeEventArgs)
		ERR37(e)
		Select Case e.Column.ColumnName.ToLower
			Case "aire_temperatura_c"
				ERR01(e, e.Column.ColumnName)
			Case "agua_temperatura_c"
				ERR01(e, e.Column.ColumnName)
			Case "código_de_la_estación"
				ERR21(e)
				ERR01(e, "Aire_Temperatura_C")
				ERR01(e, "Agua_Temperatura_C")
				ERR01(e, "Conductividad_Campo_uS")
				ERR01(e, "Oxigeno_Disuelto_mg")
				ERR01(e, "pH_CAMPO")
				ERR01(e, "Sal_Campo")
				ERR01(e, "TDS")
				ERR01(e, "Turbiedad_Ntu")
				ERR01(e, "Flujo")
			Case "código_matriz_de_muestra"
				ERR01(e, "Aire_Temperatura_C")
				ERR01(e, "Agua_Temperatura_C")
				ERR01(e, "Conductividad_Campo_uS")
				ERR01(e, "Oxigeno_Disuelto_mg")
				ERR01(e, "pH_CAMPO")
				ERR01(e, "Sal_Campo")
				ERR01(e, "TDS")
				ERR01(e, "Turbiedad_Ntu")
				ERR01(e, "Flujo")
			Case "conductividad_campo_us"
				ERR01(e, e.Column.ColumnName)
			Case "fecha_de_muestreo"
				ERR33(e)
			Case "flujo"
				ERR01(e, e.Column.ColumnName)
			' ERR28 gets ID_de_Muestra as the related column name, and ERR30 also runs when
			' tipo_de_muestra changes.
			Case "id_de_muestra_de_origen"
				ERR28(e, "ID_de_Muestra", e.Column.ColumnName)
				ERR30(e)
			Case "oxigeno_disuelto_mg"
				ERR01(e, e.Column.ColumnName)
			Case "ph_campo"
				ERR01(e, e.Column.ColumnName)
				ERR22(e)
			Case "sal_campo"
				ERR01(e, e.Column.ColumnName)
			Case "tds"
				ERR01(e, e.Column.ColumnName)
			Case "tipo_de_muestra"
				ERR30(e)
			Case "turbiedad_ntu"
				ERR01(e, e.Column.ColumnName)
		End Select

	End Sub

	''' <summary>
	''' No result columns here go through ERR01; apart from ERR37, only the station code has a
	''' check.
	''' </summary>
	Sub Check_Lama_Multiparametro(ByVal sender As Object, ByVal e As System.Data.DataColumnChangeEventArgs)
		ERR37(e)
		Select Case e.Column.ColumnName.ToLower
			Case "código_de_la_estación"
				ERR21(e)
		End Select

	End Sub

	Sub Check_Lama_Multiparam2(ByVal sender As Object, ByVal e As System.Data.DataColumnChangeEventArgs)
		ERR37(e)

		Select Case e.Column.ColumnName.ToLower
			Case "código_de_la_estación"
				ERR21(e)
			Case "fecha_tiempo"
				ERR33(e)
		End Select
	End Sub

	''' <summary>
	''' Only the per-change ERR37 check applies to this table.
	''' </summary>
	Sub Check_Estaciónes(ByVal sender As Object, ByVal e As System.Data.DataColumnChangeEventArgs)
		ERR37(e)
	End Sub


	Sub Check_Datos_de_Estación(ByVal sender As Object, ByVal e As System.Data.DataColumnChangeEventArgs)
		ERR37(e)

		Select Case e.Column.ColumnName.ToLower
			Case "código_de_la_estación"
				ERR21(e)
			Case "fecha_tiempo"
				ERR33(e)
		End Select
	End Sub

	Sub Check_Purgado_pozos(ByVal sender As Object, ByVal e As System.Data.DataColumnChangeEventArgs)
		ERR37(e)
		Select Case e.Column.ColumnName.ToLower
			Case "código_de_la_estación"
				ERR21(e)
			Case "fecha"
				ERR33(e)
		End Select
	End Sub

	Sub Check_Lama_Meteorologia(ByVal sender As Object, ByVal e As System.Data.DataColumnChangeEventArgs)
		ERR37(e)
		Select Case e.Column.ColumnName.ToLower
			Case "código_de_la_estación"
				ERR21(e)
			Case "measurement_date"
				ERR33(e)
		End Select
	End Sub


	''' <summary>
	''' No station-code check here; only the date column gets ERR33.
	''' </summary>
	Sub Check_Lag_N_Micromet(ByVal sender As Object, ByVal e As System.Data.DataColumnChangeEventArgs)
		ERR37(e)
		Select Case e.Column.ColumnName.ToLower
			Case "fecha"
				ERR33(e)
		End Select
	End Sub

#End Region

#Region "FIELD CHECKS"

	''' <summary>
	''' Every path ends by setting or clearing ERR21 on resultCol, and any exception clears it. A
	''' result that cannot be checked (no data, no limits, no unit factor) is therefore left without
	''' ERR21.
	''' </summary>
	Friend Sub ERR01(ByVal e As System.Data.DataColumnChangeEventArgs, ByVal resultCol As String)
		Dim row As DataRow = e.Row

		Try
			' Nothing can be checked without an open package connection, a value, both lookup
			' tables and at least one action level, so any stale ERR21 is removed instead.
			If _Efd.package.Connection Is Nothing OrElse row.IsNull(resultCol) OrElse Not Me.ds_ActionLevels.Tables.Contains("dt_action_level_parameter") OrElse Not Me.ds_ActionLevels.Tables.Contains("rt_unit_conversion_factor") OrElse Me.actionLevelsList.Count = 0 Then
				Me.RemoveError(e.Row, e.Row.Table.Columns(resultCol), EarthSoft.EDP.EddErrors.ERR21)
			Else
				Dim pcode As String = String.Empty
				Dim rptdUnit As String = String.Empty
				' Maps each result column, in lower case, to its parameter code and to the unit
				' its values are taken to be in. Some tables share a parameter under different
				' column names; for example, temp_a, temperatura_ambiente and aire_temperatura_c
				' all map to TEMP_A in C.
				Select Case resultCol.ToLower
					Case "temp_a"
						pcode = "TEMP_A"
						rptdUnit = "C"
					Case "temp_w"
						pcode = "TEMP_W_Campo"
						rptdUnit = "C"
					Case "do_cam"
						pcode = "DO_CAMPO"
						rptdUnit = "mg/L"
					Case "ph_campo"
						pcode = "pH_CAMPO"
						rptdUnit = "Unidad de pH"
					Case "cond_cam"
						pcode = "COND_CAMPO"
						rptdUnit = "uS/cm"
					Case "tds_cam"
						pcode = "TDS_CAMPO"
						rptdUnit = "g/L"
					Case "turb_cam"
						pcode = "TURB_CAMPO"
						rptdUnit = "NTU"
					Case "flujo"
						pcode = "FLUJO"
						rptdUnit = "L/s"
					Case "pres_baro"
						pcode = "PRES_BARO"
						rptdUnit = "mmHg"
					Case "temperatura_ambiente"
						pcode = "TEMP_A"
						rptdUnit = "C"
					Case "temperatura_del_agua"
						pcode = "TEMP_W"
						rptdUnit = "C"
					Case "do_campo"
						pcode = "DO_Campo"
						rptdUnit = "mg/L"
					Case "cond_campo"
						pcode = "COND_Campo"
						' The unit comes from the row. Without it the value cannot be compared
						' with a limit, so the error is cleared and the check stops.
						If row.IsNull("COND_Campo_unidad") Then
							RemoveError(e.Row, e.Row.Table.Columns(resultCol), EddErrors.ERR21)
							Return
						Else
							rptdUnit = row("COND_Campo_unidad").ToString
						End If
					Case "tds_campo"
						pcode = "TDS_Campo"
						If row.IsNull("TDS_Campo_unidad") Then
							RemoveError(e.Row, e.Row.Table.Columns(resultCol), EddErrors.ERR21)
							Return
						Else
							rptdUnit = row("TDS_Campo_unidad").ToString
						End If
					Case "turbidez"
						pcode = "TURB_Campo"
						rptdUnit = "NTU"
					Case "caudal"
						pcode = "FLUJO"
						rptdUnit = "L/s"
					Case "cn_libre"
						pcode = "57-12-5F_Campo"
						rptdUnit = "mg/L"
						' Compared after ToUpper, so "y" counts as detected. Any other value, or
						' null, skips the limit check.
						If row.IsNull("CN_Detectado") OrElse row("CN_Detectado").ToString.ToUpper <> "Y" Then
							RemoveError(e.Row, e.Row.Table.Columns(resultCol), EddErrors.ERR21)
							Return
						End If
					Case "na_porcentaje"
						pcode = "7440-23-5_%"
						rptdUnit = "%"
					Case "aire_temperatura_c"
						pcode = "TEMP_A"
						rptdUnit = "C"
					Case "agua_temperatura_c"
						pcode = "TEMP_W_Campo"
						rptdUnit = "C"
					Case "conductividad_campo_us"
						pcode = "Cond_Campo"
						rptdUnit = "uS/cm"
					Case "oxigeno_disuelto_mg"
						pcode = "DO_Campo"
						rptdUnit = "mg/L"
					Case "sal_campo"
						pcode = "7440-23-5"
						rptdUnit = "%"
					Case "tds"
						pcode = "TDS_Campo"
						rptdUnit = "mg/L"
					Case "turbiedad_ntu"
						pcode = "TURB_Campo"
						rptdUnit = "NTU"
				End Select
				' A non-numeric value throws here and ends in the Catch, which clears ERR21.
				Dim reported As Double = Double.Parse(row(resultCol).ToString.Trim)
				Dim loc As String = row("código_de_la_estación").ToString.Trim
				Dim useLoc As Boolean = False
				' Only the first entry decides the mode. If it has a Location, the row's trimmed
				' station code must match some entry's Location, ignoring case; otherwise the
				' first entry's Code is used for every row.
				If Me.actionLevelsList(0).Location IsNot Nothing AndAlso Me.actionLevelsList(0).Location.Trim() <> String.Empty Then
					useLoc = True
				End If
				Dim actionLevelCode As String = String.Empty
				If useLoc Then
					If loc <> String.Empty Then
						' The first match wins; for example, station " est-1 " matches Location
						' "EST-1" after trimming and upper-casing.
						For Each cd In Me.actionLevelsList
							If cd.Location.ToUpper = loc.ToUpper Then
								actionLevelCode = cd.Code
								Exit For
							End If
						Next
					End If
				Else
					actionLevelCode = Me.actionLevelsList(0).Code
				End If
				' A station with no matching action level has no limits, so it is not flagged.
				If actionLevelCode = String.Empty Then
					Me.RemoveError(e.Row, e.Row.Table.Columns(resultCol), EarthSoft.EDP.EddErrors.ERR21)
					Return
				End If
				' Single quotes are doubled because DataTable.Select filter strings quote text
				' with them. Only rows with at least one warning limit, a non-empty unit and
				' fraction 'N' are candidates.
				Dim theSelect As String = String.Format("param_code='{0}' and action_level_code='{1}' and (warning_level is not null or warning_level_min is not null) and unit is not null and LEN(unit) > 0 and fraction='N'", pcode.Replace("'", "''"), actionLevelCode.Replace("'", "''"))
				' Only Argentina, Pascua, Pierina and Lag_Norte add a matrix clause. An empty
				' matrix matches only limit rows whose matrix is null; rows from other tables
				' match limits for any matrix.
				Select Case e.Row.Table.TableName
					Case "Argentina", "Pascua"
						If row.IsNull("código_matriz_de_muestra") OrElse row("código_matriz_de_muestra").ToString.Length = 0 Then
							theSelect += " and matrix is null"
						Else
							theSelect += String.Format(" and matrix='{0}'", row("código_matriz_de_muestra").ToString.Replace("'", "''"))
						End If
					Case Me.Pierina.TableName, Me.Lag_Norte.TableName
						If row.IsNull("Matriz_de_muestra") OrElse row("Matriz_de_muestra").ToString.Length = 0 Then
							theSelect += " and matrix is null"
						Else
							theSelect += String.Format(" and matrix='{0}'", row("Matriz_de_muestra").ToString.Replace("'", "''"))
						End If
				End Select
				' When several limit rows match, only the first returned is used.
				Dim rows() As DataRow = Me.ds_ActionLevels.Tables("dt_action_level_parameter").Select(theSelect)
				If rows.Length > 0 Then
					Dim alp As DataRow = rows(0)
					' When the units differ, the factor must be listed for exactly this
					' reported-to-target pair. For example, 2 g/L with a factor of 1000 to mg/L
					' becomes 2000 before the comparison.
					If rptdUnit <> alp("unit").ToString Then
						theSelect = String.Format("reported_unit='{0}' and target_unit='{1}'", rptdUnit.Replace("'", "''"), alp("unit").ToString.Replace("'", "''"))
						Dim ucfRows() As DataRow = Me.ds_ActionLevels.Tables("rt_unit_conversion_factor").Select(theSelect)
						If ucfRows.Length > 0 Then
							' If no factor row exists, the value is left unflagged rather than
							' compared in the wrong unit.
							Dim factor As Double = Double.Parse(ucfRows(0)("conversion_factor").ToString)
							reported *= factor
						Else
							RemoveError(e.Row, e.Row.Table.Columns(resultCol), EddErrors.ERR21)
							Return
						End If
					End If
					' The limits are inclusive. With a minimum of 6.5 and a maximum of 8.5, a
					' value of 8.5 clears the error and 9.0 falls through to be flagged. When only
					' one limit is set, only that side is tested.
					If Not alp.IsNull("warning_level") AndAlso Not alp.IsNull("warning_level_min") Then
						Dim warnmax As Double = Double.Parse(alp("warning_level").ToString)
						Dim warnmin As Double = Double.Parse(alp("warning_level_min").ToString)
						If (reported <= warnmax AndAlso reported >= warnmin) Then
							RemoveError(e.Row, e.Row.Table.Columns(resultCol), EddErrors.ERR21)
							Return
						End If
					ElseIf Not alp.IsNull("warning_level") Then
						Dim warnmax As Double = Double.Parse(alp("warning_level").ToString)
						If reported <= warnmax Then
							RemoveError(e.Row, e.Row.Table.Columns(resultCol), EddErrors.ERR21)
							Return
						End If
					ElseIf Not alp.IsNull("warning_level_min") Then
						Dim warnmin As Double = Double.Parse(alp("warning_level_min").ToString)
						If reported >= warnmin Then
							RemoveError(e.Row, e.Row.Table.Columns(resultCol), EddErrors.ERR21)
							Return
						End If
					Else
						RemoveError(e.Row, e.Row.Table.Columns(resultCol), EddErrors.ERR21)
						Return
					End If
					' The value is outside its limits. The column's current error text is parsed,
					' and ERR21 is added only when HasErrors reports false for it; otherwise ERR21
					' is removed.
					Err.Parse(e.Row.GetColumnError(e.Row.Table.Columns(resultCol)))
					If (Not Err.HasErrors(Err.ToString)) Then
						Me.AddError(e.Row, e.Row.Table.Columns(resultCol), EddErrors.ERR21)
					Else
						RemoveError(e.Row, e.Row.Table.Columns(resultCol), EddErrors.ERR21)
					End If
				Else
					RemoveError(e.Row, e.Row.Table.Columns(resultCol), EddErrors.ERR21)
				End If
			End If
		Catch ex As Exception
			' Any failure, such as a missing column or an unparsable number or factor, clears
			' ERR21 instead of leaving it set.
			RemoveError(e.Row, e.Row.Table.Columns(resultCol), EddErrors.ERR21)
		End Try
	End Sub

#End Region

End Class
