' Job 4: the checks of the lab result sections.
Public Class LabTests
    Private Const Lab As String = "Resultados_de_Laboratorio"
    Private Const Valor As String = "valor_del_resultado"

    ''' <summary>
    ''' Both lab sections get the same checks: XX-99 is no station in the database (Err2), S-777 no
    ''' sample (Err30), and the text abc gets Err25.
    ''' </summary>
    <Theory>
    <InlineData(Lab)>
    <InlineData("Resultados_de_Laboratorio_X")>
    Public Sub ALabRowIsCheckedAsItsCellsAreSet(ByVal section As String)
        Dim host As New Host()
        Dim row As DataRow = host.AddLab(section, "Codigo_unico_muestra", "S-777", "código_de_la_estación", "XX-99", Valor, "abc")
        Assert.True(host.Has(row, "código_de_la_estación", EddErrors.Err2))
        Assert.True(host.Has(row, "Codigo_unico_muestra", EddErrors.Err30))
        Assert.True(host.Has(row, Valor, EddErrors.Err25))
    End Sub

    ''' <summary>
    ''' Copper's LB_PIERINA range is 0.05 to 0.2 mg/L; both ends pass, while 0.21 and 0.04 are
    ''' flagged.
    ''' </summary>
    <Fact>
    Public Sub WarningLevelBoundsAreInclusive()
        Dim host As New Host()
        Dim row As DataRow = host.AddLab(Lab, Valor, "0.2")
        For Each value As String In {"0.2", "0.05"}
            row(Valor) = value
            Assert.False(host.Has(row, Valor, EddErrors.WarningLevelExceeded))
        Next
        For Each value As String In {"0.21", "0.04"}
            row(Valor) = value
            Assert.True(host.Has(row, Valor, EddErrors.WarningLevelExceeded))
        Next
    End Sub

    <Fact>
    Public Sub WarningLevelsReadMaxOnlyMinOnlyConvertedUnitsAndTheMatrix()
        Dim host As New Host()
        ' Arsenic's level has no matrix and a 10 ug/L maximum; the empty matrix here matches it,
        ' so 11 is flagged and 10, the bound, passes.
        Dim arsenic As DataRow = host.AddLab(Lab, "cas_rn", "7440-38-2", "matriz_de_muestra", Nothing, "unidad_de_resultado", "ug/L", Valor, "11")
        Assert.True(host.Has(arsenic, Valor, EddErrors.WarningLevelExceeded))
        arsenic(Valor) = "10"
        Assert.False(host.Has(arsenic, Valor, EddErrors.WarningLevelExceeded))
        arsenic(Valor) = "11"
        arsenic("matriz_de_muestra") = "WG"
        ' The value is set again so its check runs with matrix WG, which no longer matches the
        ' level row without a matrix, and 11 passes.
        arsenic(Valor) = "11"
        Assert.False(host.Has(arsenic, Valor, EddErrors.WarningLevelExceeded))

        ' Nitrate's level is a 100 ug/L minimum with no maximum, and the row is in mg/L: 0.05
        ' times 1000 is 50, below the minimum, and 0.1 gives 100, on it.
        Dim nitrate As DataRow = host.AddLab(Lab, "cas_rn", "14797-55-8", Valor, "0.05")
        Assert.True(host.Has(nitrate, Valor, EddErrors.WarningLevelExceeded))
        nitrate(Valor) = "0.1"
        Assert.False(host.Has(nitrate, Valor, EddErrors.WarningLevelExceeded))
        ' No factor converts g/L, and no warning is expected, although 0.00001 g/L would be 10
        ' ug/L, below the minimum.
        nitrate("unidad_de_resultado") = "g/L"
        nitrate(Valor) = "0.00001"
        Assert.False(host.Has(nitrate, Valor, EddErrors.WarningLevelExceeded))
    End Sub

    <Fact>
    Public Sub AColumnHoldingAnErrorKeepsTheWarningOff()
        Dim host As New Host()
        ' Warn036 gets Error status before the row is added; with Err36 on the value's cell,
        ' WarningLevelExceeded is expected to stay off that cell.
        host.Handler.Err.SetStatus(EddErrors.Warn036, EddError.ErrorStatus.Error)
        Dim row As DataRow = host.AddLab(Lab, Valor, "1,23.5")
        Assert.True(host.Has(row, Valor, EddErrors.Err36))
        Assert.False(host.Has(row, Valor, EddErrors.WarningLevelExceeded))
    End Sub

    <Fact>
    Public Sub ADuplicateOffByMoreThan15PercentFlagsBothRowsFromEitherSide()
        Dim host As New Host()
        ' Parent S-001 and its DL duplicate, same copper and unit. Expected: 10 and 14 flag both
        ' rows, 10 and 13 neither, 9 and 13 both; each change is made on one side and both rows
        ' follow.
        Dim parent As DataRow = host.AddLab(Lab, Valor, "10")
        Dim duplicate As DataRow = host.AddLab(Lab, "Codigo_unico_muestra", "S-001-D", "Codigo_madre_muestra", "S-001", "Tipo_muestra (N/B/D)", "DL", Valor, "14")
        Assert.True(host.Has(parent, Valor, EddErrors.DuplicateSample) And host.Has(duplicate, Valor, EddErrors.DuplicateSample))
        duplicate(Valor) = "13"
        Assert.False(host.Has(parent, Valor, EddErrors.DuplicateSample) Or host.Has(duplicate, Valor, EddErrors.DuplicateSample))
        parent(Valor) = "9"
        Assert.True(host.Has(parent, Valor, EddErrors.DuplicateSample) And host.Has(duplicate, Valor, EddErrors.DuplicateSample))
        ' With the parent in ug/L neither row is flagged, though 9 ug/L against 13 mg/L would
        ' differ far more once converted; the value is set again so its check runs after the unit
        ' change.
        parent("unidad_de_resultado") = "ug/L"
        parent(Valor) = "9"
        Assert.False(host.Has(parent, Valor, EddErrors.DuplicateSample) Or host.Has(duplicate, Valor, EddErrors.DuplicateSample))
    End Sub

    <Fact>
    Public Sub DissolvedAboveTotalFlagsBothRows()
        Dim host As New Host()
        Dim total As DataRow = host.AddLab(Lab, Valor, "0.25")
        ' Same sample and copper, total and dissolved: dissolved 0.30 over total 0.25 flags both
        ' rows, and equal values flag neither.
        Dim dissolved As DataRow = host.AddLab(Lab, "total_o_disuelto", "D", Valor, "0.30")
        Assert.True(host.Has(total, Valor, EddErrors.TotalLessDissolved) And host.Has(dissolved, Valor, EddErrors.TotalLessDissolved))
        dissolved(Valor) = "0.25"
        Assert.False(host.Has(total, Valor, EddErrors.TotalLessDissolved) Or host.Has(dissolved, Valor, EddErrors.TotalLessDissolved))
    End Sub

    <Fact>
    Public Sub HoldingTimesAre180DaysForMetalsAnd36HoursForNutrients()
        Dim host As New Host()
        ' Sampling and analysis are 180 days apart at the same hour, 31+28+31+30+31+29, and pass;
        ' one day more is flagged for copper, but not once the cas_rn is 7440-66-6.
        Dim metal As DataRow = host.AddLab(Lab, "fecha_hora_de_muestreo", "2026-01-01 08:00", "fecha_de_análisis", "2026-06-30 08:00")
        Assert.False(host.Has(metal, "fecha_hora_de_muestreo", EddErrors.HoldingTimeFailure))
        metal("fecha_de_análisis") = "2026-07-01 08:00"
        Assert.True(host.Has(metal, "fecha_hora_de_muestreo", EddErrors.HoldingTimeFailure))
        metal("cas_rn") = "7440-66-6"
        Assert.False(host.Has(metal, "fecha_hora_de_muestreo", EddErrors.HoldingTimeFailure))

        ' Nitrate: 36 hours, 08:00 to 20:00 of the next day, pass; 37 hours are flagged.
        Dim nutrient As DataRow = host.AddLab(Lab, "cas_rn", "14797-55-8", "fecha_hora_de_muestreo", "2026-11-10 08:00", "fecha_de_análisis", "2026-11-11 20:00")
        Assert.False(host.Has(nutrient, "fecha_hora_de_muestreo", EddErrors.HoldingTimeFailure))
        nutrient("fecha_de_análisis") = "2026-11-11 21:00"
        Assert.True(host.Has(nutrient, "fecha_hora_de_muestreo", EddErrors.HoldingTimeFailure))
    End Sub

    <Fact>
    Public Sub TheDatabaseHoldsTheStationAndTheSampleAndItsDate()
        Dim host As New Host()
        ' PZ-01 and S-001 are in the database, so neither cell gets a code; the stored 08:30:00
        ' matches 08:30:45 but not 08:31, which gets Err32.
        Dim row As DataRow = host.AddLab(Lab, "fecha_hora_de_muestreo", "2026-11-10 08:30:45")
        Assert.Empty(host.Codes(row, "código_de_la_estación"))
        Assert.Empty(host.Codes(row, "Codigo_unico_muestra"))
        Assert.False(host.Has(row, "fecha_hora_de_muestreo", EddErrors.Err32))
        row("fecha_hora_de_muestreo") = "2026-11-10 08:31"
        Assert.True(host.Has(row, "fecha_hora_de_muestreo", EddErrors.Err32))
        ' Types BL, DL, CL and SL are expected to skip the sample lookup that gives S-777 Err30 as
        ' type N.
        For Each type As String In {"BL", "DL", "CL", "SL"}
            Assert.False(host.Has(host.AddLab(Lab, "Codigo_unico_muestra", "S-777", "Tipo_muestra (N/B/D)", type), "Codigo_unico_muestra", EddErrors.Err30))
        Next
    End Sub

    <Fact>
    Public Sub DatesCommentsTextResultsAndSeparators()
        Dim host As New Host()
        ' Receipt tomorrow gives Err31, analysis the day before sampling Err33, and the value that
        ' AddLab leaves empty Err34.
        Dim row As DataRow = host.AddLab(Lab, "fecha_de_recibir", DateTime.Now.AddDays(1).ToString("yyyy-MM-dd"), "fecha_de_análisis", "2026-11-09 10:00")
        Assert.True(host.Has(row, "fecha_de_recibir", EddErrors.Err31))
        Assert.True(host.Has(row, "fecha_de_análisis", EddErrors.Err33))
        Assert.True(host.Has(row, Valor, EddErrors.Err34))
        row("fecha_de_recibir") = DateTime.Now.ToString("yyyy-MM-dd")
        ' Analysis at 07:00 on the sampling day, before the 08:30 sampling time, is expected to
        ' clear Err33.
        row("fecha_de_análisis") = "2026-11-10 07:00"
        ' The value cell is not set again, yet this comment is expected to turn its Err34 into
        ' Err35 alone.
        row("comentarios") = "muestra perdida"
        Assert.Empty(host.Codes(row, "fecha_de_recibir"))
        Assert.Empty(host.Codes(row, "fecha_de_análisis"))
        Assert.Equal({EddErrors.Err35}, host.Codes(row, Valor))

        ' COLOR is one of the shipped text-result cas_rn values, so the text Amarillo takes no
        ' code.
        row("cas_rn") = "COLOR"
        row(Valor) = "Amarillo"
        Assert.Empty(host.Codes(row, Valor))
        ' 1,234.5, with three digits after the comma, passes; 12,34.5 gets Err36.
        row(Valor) = "1,234.5"
        Assert.False(host.Has(row, Valor, EddErrors.Err36))
        row(Valor) = "12,34.5"
        Assert.True(host.Has(row, Valor, EddErrors.Err36))
    End Sub

    <Fact>
    Public Sub BlanksNamesParentsAndDetectionLimits()
        Dim host As New Host()
        ' A detected blank with 0.002 gets BlankResults on the detection flag, and the name Plomo,
        ' where the default cas_rn goes with Cobre, gets Err24.
        Dim blank As DataRow = host.AddLab(Lab, "Tipo_muestra (N/B/D)", "BL", "nómbre_quimico", "Plomo", Valor, "0.002")
        Assert.True(host.Has(blank, "indicador_de_detección", EddErrors.BlankResults))
        Assert.True(host.Has(blank, "nómbre_quimico", EddErrors.Err24))
        blank("indicador_de_detección") = "N"
        blank("nómbre_quimico") = "Cobre"
        Assert.Empty(host.Codes(blank, "indicador_de_detección"))
        Assert.Empty(host.Codes(blank, "nómbre_quimico"))
        ' Not detected and without a detection limit gives Err28.
        Assert.True(host.Has(blank, "límite_de_detección", EddErrors.Err28))

        ' A DL row with no parent code gets Err27 until it names S-001.
        Dim duplicate As DataRow = host.AddLab(Lab, "Tipo_muestra (N/B/D)", "DL", Valor, "0.1")
        Assert.True(host.Has(duplicate, "Codigo_madre_muestra", EddErrors.Err27))
        duplicate("Codigo_madre_muestra") = "S-001"
        Assert.False(host.Has(duplicate, "Codigo_madre_muestra", EddErrors.Err27))
    End Sub
End Class
