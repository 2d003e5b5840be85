' Supplies per-row helpers for mapping EDD rows. The lookups turn an EDD row into existing sample
' and test ids, the Boolean checks report whether given columns hold values, and the date builders
' assemble timestamps from split date and hour columns. FindTestID builds its key from
' FindSampleID, and both keep the last key and answer in Static locals, so consecutive rows for
' the same sample or test skip the DataView filter. Both lookups leave their RowFilter set on the
' DefaultView of dt_sample and dt_test. UpdateRowCells replays cell updates on matching grid rows
' and then clears the three UpdateCells flags.
Imports EarthSoft.EDP
Imports System.Data
Imports System.Text

Partial Public Class ZalriLiaHandler : Inherits EddCustomHandler

#Region "Row Refresh"
    ''' <summary>
    ''' Runs only when at least one of the three UpdateCells flags is set. Every grid row is reached
    ''' through the cell carried by e, and its Line value is checked against TotalAndDissolved,
    ''' AnionAndCationRows and DuplicateSample. Each matching row has its Valor_Del_Resultado cell
    ''' passed back through edp.AfterCellUpdate. Because e and edp are typed Object, these members
    ''' are bound late at run time.
    ''' </summary>
    Private Sub UpdateRowCells(ByVal sender As Object, ByVal e As Object, ByVal edp As Object)
        If (UpdateCells_ERR06 OrElse UpdateCells_ERR05 OrElse UpdateCells_ERR04) Then
            Dim index As Integer
            For index = 0 To e.cell.row.band.layout.grid.rows.count - 1
                ' The Line cell is converted to Integer implicitly, so a null or non-numeric Line
                ' value throws here.
                Dim key As Integer = e.Cell.Row.Band.Layout.Grid.Rows(index).Cells("Line").Value
                If (TotalAndDissolved.Contains(key) OrElse AnionAndCationRows.ContainsKey(key) OrElse DuplicateSample.Contains(key)) Then
                    edp.AfterCellUpdate(sender, e.Cell.Row.Band.Layout.Grid.Rows(index).Cells("Valor_Del_Resultado"))
                End If
            Next
            ' The flags are cleared only after the whole pass, so setting a flag causes one pass
            ' over the grid. All three are cleared together, even when only one was set.
            UpdateCells_ERR06 = False
            UpdateCells_ERR05 = False
            UpdateCells_ERR04 = False
        End If
    End Sub
#End Region

#Region "Public Functions"
    ''' <summary>
    ''' Reads the sample code from a column chosen by the EDD table name, which is compared in lower
    ''' case. It then looks that code up as sys_sample_code in dt_sample, taken from targetRow's
    ''' DataSet. Returns the first match's sample_id, or -1 when nothing matches.
    ''' </summary>
    Public Function FindSampleID(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As Integer
        ' Static locals persist between calls on this handler instance, so while consecutive rows
        ' carry the same code the cached SampleID is returned without filtering again.
        Static SampleCode As String = String.Empty
        Static SampleID As Integer
        Dim sCode As String = String.Empty
        Select Case eddRow.Table.TableName.ToLower
            Case "argentina"
                sCode = eddRow("Código_de_muestra").ToString
            Case "pascua"
                sCode = eddRow("ID_de_Muestra").ToString
            Case Else
                sCode = eddRow("Codigo_unico_muestra").ToString
        End Select
        If (Not SampleCode.Equals(sCode)) Then
            SampleCode = sCode
            Dim view As DataView = targetRow.Table.DataSet.Tables("dt_sample").DefaultView
            ' Single quotes are doubled to keep the expression valid: a code AB'1 becomes the
            ' literal 'AB''1'.
            view.RowFilter = "sys_sample_code = '" & SampleCode.Replace("'", "''") & "'"
            ' When several rows share the code, only the first row in the view's order is used.
            If (view.Count > 0) Then SampleID = CInt(view.Item(0).Item("sample_id")) Else SampleID = -1
        End If
        Return SampleID
    End Function

    ''' <summary>
    ''' Builds a TestAlternateKey from the sample id plus method, date, fraction and test type, then
    ''' returns the first matching test_id in dt_test, or -1. Table names are matched exactly as
    ''' written.
    ''' </summary>
    Public Function FindTestID(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As Integer
        Static TestKey As TestAlternateKey
        Static TestID As Integer
        Dim key As New TestAlternateKey
        key.sample_id = FindSampleID(eddRow, targetRow)
        Select Case eddRow.Table.TableName
            ' The field-data tables use the fixed method CAMPO, fraction T and test type INICIAL,
            ' and take the date from their own sampling column. Only the default case reads
            ' method, date and fraction from the row itself.
            Case Pierina.TableName, Lag_Norte.TableName
                key.analytic_method = "CAMPO"
                key.analysis_date = eddRow("fecha_hora_de_muestreo").ToString
                key.fraction = "T"
                key.test_type = "INICIAL"
            Case "Argentina"
                key.analytic_method = "CAMPO"
                key.analysis_date = eddRow("Fecha_de_Muestreo").ToString
                key.fraction = "T"
                key.test_type = "INICIAL"
            Case "Pascua"
                key.analytic_method = "CAMPO"
                ' A missing or unparsable date or hour leaves MinValue, so the date clause is left out.
                Dim sampleDate As Object = GetSampleDate(eddRow)
                ' When GetSampleDate returns DBNull, analysis_date keeps the key's initial value.
                If Not IsDBNull(sampleDate) Then key.analysis_date = sampleDate
                key.fraction = "T"
                key.test_type = "INICIAL"
            Case Else
                key.analytic_method = eddRow("nombre_de_método_anl_de_laboratorio").ToString
                key.analysis_date = eddRow("fecha_de_análisis").ToString
                key.fraction = eddRow("total_o_disuelto").ToString
                key.test_type = "INICIAL"
        End Select
        ' The whole key is compared, so a change in any one of sample id, method, date, fraction
        ' or type forces a new lookup. An unchanged key returns the cached TestID.
        If (Not TestKey.Equals(key)) Then
            TestKey = key

            Dim filter As New StringBuilder(255)
            ' Worked example: sample 7, method CAMPO, no date, fraction T and type INICIAL give
            ' sample_id = '7' AND analytic_method = 'CAMPO' AND fraction = 'T' AND test_type =
            ' 'INICIAL'. Quotes inside the method are doubled, as in FindSampleID.
            filter.Append("sample_id = '" & TestKey.sample_id & "' AND analytic_method = '" & TestKey.analytic_method.Replace("'", "''") & "' ")
            ' The date clause is added only when analysis_date differs from DateTime.MinValue. It
            ' is written as a #...# literal in yyyy-MM-dd HH:mm:ss form, so the match includes the
            ' time to the second.
            If (Not TestKey.analysis_date.Equals(DateTime.MinValue)) Then
                filter.Append(" AND analysis_date = #" + TestKey.analysis_date.ToString("yyyy-MM-dd HH:mm:ss") + "# ")
            End If
            ' An empty fraction or test type drops its clause, which lets any value of that column
            ' match.
            If (TestKey.fraction.Length > 0) Then
                filter.Append(" AND fraction = '" + TestKey.fraction.Replace("'", "''") + "' ")
            End If
            If (TestKey.test_type.Length > 0) Then
                filter.Append(" AND test_type = '" + TestKey.test_type.Replace("'", "''") + "' ")
            End If

            Dim view As DataView = targetRow.Table.DataSet.Tables("dt_test").DefaultView
            view.RowFilter = filter.ToString
            ' When several tests match, the first row in the view's order wins.
            If view.Count > 0 Then
                TestID = CInt(view.Item(0).Item("test_id"))
            Else
                TestID = -1
            End If
        End If
        Return TestID
    End Function

    ''' <summary>
    ''' Returns False only when all six gauge columns are null; a value in any one of them gives
    ''' True.
    ''' </summary>
    Public Function PopulateLocation(ByVal eddRow As DataRow) As Boolean
        With eddRow
            ' Populate Location yes/no
            If (.IsNull("Limnímetro")) AndAlso _
               (.IsNull("Caudal")) AndAlso _
               (.IsNull("Temperatura")) AndAlso _
               (.IsNull("Conductividad")) AndAlso _
               (.IsNull("pH_CAMPO")) AndAlso _
               (.IsNull("Batería")) Then Return False
        End With
        Return True
    End Function

    ''' <summary>
    ''' This and the other Has functions each test one named column and return True unless it holds
    ''' DBNull.
    ''' </summary>
    Public Function HasAparencia_del_Agua(ByVal eddRow As DataRow) As Boolean
        Return Not eddRow.IsNull("aparencia_del_agua")
    End Function

    Public Function HasFlujo(ByVal eddRow As DataRow) As Boolean
        Return Not eddRow.IsNull("FLUJO")
    End Function

    ''' <summary>
    ''' The check defaults to Numero_de_COC, but rows from the Lag_Norte and Pierina tables are
    ''' checked on número_de_hoja_de_calibración instead.
    ''' </summary>
    Public Function HasCOC(ByVal eddRow As DataRow) As Boolean
        Dim cocField As String = "Numero_de_COC"
        Select Case eddRow.Table.TableName
            Case Lag_Norte.TableName, Pierina.TableName
                cocField = "número_de_hoja_de_calibración"
        End Select
        Return Not eddRow.IsNull(cocField)
    End Function

    Public Function HasCondiciones_Climaticas(ByVal eddRow As DataRow) As Boolean
        Return Not eddRow.IsNull("Condiciones_Climaticas")
    End Function

    Public Function HasCondiciones_Ambientales(ByVal eddRow As DataRow) As Boolean
        Return Not eddRow.IsNull("condiciones_ambientales")
    End Function

    Public Function HasMetodo_de_flujo(ByVal eddRow As DataRow) As Boolean
        Return Not eddRow.IsNull("método_de_flujo")
    End Function

    Public Function HasTEMP_A(ByVal eddRow As DataRow) As Boolean
        Return Not eddRow.IsNull("TEMP_A")
    End Function

    Public Function HasTEMP_W(ByVal eddRow As DataRow) As Boolean
        Return Not eddRow.IsNull("TEMP_W")
    End Function

    Public Function HasDO_CAM(ByVal eddRow As DataRow) As Boolean
        Return Not eddRow.IsNull("DO_CAM")
    End Function

    Public Function HasCOND_CAM(ByVal eddRow As DataRow) As Boolean
        Return Not eddRow.IsNull("COND_CAM")
    End Function

    Public Function HasTDS_CAM(ByVal eddRow As DataRow) As Boolean
        Return Not eddRow.IsNull("TDS_CAM")
    End Function

    Public Function HasTURB_CAM(ByVal eddRow As DataRow) As Boolean
        Return Not eddRow.IsNull("TURB_CAM")
    End Function

    Public Function HasWL(ByVal eddRow As DataRow) As Boolean
        Return Not eddRow.IsNull("nivel_del_agua")
    End Function

    Public Function HasVolumenPurgado(ByVal eddRow As DataRow) As Boolean
        Return Not eddRow.IsNull("Volumen_purgado")
    End Function

    Public Function HasPRES_BARO(ByVal eddRow As DataRow) As Boolean
        Return Not eddRow.IsNull("PRES_BARO")
    End Function

    ''' <summary>
    ''' Joins the date part of Fecha_de_Muestreo with the Hora text and parses the result; the short
    ''' date is written and read back in the current culture. Any failure, such as a null date or an
    ''' hour Parse cannot read, returns DBNull instead of throwing. No return type is declared, so
    ''' callers receive Object.
    ''' </summary>
    Public Function GetSampleDate(ByVal eddRow As DataRow)
        Try
            Return DateTime.Parse(String.Format("{0} {1}", CDate(eddRow("Fecha_de_Muestreo")).ToShortDateString, eddRow("Hora").ToString))
        Catch ex As Exception
            Return DBNull.Value
        End Try
    End Function

    ''' <summary>
    ''' Works like GetSampleDate but reads fecha and hora and formats the date as yyyy-MM-dd. There
    ''' is no Try, so a null or unreadable value raises an exception to the caller.
    ''' </summary>
    Public Function GetMetDate(ByVal eddRow As DataRow) As DateTime
        Return DateTime.Parse(String.Format("{0} {1}", CDate(eddRow("fecha")).ToString("yyyy-MM-dd"), eddRow("hora")))
    End Function

    ''' <summary>
    ''' Builds a timestamp from año, dia_juliano and an hour column that holds hours and minutes as
    ''' digits, such as 1430. Only whole hours are kept; the minutes are dropped.
    ''' </summary>
    Public Function GetJulianDate(ByVal eddRow As DataRow)
        Dim hr As String
        Dim yr As Integer
        Dim jd, hora As Double
        Dim dt As DateTime

        yr = Convert.ToInt32(eddRow("año"))
        jd = Convert.ToDouble(eddRow("dia_juliano"))
        ' Lama_Multiparametro keeps its time in hora, while every other table is read from
        ' hora_minuto.
        If eddRow.Table.TableName = "Lama_Multiparametro" Then
            hr = eddRow("hora").ToString
        Else
            hr = eddRow("hora_minuto").ToString
        End If
        ' A time before 01:00 may come with fewer than three digits, such as "0" or "30".
        If hr.Length > 0 Then hr = hr.PadLeft(3, "0"c)
        ' Dropping the last two characters removes the minutes: 1430 gives 14, and 30, padded to
        ' 030, gives 0. An empty value is not padded, so Substring receives a negative length and
        ' throws.
        hr = hr.Substring(0, hr.Length - 2)
        hora = Convert.ToDouble(hr)

        ' Counting from the first day of the year and adding jd minus one days makes day 1 that
        ' same day. With jd 32 and hour 14 the result is the first of February at 14:00. A
        ' fractional jd also adds that fraction of a day.
        dt = New DateTime(yr, 1, 1, 0, 0, 0)
        dt = dt.AddDays(jd - 1)
        dt = dt.AddHours(hora)

        Return dt
    End Function

    Public Function HasTask(ByVal eddRow As DataRow) As Boolean
        Return Not eddRow.IsNull("Sesión_de_muestreo")
    End Function

    Public Function HasParshall(ByVal eddRow As DataRow) As Boolean
        Return Not eddRow.IsNull("Parshall")
    End Function

    Public Function HasAirTempC_Avg(ByVal eddRow As DataRow) As Boolean
        Return Not eddRow.IsNull("AirTempC_Avg")
    End Function

    Public Function HasRH_Avg(ByVal eddRow As DataRow) As Boolean
        Return Not eddRow.IsNull("RH_Avg")
    End Function

    Public Function HasVP_kPa_Avg(ByVal eddRow As DataRow) As Boolean
        Return Not eddRow.IsNull("VP_kPa_Avg")
    End Function

    Public Function HasSlr_kWm2_Avg(ByVal eddRow As DataRow) As Boolean
        Return Not eddRow.IsNull("Slr_kWm2_Avg")
    End Function

    Public Function HasETo_mm_hr(ByVal eddRow As DataRow) As Boolean
        Return Not eddRow.IsNull("ETo_mm_hr")
    End Function

    Public Function HasVEL_2_ms_WVc_1(ByVal eddRow As DataRow) As Boolean
        Return Not eddRow.IsNull("VEL_2_ms_WVc(1)")
    End Function

    Public Function HasVEL_2_ms_WVc_2(ByVal eddRow As DataRow) As Boolean
        Return Not eddRow.IsNull("VEL_2_ms_WVc(2)")
    End Function

    Public Function HasVEL_2_ms_WVc_3(ByVal eddRow As DataRow) As Boolean
        Return Not eddRow.IsNull("VEL_2_ms_WVc(3)")
    End Function

    Public Function HasRain_mm_Tot(ByVal eddRow As DataRow) As Boolean
        Return Not eddRow.IsNull("Rain_mm_Tot")
    End Function

    Public Function HasRn_Today(ByVal eddRow As DataRow) As Boolean
        Return Not eddRow.IsNull("Rn_Today")
    End Function

    Public Function HasVEL_10_ms_WVc_1(ByVal eddRow As DataRow) As Boolean
        Return Not eddRow.IsNull("VEL_10_ms_WVc(1)")
    End Function

    Public Function HasVEL_10_ms_WVc_2(ByVal eddRow As DataRow) As Boolean
        Return Not eddRow.IsNull("VEL_10_ms_WVc(2)")
    End Function

    Public Function HasVEL_10_ms_WVc_3(ByVal eddRow As DataRow) As Boolean
        Return Not eddRow.IsNull("VEL_10_ms_WVc(3)")
    End Function

    Public Function HasVEL_10_ms_Max(ByVal eddRow As DataRow) As Boolean
        Return Not eddRow.IsNull("VEL_10_ms_Max")
    End Function

    Public Function HasH_Nieve_m(ByVal eddRow As DataRow) As Boolean
        Return Not eddRow.IsNull("H_Nieve_m")
    End Function

    Public Function HasPB_mbar_Avg(ByVal eddRow As DataRow) As Boolean
        Return Not eddRow.IsNull("PB_mbar_Avg")
    End Function

    Public Function HasBatt_Volt_Avg(ByVal eddRow As DataRow) As Boolean
        Return Not eddRow.IsNull("Batt_Volt_Avg")
    End Function

    Public Function HasLimnimetro(ByVal eddRow As DataRow) As Boolean
        Return Not eddRow.IsNull("Limnímetro")
    End Function

    Public Function HasConductividad(ByVal eddRow As DataRow) As Boolean
        Return Not eddRow.IsNull("Conductividad")
    End Function

    Public Function HaspH_CAMPO(ByVal eddRow As DataRow) As Boolean
        Return Not eddRow.IsNull("pH_CAMPO")
    End Function

    Public Function HasTemperatura(ByVal eddRow As DataRow) As Boolean
        Return Not eddRow.IsNull("Temperatura")
    End Function

    Public Function HasBateria(ByVal eddRow As DataRow) As Boolean
        Return Not eddRow.IsNull("Batería")
    End Function


    Public Function HasMuestreadoPor(ByVal eddRow As DataRow) As Boolean
        Return Not eddRow.IsNull("muestreado_por")
    End Function

    ''' <summary>
    ''' Returns False only when all nine Pierina field measurements are null, so a single measured
    ''' value is enough for True.
    ''' </summary>
    Public Function Populate_dt_test_Pierina(ByVal eddRow As DataRow) As Boolean
        With eddRow
            If .IsNull("PRES_BARO") AndAlso _
               .IsNull("TEMP_A") AndAlso _
               .IsNull("TEMP_W") AndAlso _
               .IsNull("DO_CAM") AndAlso _
               .IsNull("pH_CAMPO") AndAlso _
               .IsNull("COND_CAM") AndAlso _
               .IsNull("TDS_CAM") AndAlso _
               .IsNull("TURB_CAM") AndAlso _
               .IsNull("FLUJO") Then Return False
        End With
        Return True
    End Function

    ''' <summary>
    ''' A non-detect, marked N in indicador_de_detección in either letter case, returns
    ''' límite_de_detección as the value. Every other indicator, including an empty one, returns
    ''' valor_del_resultado.
    ''' </summary>
    Public Function GetResultValue(ByVal eddRow As DataRow, ByVal targetRow As DataRow)
        If eddRow.Item("indicador_de_detección").ToString.ToUpper = "N" Then
            Return eddRow.Item("límite_de_detección")
        Else
            Return eddRow.Item("valor_del_resultado")
        End If
    End Function

    ''' <summary>
    ''' Returns the EDD result unit only when targetRow already has method_detection_limit set, so
    ''' that column must be filled before this runs; otherwise it returns DBNull.
    ''' </summary>
    Public Function GetDetectionLimitUnit(ByVal eddRow As DataRow, ByVal targetRow As DataRow)
        If Not targetRow.IsNull("method_detection_limit") Then
            Return eddRow.Item("unidad_de_resultado")
        End If
        Return DBNull.Value
    End Function

    Public Function HasTemperatura_ambiente(ByVal eddRow As DataRow) As Boolean
        Return Not eddRow.IsNull("Temperatura_ambiente")
    End Function

    Public Function HasTemperatura_del_Agua(ByVal eddRow As DataRow) As Boolean
        Return Not eddRow.IsNull("Temperatura_del_Agua")
    End Function

    Public Function HasDO_Campo(ByVal eddRow As DataRow) As Boolean
        Return Not eddRow.IsNull("DO_Campo")
    End Function

    Public Function HasCOND_Campo(ByVal eddRow As DataRow) As Boolean
        Return Not eddRow.IsNull("COND_Campo")
    End Function

    Public Function HasTDS_Campo(ByVal eddRow As DataRow) As Boolean
        Return Not eddRow.IsNull("TDS_Campo")
    End Function

    Public Function HasTurbidez(ByVal eddRow As DataRow) As Boolean
        Return Not eddRow.IsNull("Turbidez")
    End Function

    Public Function HasCaudal(ByVal eddRow As DataRow) As Boolean
        Return Not eddRow.IsNull("Caudal")
    End Function

    Public Function HasCN_Libre(ByVal eddRow As DataRow) As Boolean
        Return Not eddRow.IsNull("CN_Libre")
    End Function

    Public Function HasNa_porcentaje(ByVal eddRow As DataRow) As Boolean
        Return Not eddRow.IsNull("Na_porcentaje")
    End Function

    Public Function PopulateWaterLevel_Argentina(ByVal eddRow As DataRow) As Boolean
        Return Not eddRow.IsNull("Nivel_de_Agua")
    End Function

    Public Function HasOperario(ByVal eddRow As DataRow) As Boolean
        Return Not eddRow.IsNull("Operario")
    End Function

    ''' <summary>
    ''' Applies the same all-null test as the Pierina version, here over the ten Argentina columns.
    ''' </summary>
    Public Function Populate_dt_test_Argentina(ByVal eddRow As DataRow) As Boolean
        With eddRow
            If .IsNull("Temperatura_ambiente") AndAlso _
               .IsNull("Temperatura_del_Agua") AndAlso _
               .IsNull("DO_Campo") AndAlso _
               .IsNull("pH_CAMPO") AndAlso _
               .IsNull("COND_Campo") AndAlso _
               .IsNull("TDS_Campo") AndAlso _
               .IsNull("Turbidez") AndAlso _
               .IsNull("Caudal") AndAlso _
               .IsNull("CN_Libre") AndAlso _
               .IsNull("Na_porcentaje") Then Return False
        End With
        Return True
    End Function

    Public Function HasAgua_Temperatura_C(ByVal eddRow As DataRow) As Boolean
        Return Not eddRow.IsNull("Agua_Temperatura_C")
    End Function

    Public Function HasAire_Temperatura_C(ByVal eddRow As DataRow) As Boolean
        Return Not eddRow.IsNull("Aire_Temperatura_C")
    End Function

    Public Function HasConductividad_Campo_uS(ByVal eddRow As DataRow) As Boolean
        Return Not eddRow.IsNull("Conductividad_Campo_uS")
    End Function

    Public Function HasOxigeno_Disuelto_mg(ByVal eddRow As DataRow) As Boolean
        Return Not eddRow.IsNull("Oxigeno_Disuelto_mg")
    End Function

    Public Function HasSal_campo(ByVal eddRow As DataRow) As Boolean
        Return Not eddRow.IsNull("Sal_Campo")
    End Function

    Public Function HasTDS(ByVal eddRow As DataRow) As Boolean
        Return Not eddRow.IsNull("TDS")
    End Function

    Public Function HasTurbiedad_Ntu(ByVal eddRow As DataRow) As Boolean
        Return Not eddRow.IsNull("Turbiedad_Ntu")
    End Function

    Public Function HasPozo_Purgado_litros(ByVal eddRow As DataRow) As Boolean
        Return Not eddRow.IsNull("Pozo_Purgado_litros")
    End Function

    ''' <summary>
    ''' True when either Columna_Agua_m or Profundidad_del_Agua_m is present; False only when both
    ''' are null.
    ''' </summary>
    Public Function PopulateWaterLevel_Pascua(ByVal eddRow As DataRow) As Boolean
        Return Not (eddRow.IsNull("Columna_Agua_m") AndAlso eddRow.IsNull("Profundidad_del_Agua_m"))
    End Function

    ''' <summary>
    ''' Applies the all-null test over the nine Pascua columns, including the pH_CAMPO column the
    ''' other field tables also check.
    ''' </summary>
    Public Function Populate_dt_test_Pascua(ByVal eddRow As DataRow) As Boolean
        With eddRow
            If .IsNull("Agua_Temperatura_C") AndAlso _
               .IsNull("Aire_Temperatura_C") AndAlso _
               .IsNull("Conductividad_Campo_uS") AndAlso _
               .IsNull("Oxigeno_Disuelto_mg") AndAlso _
               .IsNull("pH_CAMPO") AndAlso _
               .IsNull("Sal_Campo") AndAlso _
               .IsNull("TDS") AndAlso _
               .IsNull("Turbiedad_Ntu") AndAlso _
               .IsNull("Flujo") Then Return False
        End With
        Return True
    End Function

    ''' <summary>
    ''' The CR10X checks test short column names such as WS and AT_2m directly, and DataRow.IsNull
    ''' throws when the row's table has no column of that name.
    ''' </summary>
    Public Function HasCR10X_WS(ByVal eddRow As DataRow) As Boolean
        Return Not eddRow.IsNull("WS")
    End Function

    Public Function HasCR10X_WD(ByVal eddRow As DataRow) As Boolean
        Return Not eddRow.IsNull("WD")
    End Function

    Public Function HasCR10X_AT_2m(ByVal eddRow As DataRow) As Boolean
        Return Not eddRow.IsNull("AT_2m")
    End Function

    Public Function HasCR10X_AT_10m(ByVal eddRow As DataRow) As Boolean
        Return Not eddRow.IsNull("AT_10m")
    End Function

    Public Function HasCR10X_RH(ByVal eddRow As DataRow) As Boolean
        Return Not eddRow.IsNull("RH")
    End Function

    Public Function HasCR10X_RN(ByVal eddRow As DataRow) As Boolean
        Return Not eddRow.IsNull("RN")
    End Function

    Public Function HasCR10X_SR(ByVal eddRow As DataRow) As Boolean
        Return Not eddRow.IsNull("SR")
    End Function

    Public Function HasCR10X_BP(ByVal eddRow As DataRow) As Boolean
        Return Not eddRow.IsNull("BP")
    End Function

    Public Function HasCR10X_EVlev(ByVal eddRow As DataRow) As Boolean
        Return Not eddRow.IsNull("EVlev")
    End Function

    Public Function HasCR10X_BATT(ByVal eddRow As DataRow) As Boolean
        Return Not eddRow.IsNull("BATT")
    End Function

    Public Function HasCR10X_WS_Max(ByVal eddRow As DataRow) As Boolean
        Return Not eddRow.IsNull("WS_Max")
    End Function

    Public Function HasCR10X_AT_Max(ByVal eddRow As DataRow) As Boolean
        Return Not eddRow.IsNull("AT_Max")
    End Function

    Public Function HasCR10X_WS_Min(ByVal eddRow As DataRow) As Boolean
        Return Not eddRow.IsNull("WS_Min")
    End Function

    Public Function HasCR10X_AT_Min(ByVal eddRow As DataRow) As Boolean
        Return Not eddRow.IsNull("AT_Min")
    End Function

    ''' <summary>
    ''' Pairs a code with an optional location. The code is fixed at construction while Location can
    ''' be changed later, and the one-argument constructor leaves Location as Nothing.
    ''' </summary>
    Private Class ActionLevel
        Public Sub New(ByVal code As String)
            m_code = code
        End Sub

        Public Sub New(ByVal code As String, ByVal location As String)
            m_code = code
            m_location = location
        End Sub

        Private m_code As String
        Public ReadOnly Property Code() As String
            Get
                Return m_code
            End Get
        End Property

        Private m_location As String
        Public Property Location() As String
            Get
                Return m_location
            End Get
            Set(ByVal value As String)
                m_location = value
            End Set
        End Property
    End Class

#End Region

End Class
