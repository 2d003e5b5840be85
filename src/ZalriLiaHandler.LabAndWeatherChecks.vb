' Validates laboratory-result and weather rows whenever a column changes, setting or clearing one
' EddErrors code on a cell through AddError and RemoveError. The lab checks need a package
' connection. They compare a detected result with action-level limits after unit conversion, flag
' detections on blank samples, compare duplicate pairs by relative percent difference, compare
' total and dissolved fractions, and test holding times. The weather checks test single columns
' against fixed bounds. Nearly every path ends by adding or removing its code, so re-running a
' check after an edit clears a stale flag. ERR04 and ERR05 also reset and refill class-level lists
' of paired Line values and set update flags.
Imports EarthSoft.EDP

Partial Public Class ZalriLiaHandler
    Inherits EddCustomHandler

    ''' <summary>
    ''' Flags valor_del_resultado with WarningLevelExceeded when a detected result falls outside the
    ''' warning limits for its parameter, fraction and matrix, under the action level that applies
    ''' to the row's station. Every branch that cannot finish the comparison clears the warning
    ''' instead.
    ''' </summary>
    Friend Sub ERR02(ByVal e As System.Data.DataColumnChangeEventArgs)
        Dim row As DataRow = e.Row
        Try
            ' All three result fields must be present, a connection must exist, and both lookup
            ' tables must be loaded into ds_ActionLevels before any comparison is attempted.
            If Not row.IsNull("cas_rn") AndAlso Not row.IsNull("valor_del_resultado") AndAlso Not row.IsNull("unidad_de_resultado") _
               AndAlso Not _Efd.package.Connection Is Nothing AndAlso ds_ActionLevels.Tables.Contains("dt_action_level_parameter") AndAlso ds_ActionLevels.Tables.Contains("rt_unit_conversion_factor") Then
                ' With no configured action levels there is nothing to compare against, so the
                ' warning is cleared.
                If actionLevelsList.Count <> 0 Then
                    ' Only rows with a fraction and a detection flag of "Y" (in any case) are
                    ' tested; non-detects and rows without a fraction clear the warning.
                    If Not row.IsNull("total_o_disuelto") AndAlso Not row.IsNull("indicador_de_detección") AndAlso row("indicador_de_detección").ToString.ToUpper = "Y" Then
                        Dim param_code As String = row("cas_rn").ToString.Trim
                        ' Double.Parse throws on text such as a qualifier prefix; the Catch below
                        ' then clears the warning.
                        Dim value As Double = Double.Parse(row("valor_del_resultado").ToString.Trim)
                        Dim unit As String = row("unidad_de_resultado").ToString.Trim

                        Dim SampledLocation As String = row("código_de_la_estación").ToString.Trim
                        Dim UseSampledLocation As Boolean = False
                        ' UseSampledLocation becomes True when the first action level has a
                        ' non-blank Location. In that case the level is chosen per station;
                        ' otherwise the first entry's Code applies to every row.
                        If actionLevelsList.Item(0).Location IsNot Nothing AndAlso Not actionLevelsList.Item(0).Location.Trim = String.Empty Then
                            UseSampledLocation = True
                        End If
                        Dim ControlLevelCode As String = String.Empty

                        If UseSampledLocation = True Then
                            If Not SampledLocation = String.Empty Then
                                ' The first case-insensitive match wins. If the station code is
                                ' blank the loop is skipped, and an unmatched station leaves
                                ' ControlLevelCode empty.
                                For Each item As ActionLevel In actionLevelsList
                                    If item.Location.ToUpper = SampledLocation.ToUpper Then
                                        ControlLevelCode = item.Code
                                        Exit For
                                    End If
                                Next
                            End If
                        Else
                            ControlLevelCode = actionLevelsList.Item(0).Code
                        End If

                        ' An empty code means no action level applies to this row, so there is no
                        ' limit to test.
                        If ControlLevelCode = String.Empty Then
                            RemoveError(e.Row, e.Row.Table.Columns("valor_del_resultado"), EarthSoft.EDP.EddErrors.WarningLevelExceeded)
                            Exit Sub
                        End If
                        ' The Select filter needs at least one of the two limits and a non-empty
                        ' unit. Single quotes in every inserted value are doubled so that an
                        ' apostrophe keeps the expression valid.
                        Dim filtro As String = String.Format("param_code='{0}' and action_level_code='{1}' and (warning_level is not null or warning_level_min is not null) and unit is not null and LEN(unit) > 0 ", param_code.Replace("'", "''"), ControlLevelCode.Replace("'", "''"))
                        filtro += String.Format(" and fraction='{0}'", row("total_o_disuelto").ToString.Replace("'", "''"))
                        ' A null or empty sample matrix matches only parameter rows whose matrix
                        ' is null, never rows written for a specific matrix.
                        If row.IsNull("matriz_de_muestra") OrElse row("matriz_de_muestra").ToString.Length = 0 Then
                            filtro += " and matrix is null"
                        Else
                            filtro += String.Format(" and matrix='{0}'", row("matriz_de_muestra").ToString.Replace("'", "''"))
                        End If

                        ' When several parameter rows match, only the first one returned is used.
                        Dim levelRows() As DataRow = ds_ActionLevels.Tables("dt_action_level_parameter").Select(filtro)
                        If levelRows.Length > 0 Then
                            Dim action_level_parameter As DataRow = levelRows(0)
                            Dim target_unit As String = action_level_parameter("unit").ToString
                            ' Units are compared exactly and case-sensitively. When they differ,
                            ' the result is scaled into the limit's unit before the limits are
                            ' read.
                            If Not unit = target_unit Then
                                Dim conversionFilter As String = String.Format("reported_unit='{0}' and target_unit='{1}'", unit.Replace("'", "''"), action_level_parameter("unit").ToString.Replace("'", "''"))
                                Dim factorRows() As DataRow = ds_ActionLevels.Tables("rt_unit_conversion_factor").Select(conversionFilter)
                                If factorRows.Length > 0 Then
                                    'found a conversion factor
                                    Dim conversionFactor As Double = Double.Parse(factorRows(0)("conversion_factor").ToString)
                                    ' Conversion is a single multiplication with no offset: a
                                    ' value of 0.05 with a factor of 1000 becomes 50.
                                    value = value * conversionFactor
                                Else
                                    ' Without a factor the value cannot be compared in the limit's
                                    ' unit, so the warning is cleared.
                                    RemoveError(e.Row, e.Row.Table.Columns("valor_del_resultado"), EarthSoft.EDP.EddErrors.WarningLevelExceeded)
                                    Exit Sub
                                End If
                            End If
                            ' With both limits set the range is inclusive. For warning_level 10
                            ' and warning_level_min 2, a value of 5 clears and returns, while 12
                            ' or 1 falls through to the flagging step below.
                            If (Not action_level_parameter.IsNull("warning_level") AndAlso Not action_level_parameter.IsNull("warning_level_min")) Then
                                'Range
                                Dim warning_level As Double = Double.Parse(action_level_parameter("warning_level").ToString)
                                Dim warning_level_min As Double = Double.Parse(action_level_parameter("warning_level_min").ToString)
                                If value <= warning_level AndAlso value >= warning_level_min Then
                                    RemoveError(e.Row, e.Row.Table.Columns("valor_del_resultado"), EarthSoft.EDP.EddErrors.WarningLevelExceeded)
                                    Exit Sub
                                End If
                            ElseIf Not action_level_parameter.IsNull("warning_level") Then
                                'Max only
                                Dim warning_level As Double = Double.Parse(action_level_parameter("warning_level").ToString)
                                ' Max only: a value equal to the limit counts as within bounds.
                                If value <= warning_level Then
                                    RemoveError(e.Row, e.Row.Table.Columns("valor_del_resultado"), EarthSoft.EDP.EddErrors.WarningLevelExceeded)
                                    Exit Sub
                                End If
                            ElseIf Not action_level_parameter.IsNull("warning_level_min") Then
                                'Min only
                                Dim warning_level_min As Double = Double.Parse(action_level_parameter("warning_level_min").ToString)
                                ' Min only: a value equal to the minimum counts as within bounds.
                                If value >= warning_level_min Then
                                    RemoveError(e.Row, e.Row.Table.Columns("valor_del_resultado"), EarthSoft.EDP.EddErrors.WarningLevelExceeded)
                                    Exit Sub
                                End If
                            Else
                                ' Neither limit set leaves nothing to test.
                                RemoveError(e.Row, e.Row.Table.Columns("valor_del_resultado"), EarthSoft.EDP.EddErrors.WarningLevelExceeded)
                                Exit Sub
                            End If

                            'Check if the value currently has an error
                            Err.Parse(e.Row.GetColumnError(e.Row.Table.Columns("valor_del_resultado")))
                            ' Reaching here means the value is outside its limits. The cell's
                            ' existing error text is parsed first, and the warning is added only
                            ' when HasErrors reports none; otherwise it is removed. As a result
                            ' this warning is not added to a cell that already carries an error.
                            If Not Err.HasErrors(Err.ToString) Then
                                AddError(e.Row, e.Row.Table.Columns("valor_del_resultado"), EarthSoft.EDP.EddErrors.WarningLevelExceeded)
                            Else
                                RemoveError(e.Row, e.Row.Table.Columns("valor_del_resultado"), EarthSoft.EDP.EddErrors.WarningLevelExceeded)
                            End If
                        Else
                            ' No parameter row exists for this combination of code, level,
                            ' fraction and matrix.
                            RemoveError(e.Row, e.Row.Table.Columns("valor_del_resultado"), EarthSoft.EDP.EddErrors.WarningLevelExceeded)
                        End If
                    Else
                        RemoveError(e.Row, e.Row.Table.Columns("valor_del_resultado"), EarthSoft.EDP.EddErrors.WarningLevelExceeded)
                    End If
                Else
                    RemoveError(e.Row, e.Row.Table.Columns("valor_del_resultado"), EarthSoft.EDP.EddErrors.WarningLevelExceeded)
                End If
            Else
                RemoveError(e.Row, e.Row.Table.Columns("valor_del_resultado"), EarthSoft.EDP.EddErrors.WarningLevelExceeded)
            End If
        Catch ex As Exception
            ' Any exception, such as a non-numeric limit or factor or a missing column, clears the
            ' warning rather than escaping the column-change handling.
            RemoveError(e.Row, e.Row.Table.Columns("valor_del_resultado"), EarthSoft.EDP.EddErrors.WarningLevelExceeded)
        End Try
    End Sub

    ''' <summary>
    ''' Flags Indicador_De_Detección with BlankResults when the sample type reads "BL" (any case)
    ''' and the detection flag is anything other than "N". It requires a connection, and every other
    ''' row has the code removed. Unlike its neighbours, it has no Try block.
    ''' </summary>
    Private Sub ERR03(ByVal e As System.Data.DataColumnChangeEventArgs)
        Dim row As DataRow = e.Row
        If Not _Efd.package.Connection Is Nothing AndAlso row("Tipo_muestra (N/B/D)").ToString.ToUpper = "BL" AndAlso row("Indicador_De_Detección").ToString.ToUpper <> "N" Then
            Err.Parse(e.Row.GetColumnError(e.Row.Table.Columns("Indicador_De_Detección")))
            ' The code is added only when the cell's current error text has no errors according to
            ' HasErrors; otherwise it is removed.
            If Not Err.HasErrors(Err.ToString) Then
                AddError(e.Row, e.Row.Table.Columns("Indicador_De_Detección"), EarthSoft.EDP.EddErrors.BlankResults)
            Else
                RemoveError(e.Row, e.Row.Table.Columns("Indicador_De_Detección"), EarthSoft.EDP.EddErrors.BlankResults)
            End If
        Else
            RemoveError(e.Row, e.Row.Table.Columns("Indicador_De_Detección"), EarthSoft.EDP.EddErrors.BlankResults)
        End If
    End Sub

    ''' <summary>
    ''' Compares a duplicate result with its parent sample's result for the same CAS number, lab
    ''' method and fraction, and flags Valor_Del_Resultado on both rows when the relative percent
    ''' difference exceeds 15. It works from either side: a DL/DC row looks up its parent, and any
    ''' other row looks up a DL/DC child. A DL/DC row whose own lookup could not start is also
    ''' treated as a possible parent.
    ''' </summary>
    Private Sub ERR04(ByVal e As System.Data.DataColumnChangeEventArgs)
        'THIS METHOD WILL GENERATE AN ERROR IF THE RESULT VALUE FOR THE ROWS WITH TYPE DL/DC DIFFERS BY MORE THAN 15% FROM THE SAME RESULT OF ITS PARENT SAMPLE
        If e.Row.RowState = DataRowState.Detached OrElse e.Row.RowState = DataRowState.Deleted Then
            ' Reading fields of a deleted row throws, and a detached row is not in the table being
            ' searched, so both are skipped without touching any error.
            Exit Sub
        End If
        ' DuplicateSample is class-level and holds only the Line values of the pair found by the
        ' latest call, so it is reset before every check.
        DuplicateSample.Clear()

        ' Without a connection the check is off, and any earlier flag on this row is cleared.
        If _Efd.package.Connection Is Nothing Then
            RemoveError(e.Row, e.Row.Table.Columns("Valor_Del_Resultado"), EarthSoft.EDP.EddErrors.DuplicateSample)
            Exit Sub
        End If
        Try
            Dim row As DataRow = e.Row
            'SOLO REVISA LOS DUPLICADOS
            If row("Tipo_muestra (N/B/D)").ToString.ToUpper = "DL" OrElse row("Tipo_muestra (N/B/D)").ToString.ToUpper = "DC" Then
                Dim dupprimvalue As Double
                Dim dupsecondvalue As Double
                ' If any key field is null, or the result below is not numeric, control skips Exit
                ' Sub and falls through to the parent-side search.
                If (Not row.IsNull("Cas_rn") AndAlso Not row.IsNull("Nombre_De_Método_Anl_De_Laboratorio") AndAlso Not row.IsNull("Total_O_Disuelto") AndAlso Not row.IsNull("Codigo_madre_muestra")) Then
                    If Double.TryParse(row("Valor_Del_Resultado").ToString, dupprimvalue) Then
                        Dim dupcodeprim As String = row("Codigo_madre_muestra").ToString.ToUpper
                        ' The parent is the row whose Codigo_unico_muestra equals this row's
                        ' upper-cased Codigo_madre_muestra and which shares CAS number, method and
                        ' fraction; only the first match is compared.
                        Dim pairRows() As DataRow = e.Row.Table.Select(String.Format("Codigo_unico_muestra='{0}' and Cas_Rn='{1}' and Nombre_De_Método_Anl_De_Laboratorio='{2}' and Total_O_Disuelto='{3}'", _
                                                                                          dupcodeprim.Replace("'", "''"), row("Cas_Rn").ToString.Replace("'", "''"), row("Nombre_De_Método_Anl_De_Laboratorio").ToString.Replace("'", "''"), row("Total_O_Disuelto").ToString.Replace("'", "''")))
                        '^^ "Lookup" for the other sample in the DUPLICATE PAIR...
                        If pairRows.Length > 0 Then
                            If Double.TryParse(pairRows(0)("Valor_Del_Resultado").ToString, dupsecondvalue) Then
                                ' Units must match ignoring case. Results in different units are
                                ' not compared, and both rows are cleared.
                                If row("Unidad_De_Resultado").ToString.ToUpper = pairRows(0)("Unidad_De_Resultado").ToString.ToUpper Then
                                    ' The update flag and the two Line values are recorded only
                                    ' when a numeric pair in the same unit is found.
                                    UpdateCells_ERR04 = True
                                    DuplicateSample.Add(pairRows(0)("Line"))
                                    DuplicateSample.Add(row("Line"))
                                    ' Relative percent difference: values 10 and 14 give 4 / 24 *
                                    ' 100 = 16.7, which flags, while 10 and 12 give 9.1, which
                                    ' clears. When both values are 0, the Double division yields
                                    ' NaN, the comparison below is false, and the flags are
                                    ' cleared.
                                    Dim RPD As Double = Math.Abs(dupsecondvalue - dupprimvalue) / (dupsecondvalue + dupprimvalue) * 100
                                    If RPD > 15 Then
                                        ' Only the current row's existing error text is consulted,
                                        ' yet the outcome, add or remove, is applied to both rows
                                        ' of the pair.
                                        Err.Parse(e.Row.GetColumnError(e.Row.Table.Columns("Valor_Del_Resultado")))
                                        If Not Err.HasErrors(Err.ToString) Then
                                            AddError(e.Row, e.Row.Table.Columns("Valor_Del_Resultado"), EarthSoft.EDP.EddErrors.DuplicateSample)
                                            AddError(pairRows(0), pairRows(0).Table.Columns("Valor_Del_Resultado"), EarthSoft.EDP.EddErrors.DuplicateSample)
                                        Else
                                            RemoveError(e.Row, e.Row.Table.Columns("Valor_Del_Resultado"), EarthSoft.EDP.EddErrors.DuplicateSample)
                                            RemoveError(pairRows(0), pairRows(0).Table.Columns("Valor_Del_Resultado"), EarthSoft.EDP.EddErrors.DuplicateSample)
                                        End If
                                    Else
                                        RemoveError(e.Row, e.Row.Table.Columns("Valor_Del_Resultado"), EarthSoft.EDP.EddErrors.DuplicateSample)
                                        RemoveError(pairRows(0), pairRows(0).Table.Columns("Valor_Del_Resultado"), EarthSoft.EDP.EddErrors.DuplicateSample)
                                    End If
                                Else
                                    'disable
                                    RemoveError(e.Row, e.Row.Table.Columns("Valor_Del_Resultado"), EarthSoft.EDP.EddErrors.DuplicateSample)
                                    RemoveError(pairRows(0), pairRows(0).Table.Columns("Valor_Del_Resultado"), EarthSoft.EDP.EddErrors.DuplicateSample)
                                End If
                            Else
                                'disable
                                RemoveError(e.Row, e.Row.Table.Columns("Valor_Del_Resultado"), EarthSoft.EDP.EddErrors.DuplicateSample)
                                RemoveError(pairRows(0), pairRows(0).Table.Columns("Valor_Del_Resultado"), EarthSoft.EDP.EddErrors.DuplicateSample)
                            End If
                        Else
                            'disable
                            RemoveError(e.Row, e.Row.Table.Columns("Valor_Del_Resultado"), EarthSoft.EDP.EddErrors.DuplicateSample)
                        End If
                        ' Once the duplicate-side search has run with a numeric value, the
                        ' parent-side search is skipped.
                        Exit Sub
                    End If
                End If
            End If

            ' Parent side: this row's Codigo_unico_muestra is matched against the
            ' Codigo_madre_muestra of rows typed DL or DC that share CAS number, method and
            ' fraction. Here the code is not upper-cased before matching.
            If Not row.IsNull("Codigo_unico_muestra") AndAlso Not row.IsNull("Cas_Rn") AndAlso Not row.IsNull("Nombre_De_Método_Anl_De_Laboratorio") AndAlso Not row.IsNull("Total_O_Disuelto") Then
                Dim dupprimvalue, dupsecondvalue As Double
                If Double.TryParse(row("Valor_Del_Resultado").ToString, dupprimvalue) Then
                    Dim dupcodesecond As String = row("Codigo_unico_muestra").ToString
                    Dim pairRows() As DataRow = e.Row.Table.Select(String.Format("Codigo_madre_muestra='{0}' and ([Tipo_muestra (N/B/D)]='DL' or [Tipo_muestra (N/B/D)]='DC') and Cas_Rn='{1}' and Nombre_De_Método_Anl_De_Laboratorio='{2}' and Total_O_Disuelto='{3}'", dupcodesecond.Replace("'", "''"), row("Cas_Rn").ToString.Replace("'", "''"), row("Nombre_De_Método_Anl_De_Laboratorio").ToString.Replace("'", "''"), row("Total_O_Disuelto").ToString.Replace("'", "''")))
                    '^^ "Lookup" for the other sample in the DUPLICATE PAIR...
                    If pairRows.Length > 0 Then
                        If Double.TryParse(pairRows(0)("Valor_Del_Resultado").ToString, dupsecondvalue) Then
                            If row("Unidad_De_Resultado").ToString.ToUpper = pairRows(0)("Unidad_De_Resultado").ToString.ToUpper Then
                                UpdateCells_ERR04 = True
                                DuplicateSample.Add(pairRows(0)("Line"))
                                DuplicateSample.Add(row("Line"))
                                ' The same formula with the operands swapped; the absolute value
                                ' in the numerator makes the order irrelevant.
                                Dim RPD As Double = Math.Abs(dupprimvalue - dupsecondvalue) / (dupprimvalue + dupsecondvalue) * 100
                                If RPD > 15 Then
                                    Err.Parse(e.Row.GetColumnError(e.Row.Table.Columns("Valor_Del_Resultado")))
                                    If Not Err.HasErrors(Err.ToString) Then
                                        AddError(e.Row, e.Row.Table.Columns("Valor_Del_Resultado"), EarthSoft.EDP.EddErrors.DuplicateSample)
                                        AddError(pairRows(0), pairRows(0).Table.Columns("Valor_Del_Resultado"), EarthSoft.EDP.EddErrors.DuplicateSample)
                                    Else
                                        RemoveError(e.Row, e.Row.Table.Columns("Valor_Del_Resultado"), EarthSoft.EDP.EddErrors.DuplicateSample)
                                        RemoveError(pairRows(0), pairRows(0).Table.Columns("Valor_Del_Resultado"), EarthSoft.EDP.EddErrors.DuplicateSample)
                                    End If
                                Else
                                    RemoveError(e.Row, e.Row.Table.Columns("Valor_Del_Resultado"), EarthSoft.EDP.EddErrors.DuplicateSample)
                                    RemoveError(pairRows(0), pairRows(0).Table.Columns("Valor_Del_Resultado"), EarthSoft.EDP.EddErrors.DuplicateSample)
                                End If
                            Else
                                RemoveError(e.Row, e.Row.Table.Columns("Valor_Del_Resultado"), EarthSoft.EDP.EddErrors.DuplicateSample)
                                RemoveError(pairRows(0), pairRows(0).Table.Columns("Valor_Del_Resultado"), EarthSoft.EDP.EddErrors.DuplicateSample)
                            End If
                        Else
                            'No Num. Value
                            RemoveError(e.Row, e.Row.Table.Columns("Valor_Del_Resultado"), EarthSoft.EDP.EddErrors.DuplicateSample)
                            RemoveError(pairRows(0), pairRows(0).Table.Columns("Valor_Del_Resultado"), EarthSoft.EDP.EddErrors.DuplicateSample)
                        End If
                    Else
                        'no Second Value
                        RemoveError(e.Row, e.Row.Table.Columns("Valor_Del_Resultado"), EarthSoft.EDP.EddErrors.DuplicateSample)
                    End If
                Else
                    'No First Value
                    RemoveError(e.Row, e.Row.Table.Columns("Valor_Del_Resultado"), EarthSoft.EDP.EddErrors.DuplicateSample)
                End If
            Else
                ' A row missing any of the four key fields cannot be paired.
                RemoveError(e.Row, e.Row.Table.Columns("Valor_Del_Resultado"), EarthSoft.EDP.EddErrors.DuplicateSample)
            End If
        Catch ex As Exception
            'disable
            RemoveError(e.Row, e.Row.Table.Columns("Valor_Del_Resultado"), EarthSoft.EDP.EddErrors.DuplicateSample)
        End Try
    End Sub

    ''' <summary>
    ''' For a result whose fraction is T or D, finds the opposite-fraction result with the same
    ''' sample code and CAS number. When both are numeric and in the same unit, it flags both rows
    ''' with TotalLessDissolved if the dissolved value exceeds the total.
    ''' </summary>
    Private Sub ERR05(ByVal e As System.Data.DataColumnChangeEventArgs)
        If e.Row.RowState = DataRowState.Detached Or e.Row.RowState = DataRowState.Deleted Then
            Exit Sub
        End If
        ' TotalAndDissolved is class-level and holds only the Line values from the latest pairing.
        TotalAndDissolved.Clear()

        Dim row As DataRow = e.Row
        If Not _Efd.package.Connection Is Nothing AndAlso Not row.IsNull("Codigo_unico_muestra") AndAlso Not row.IsNull("cas_rn") AndAlso Not row.IsNull("Valor_Del_Resultado") AndAlso Not row.IsNull("Total_O_Disuelto") Then
            Dim totalordissolved As String = row("total_o_disuelto").ToString
            Dim reversetotalordissolved As String = String.Empty
            Dim TotalValue As Double
            Dim DissolvedValue As Double
            ' The fraction is matched ignoring case. Anything other than T or D has no
            ' counterpart, so the code is cleared.
            Select Case totalordissolved.ToUpper
                Case "T" : reversetotalordissolved = "D"
                Case "D" : reversetotalordissolved = "T"
                Case Else
                    RemoveError(e.Row, e.Row.Table.Columns("Valor_Del_Resultado"), EarthSoft.EDP.EddErrors.TotalLessDissolved)
                    Exit Sub
            End Select
            ' The search runs on Resultados_de_Laboratorio rather than on e.Row.Table. The
            ' opposite letter is always upper case here, and Line<> keeps the row from matching
            ' itself.
            Dim totalordissolved_rows() As DataRow = Resultados_de_Laboratorio.Select(String.Format("Codigo_unico_muestra='{0}' and cas_rn='{1}' and total_o_disuelto='{2}' and Line<>{3}", row("Codigo_unico_muestra").ToString.Replace("'", "''"), row("cas_rn").ToString.Replace("'", "''"), reversetotalordissolved, row("Line")))
            If totalordissolved_rows.Length > 0 Then
                Dim TotalRow As DataRow
                Dim DissolvedRow As DataRow
                ' The roles follow the partner's letter: a T partner makes the current row the
                ' dissolved one, and a D partner makes it the total.
                Select Case reversetotalordissolved
                    Case "T"
                        DissolvedRow = row
                        TotalRow = totalordissolved_rows(0)
                    Case "D"
                        TotalRow = row
                        DissolvedRow = totalordissolved_rows(0)
                    Case Else
                        RemoveError(e.Row, e.Row.Table.Columns("Valor_Del_Resultado"), EarthSoft.EDP.EddErrors.TotalLessDissolved)
                        Exit Sub
                End Select
                TotalAndDissolved.Add(TotalRow("Line"))
                TotalAndDissolved.Add(DissolvedRow("Line"))
                ' The Line values and UpdateCells_ERR05 are set as soon as a partner exists,
                ' before either value is checked to be numeric.
                UpdateCells_ERR05 = True
                If Double.TryParse(TotalRow("Valor_Del_Resultado").ToString, TotalValue) AndAlso Double.TryParse(DissolvedRow("Valor_Del_Resultado").ToString, DissolvedValue) Then
                    If DissolvedRow("Unidad_De_Resultado").ToString.ToUpper = TotalRow("Unidad_De_Resultado").ToString.ToUpper Then
                        ' Example: a total of 5 with a dissolved value of 6 flags both rows; equal
                        ' values pass.
                        If DissolvedValue > TotalValue Then
                            ' The current row's existing error text alone decides whether both
                            ' rows are flagged or both cleared.
                            Err.Parse(e.Row.GetColumnError(e.Row.Table.Columns("Valor_Del_Resultado")))
                            If Not Err.HasErrors(Err.ToString) Then
                                AddError(TotalRow, TotalRow.Table.Columns("Valor_Del_Resultado"), EarthSoft.EDP.EddErrors.TotalLessDissolved)
                                AddError(DissolvedRow, DissolvedRow.Table.Columns("Valor_Del_Resultado"), EarthSoft.EDP.EddErrors.TotalLessDissolved)
                            Else
                                RemoveError(TotalRow, TotalRow.Table.Columns("Valor_Del_Resultado"), EarthSoft.EDP.EddErrors.TotalLessDissolved)
                                RemoveError(DissolvedRow, DissolvedRow.Table.Columns("Valor_Del_Resultado"), EarthSoft.EDP.EddErrors.TotalLessDissolved)
                            End If
                        Else
                            RemoveError(TotalRow, TotalRow.Table.Columns("Valor_Del_Resultado"), EarthSoft.EDP.EddErrors.TotalLessDissolved)
                            RemoveError(DissolvedRow, DissolvedRow.Table.Columns("Valor_Del_Resultado"), EarthSoft.EDP.EddErrors.TotalLessDissolved)
                        End If
                    Else
                        ' Units differ (compared ignoring case), so the values are not compared
                        ' and both rows are cleared.
                        RemoveError(TotalRow, TotalRow.Table.Columns("Valor_Del_Resultado"), EarthSoft.EDP.EddErrors.TotalLessDissolved)
                        RemoveError(DissolvedRow, DissolvedRow.Table.Columns("Valor_Del_Resultado"), EarthSoft.EDP.EddErrors.TotalLessDissolved)
                    End If
                Else
                    ' A non-numeric value on either side clears both rows.
                    RemoveError(TotalRow, TotalRow.Table.Columns("Valor_Del_Resultado"), EarthSoft.EDP.EddErrors.TotalLessDissolved)
                    RemoveError(DissolvedRow, DissolvedRow.Table.Columns("Valor_Del_Resultado"), EarthSoft.EDP.EddErrors.TotalLessDissolved)
                End If
            Else
                ' No partner row exists, so only the current row is cleared.
                RemoveError(e.Row, e.Row.Table.Columns("Valor_Del_Resultado"), EarthSoft.EDP.EddErrors.TotalLessDissolved)
            End If
        Else
            RemoveError(e.Row, e.Row.Table.Columns("Valor_Del_Resultado"), EarthSoft.EDP.EddErrors.TotalLessDissolved)
        End If
    End Sub

    ''' <summary>
    ''' Flags fecha_hora_de_muestreo with HoldingTimeFailure when the time from sampling to analysis
    ''' exceeds the limit for the CAS number's category in HoldingTimesCasRn: 180 days for METAL and
    ''' 36 hours for NUTRIENT. The dictionary is looked up with the upper-cased CAS number, and its
    ''' category is upper-cased before matching.
    ''' </summary>
    Private Sub ERR07(ByVal e As System.Data.DataColumnChangeEventArgs)
        Try
            Dim row As DataRow = e.Row
            Dim AnalysisDate, SampledDate As DateTime
            ' Both dates must parse with DateTime.TryParse, which follows the current culture's
            ' formats. A missing connection, an unknown CAS number or an unparseable date clears
            ' the code.
            If Not _Efd.package.Connection Is Nothing AndAlso Not row.IsNull("Cas_Rn") AndAlso HoldingTimesCasRn.ContainsKey(row("Cas_Rn").ToString.ToUpper) AndAlso DateTime.TryParse(row("fecha_de_análisis").ToString, AnalysisDate) AndAlso DateTime.TryParse(row("fecha_hora_de_muestreo").ToString, SampledDate) Then
                Dim category As String = HoldingTimesCasRn(row("Cas_Rn").ToString.ToUpper).ToUpper
                Select Case category
                    Case "METAL"
                        ' TotalDays keeps fractions, so 180.5 days flags and exactly 180 does not.
                        ' An analysis date earlier than the sampling date gives a negative span
                        ' and never flags.
                        If AnalysisDate.Subtract(SampledDate).TotalDays > 180 Then
                            Err.Parse(e.Row.GetColumnError(e.Row.Table.Columns("fecha_hora_de_muestreo")))
                            If Not Err.HasErrors(Err.ToString) Then
                                AddError(e.Row, e.Row.Table.Columns("fecha_hora_de_muestreo"), EarthSoft.EDP.EddErrors.HoldingTimeFailure)
                            Else
                                RemoveError(e.Row, e.Row.Table.Columns("fecha_hora_de_muestreo"), EarthSoft.EDP.EddErrors.HoldingTimeFailure)
                            End If
                        Else
                            RemoveError(e.Row, e.Row.Table.Columns("fecha_hora_de_muestreo"), EarthSoft.EDP.EddErrors.HoldingTimeFailure)
                        End If
                    Case "NUTRIENT"
                        ' Example: sampled at 08:00 and analysed at 22:00 the next day is 38
                        ' hours, which flags; exactly 36 hours passes.
                        If AnalysisDate.Subtract(SampledDate).TotalHours > 36 Then
                            Err.Parse(e.Row.GetColumnError(e.Row.Table.Columns("fecha_hora_de_muestreo")))
                            If Not Err.HasErrors(Err.ToString) Then
                                AddError(e.Row, e.Row.Table.Columns("fecha_hora_de_muestreo"), EarthSoft.EDP.EddErrors.HoldingTimeFailure)
                            Else
                                RemoveError(e.Row, e.Row.Table.Columns("fecha_hora_de_muestreo"), EarthSoft.EDP.EddErrors.HoldingTimeFailure)
                            End If
                        Else
                            RemoveError(e.Row, e.Row.Table.Columns("fecha_hora_de_muestreo"), EarthSoft.EDP.EddErrors.HoldingTimeFailure)
                        End If
                    ' Categories other than METAL and NUTRIENT have no limit in this check.
                    Case Else
                        RemoveError(e.Row, e.Row.Table.Columns("fecha_hora_de_muestreo"), EarthSoft.EDP.EddErrors.HoldingTimeFailure)
                End Select
            Else
                RemoveError(e.Row, e.Row.Table.Columns("fecha_hora_de_muestreo"), EarthSoft.EDP.EddErrors.HoldingTimeFailure)
            End If
        Catch ex As Exception
            ' An exception, such as a missing column, clears the code rather than escaping.
            RemoveError(e.Row, e.Row.Table.Columns("fecha_hora_de_muestreo"), EarthSoft.EDP.EddErrors.HoldingTimeFailure)
        End Try
    End Sub

    ''' <summary>
    ''' Flags a negative WS value with NegativeValueInvalid; zero, positive, null or non-numeric
    ''' values clear it. Unlike the gated checks, it adds the code without first reading the cell's
    ''' existing errors.
    ''' </summary>
    Private Sub ERR08(ByVal e As System.Data.DataColumnChangeEventArgs)
        Dim row As DataRow = e.Row
        Dim value As Double
        If Not row.IsNull("WS") Then
            If Double.TryParse(row("WS").ToString, value) AndAlso value < 0 Then
                AddError(e.Row, e.Row.Table.Columns("WS"), EarthSoft.EDP.EddErrors.NegativeValueInvalid)
            Else
                RemoveError(e.Row, e.Row.Table.Columns("WS"), EarthSoft.EDP.EddErrors.NegativeValueInvalid)
            End If
        Else
            RemoveError(e.Row, e.Row.Table.Columns("WS"), EarthSoft.EDP.EddErrors.NegativeValueInvalid)
        End If
    End Sub

    ''' <summary>
    ''' WD must lie within 0 to 360 inclusive: 360 passes, while 360.1 and -1 flag. Non-numeric text
    ''' clears the code rather than flagging it.
    ''' </summary>
    Private Sub ERR09(ByVal e As System.Data.DataColumnChangeEventArgs)
        Dim row As DataRow = e.Row
        Dim value As Double
        If Not row.IsNull("WD") Then
            If Double.TryParse(row("WD").ToString, value) Then
                If value < 0 OrElse value > 360 Then
                    AddError(e.Row, e.Row.Table.Columns("WD"), EarthSoft.EDP.EddErrors.WindDirectionInvalid)
                Else
                    RemoveError(e.Row, e.Row.Table.Columns("WD"), EarthSoft.EDP.EddErrors.WindDirectionInvalid)
                End If
            Else
                RemoveError(e.Row, e.Row.Table.Columns("WD"), EarthSoft.EDP.EddErrors.WindDirectionInvalid)
            End If
        Else
            RemoveError(e.Row, e.Row.Table.Columns("WD"), EarthSoft.EDP.EddErrors.WindDirectionInvalid)
        End If
    End Sub

    ''' <summary>
    ''' Reads whichever column raised the event through e.Column rather than a fixed name, so the
    ''' inclusive range of -10 to 40 applies to whatever column triggered the call.
    ''' </summary>
    Private Sub ERR10(ByVal e As System.Data.DataColumnChangeEventArgs)
        Dim row As DataRow = e.Row
        Dim value As Double
        If Not row.IsNull(e.Column.ColumnName) Then
            If Double.TryParse(row(e.Column.ColumnName).ToString, value) Then
                If value < -10 OrElse value > 40 Then
                    ' As in the other gated checks, the code is added only when HasErrors finds no
                    ' errors in the cell's current error text; otherwise it is removed.
                    Err.Parse(e.Row.GetColumnError(e.Column))
                    If Not Err.HasErrors(Err.ToString) Then
                        AddError(e.Row, e.Column, EarthSoft.EDP.EddErrors.ValueOutOfRange)
                    Else
                        RemoveError(e.Row, e.Column, EarthSoft.EDP.EddErrors.ValueOutOfRange)
                    End If
                Else
                    RemoveError(e.Row, e.Column, EarthSoft.EDP.EddErrors.ValueOutOfRange)
                End If
            Else
                RemoveError(e.Row, e.Column, EarthSoft.EDP.EddErrors.ValueOutOfRange)
            End If
        Else
            RemoveError(e.Row, e.Column, EarthSoft.EDP.EddErrors.ValueOutOfRange)
        End If
    End Sub

    ''' <summary>
    ''' RH from 0 to 100 inclusive passes. Outside that range HumidityOutOfRange is added directly,
    ''' without the existing-error gate.
    ''' </summary>
    Private Sub ERR11(ByVal e As System.Data.DataColumnChangeEventArgs)
        Dim row As DataRow = e.Row
        Dim value As Double
        If Not row.IsNull("RH") Then
            If Double.TryParse(row("RH").ToString, value) Then
                If value < 0 OrElse value > 100 Then
                    AddError(e.Row, e.Row.Table.Columns("RH"), EarthSoft.EDP.EddErrors.HumidityOutOfRange)
                Else
                    RemoveError(e.Row, e.Row.Table.Columns("RH"), EarthSoft.EDP.EddErrors.HumidityOutOfRange)
                End If
            Else
                RemoveError(e.Row, e.Row.Table.Columns("RH"), EarthSoft.EDP.EddErrors.HumidityOutOfRange)
            End If
        Else
            RemoveError(e.Row, e.Row.Table.Columns("RH"), EarthSoft.EDP.EddErrors.HumidityOutOfRange)
        End If
    End Sub

    ''' <summary>
    ''' BP from 400 to 760 inclusive passes; for example, 390 or 770 flags, subject to the
    ''' existing-error gate.
    ''' </summary>
    Private Sub ERR12(ByVal e As System.Data.DataColumnChangeEventArgs)
        Dim row As DataRow = e.Row
        Dim value As Double
        If Not row.IsNull("BP") Then
            If Double.TryParse(row("BP").ToString, value) Then
                If value < 400 OrElse value > 760 Then
                    Err.Parse(e.Row.GetColumnError(e.Row.Table.Columns("BP")))
                    If Not Err.HasErrors(Err.ToString) Then
                        AddError(e.Row, e.Row.Table.Columns("BP"), EarthSoft.EDP.EddErrors.PressureOutOfRange)
                    Else
                        RemoveError(e.Row, e.Row.Table.Columns("BP"), EarthSoft.EDP.EddErrors.PressureOutOfRange)
                    End If
                Else
                    RemoveError(e.Row, e.Row.Table.Columns("BP"), EarthSoft.EDP.EddErrors.PressureOutOfRange)
                End If
            Else
                RemoveError(e.Row, e.Row.Table.Columns("BP"), EarthSoft.EDP.EddErrors.PressureOutOfRange)
            End If
        Else
            RemoveError(e.Row, e.Row.Table.Columns("BP"), EarthSoft.EDP.EddErrors.PressureOutOfRange)
        End If
    End Sub

    ''' <summary>
    ''' Only a negative RN flags; 0 passes, and non-numeric or null values clear the code.
    ''' </summary>
    Private Sub ERR13(ByVal e As System.Data.DataColumnChangeEventArgs)
        Dim row As DataRow = e.Row
        Dim value As Double
        If Not row.IsNull("RN") Then
            If Double.TryParse(row("RN").ToString, value) AndAlso value < 0 Then
                AddError(e.Row, e.Row.Table.Columns("RN"), EarthSoft.EDP.EddErrors.NegativeRainfall)
            Else
                RemoveError(e.Row, e.Row.Table.Columns("RN"), EarthSoft.EDP.EddErrors.NegativeRainfall)
            End If
        Else
            RemoveError(e.Row, e.Row.Table.Columns("RN"), EarthSoft.EDP.EddErrors.NegativeRainfall)
        End If
    End Sub

    ''' <summary>
    ''' Only a negative RNacc flags; 0 passes, and non-numeric or null values clear the code.
    ''' </summary>
    Private Sub ERR14(ByVal e As System.Data.DataColumnChangeEventArgs)
        Dim row As DataRow = e.Row
        Dim value As Double
        If Not row.IsNull("RNacc") Then
            If Double.TryParse(row("RNacc").ToString, value) AndAlso value < 0 Then
                AddError(e.Row, e.Row.Table.Columns("RNacc"), EarthSoft.EDP.EddErrors.NegativeAccumulatedRainfall)
            Else
                RemoveError(e.Row, e.Row.Table.Columns("RNacc"), EarthSoft.EDP.EddErrors.NegativeAccumulatedRainfall)
            End If
        Else
            RemoveError(e.Row, e.Row.Table.Columns("RNacc"), EarthSoft.EDP.EddErrors.NegativeAccumulatedRainfall)
        End If
    End Sub

    ''' <summary>
    ''' Only a negative WSMax flags; the code is added without checking existing errors on the cell.
    ''' </summary>
    Private Sub ERR15(ByVal e As System.Data.DataColumnChangeEventArgs)
        Dim row As DataRow = e.Row
        Dim value As Double
        If Not row.IsNull("WSMax") Then
            If Double.TryParse(row("WSMax").ToString, value) AndAlso value < 0 Then
                AddError(e.Row, e.Row.Table.Columns("WSMax"), EarthSoft.EDP.EddErrors.NegativeMaxWindSpeed)
            Else
                RemoveError(e.Row, e.Row.Table.Columns("WSMax"), EarthSoft.EDP.EddErrors.NegativeMaxWindSpeed)
            End If
        Else
            RemoveError(e.Row, e.Row.Table.Columns("WSMax"), EarthSoft.EDP.EddErrors.NegativeMaxWindSpeed)
        End If
    End Sub

    ''' <summary>
    ''' Only a negative WSMin flags; the code is added without checking existing errors on the cell.
    ''' </summary>
    Private Sub ERR16(ByVal e As System.Data.DataColumnChangeEventArgs)
        Dim row As DataRow = e.Row
        Dim value As Double
        If Not row.IsNull("WSMin") Then
            If Double.TryParse(row("WSMin").ToString, value) AndAlso value < 0 Then
                AddError(e.Row, e.Row.Table.Columns("WSMin"), EarthSoft.EDP.EddErrors.NegativeMinWindSpeed)
            Else
                RemoveError(e.Row, e.Row.Table.Columns("WSMin"), EarthSoft.EDP.EddErrors.NegativeMinWindSpeed)
            End If
        Else
            RemoveError(e.Row, e.Row.Table.Columns("WSMin"), EarthSoft.EDP.EddErrors.NegativeMinWindSpeed)
        End If
    End Sub

    ''' <summary>
    ''' Checks an upper bound only: ATMax above 40 flags, exactly 40 passes, and any low value is
    ''' accepted.
    ''' </summary>
    Private Sub ERR17(ByVal e As System.Data.DataColumnChangeEventArgs)
        Dim row As DataRow = e.Row
        Dim value As Double
        If Not row.IsNull("ATMax") Then
            If Double.TryParse(row("ATMax").ToString, value) AndAlso value > 40 Then
                Err.Parse(e.Row.GetColumnError(e.Row.Table.Columns("ATMax")))
                If Not Err.HasErrors(Err.ToString) Then
                    AddError(e.Row, e.Row.Table.Columns("ATMax"), EarthSoft.EDP.EddErrors.MaxTemperatureExceeded)
                Else
                    RemoveError(e.Row, e.Row.Table.Columns("ATMax"), EarthSoft.EDP.EddErrors.MaxTemperatureExceeded)
                End If
            Else
                RemoveError(e.Row, e.Row.Table.Columns("ATMax"), EarthSoft.EDP.EddErrors.MaxTemperatureExceeded)
            End If
        Else
            RemoveError(e.Row, e.Row.Table.Columns("ATMax"), EarthSoft.EDP.EddErrors.MaxTemperatureExceeded)
        End If
    End Sub

End Class
