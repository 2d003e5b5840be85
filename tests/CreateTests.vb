' Job 8, the grid edit, and jobs 9-13, the functions that the host calls at Create.
Imports EarthSoft.Common.Windows.Forms

Public Class CreateTests
    Private Const Lab As String = "Resultados_de_Laboratorio"
    Private Const Valor As String = "valor_del_resultado"

    <Fact>
    Public Sub AGridEditReChecksTheCellsThatDependOnIt()
        Dim host As New Host()
        Dim total As DataRow = host.AddLab(Lab, Valor, "0.25")
        ' The dissolved row starts as sample S-009, so it has no total row to pair with.
        Dim dissolved As DataRow = host.AddLab(Lab, "Codigo_unico_muestra", "S-009", "total_o_disuelto", "D", Valor, "0.30")
        ' Setting the code directly is not expected to re-check the total row; the next assert
        ' finds no TotalLessDissolved on it.
        dissolved("Codigo_unico_muestra") = "S-001"
        Assert.False(host.Has(total, Valor, EddErrors.TotalLessDissolved))
        ' The grid's rows follow the table's unsorted default view, so Rows(1) is the dissolved
        ' row; after the grid edit both rows are expected to carry TotalLessDissolved, 0.30
        ' dissolved over 0.25 total.
        Dim grid As New Grid(host.Efd.Tables(Lab))
        host.Handler.Grid_AfterCellUpdate(grid, New CellEventArgs(grid.Rows(1).Cells("Codigo_unico_muestra")), New DataProcessor())
        Assert.True(host.Has(total, Valor, EddErrors.TotalLessDissolved) And host.Has(dissolved, Valor, EddErrors.TotalLessDissolved))
    End Sub

    <Fact>
    Public Sub TheSampleAndTestOfARowAreFoundInThePackage()
        Dim host As New Host()
        Dim target As DataRow = host.Efd.Package.Tables("dt_result").NewRow()
        ' The lab row finds test 70 and the Pascua row of P-001 test 80, also when its hour is 9h,
        ' which GetSampleDate below cannot read; the unknown sample S-999 gives -1 from both
        ' functions.
        Assert.Equal(70, host.Handler.FindTestID(host.AddLab(Lab), target))
        Assert.Equal(80, host.Handler.FindTestID(host.AddRow("Pascua", "ID_de_Muestra", "P-001", "Fecha_de_Muestreo", "2026-11-10", "Hora", "09:30"), target))
        Assert.Equal(80, host.Handler.FindTestID(host.AddRow("Pascua", "ID_de_Muestra", "P-001", "Fecha_de_Muestreo", "2026-11-10", "Hora", "9h"), target))
        Assert.Equal(-1, host.Handler.FindSampleID(host.AddLab(Lab, "Codigo_unico_muestra", "S-999"), target))
        Assert.Equal(-1, host.Handler.FindTestID(host.AddLab(Lab, "Codigo_unico_muestra", "S-999"), target))
    End Sub

    <Fact>
    Public Sub TestSurrogateKeysAdvanceOnDtTestAndRepeatTheLastOnDtResult()
        Dim host As New Host()
        Dim row As DataRow = host.AddLab(Lab)
        ' On dt_test each call takes the next key, 100 then 101; on dt_result the last key, 101,
        ' comes back; a dt_result row of a bare DataSet, with no columns, gives -1.
        Assert.Equal(100, host.Handler.CreateTestSurrogateKey(row, host.Efd.Package.Tables("dt_test").NewRow()))
        Assert.Equal(101, host.Handler.CreateTestSurrogateKey(row, host.Efd.Package.Tables("dt_test").NewRow()))
        Assert.Equal(101, host.Handler.CreateTestSurrogateKey(row, host.Efd.Package.Tables("dt_result").NewRow()))
        Dim noKey As New DataSet()
        Assert.Equal(-1, host.Handler.CreateTestSurrogateKey(row, noKey.Tables.Add("dt_result").NewRow()))
    End Sub

    <Fact>
    Public Sub AResultNotDetectedTakesItsDetectionLimitAndUnit()
        Dim host As New Host()
        ' Not detected, the result value is the detection limit 0.01. The limit unit stays DBNull
        ' until the target row has method_detection_limit, then it is the row's mg/L; once
        ' detected, the result is valor_del_resultado.
        Dim row As DataRow = host.AddLab(Lab, "indicador_de_detección", "N", "límite_de_detección", "0.01")
        Dim target As DataRow = host.Efd.Package.Tables("dt_result").NewRow()
        Assert.Equal("0.01", CStr(host.Handler.GetResultValue(row, target)))
        Assert.Equal(DBNull.Value, host.Handler.GetDetectionLimitUnit(row, target))
        target("method_detection_limit") = "0.01"
        Assert.Equal("mg/L", CStr(host.Handler.GetDetectionLimitUnit(row, target)))
        row("indicador_de_detección") = "Y"
        row(Valor) = "0.25"
        Assert.Equal("0.25", CStr(host.Handler.GetResultValue(row, target)))
    End Sub

    <Fact>
    Public Sub DatesComeFromDateAndHourOrFromYearAndJulianDay()
        Dim host As New Host()
        ' Date and hour join into one DateTime; the hour 9h gives DBNull rather than an exception.
        Assert.Equal(New DateTime(2026, 11, 10, 9, 30, 0), host.Handler.GetSampleDate(host.AddRow("Pascua", "Fecha_de_Muestreo", "2026-11-10", "Hora", "09:30")))
        Assert.Equal(DBNull.Value, host.Handler.GetSampleDate(host.AddRow("Pascua", "Fecha_de_Muestreo", "2026-11-10", "Hora", "9h")))
        Assert.Equal(New DateTime(2026, 11, 10, 14, 30, 0), host.Handler.GetMetDate(host.AddRow("Met1", "fecha", "2026-11-10", "hora", "14:30")))
        ' Year 2026 and Julian day 32 give the first of February. The expected times keep only the
        ' hour: 1430 gives 14:00, 930 gives 9:00 and 30 gives 0:00.
        Assert.Equal(New DateTime(2026, 2, 1, 14, 0, 0), host.Handler.GetJulianDate(host.AddRow("Lama_Multiparametro", "año", "2026", "dia_juliano", "32", "hora", "1430")))
        Assert.Equal(New DateTime(2026, 2, 1, 9, 0, 0), host.Handler.GetJulianDate(host.AddRow("Lama_Meteorologia", "año", "2026", "dia_juliano", "32", "hora_minuto", "930")))
        Assert.Equal(New DateTime(2026, 2, 1, 0, 0, 0), host.Handler.GetJulianDate(host.AddRow("Lama_Meteorologia", "año", "2026", "dia_juliano", "32", "hora_minuto", "30")))
    End Sub

    <Fact>
    Public Sub TargetRowsAndFieldsArePopulatedOnlyFromValuesThatAreThere()
        Dim host As New Host()
        Dim lama As DataRow = host.AddRow("Lama_Multiparametro")
        ' Each Populate function returns False for a row without the values it copies and True
        ' once one is set: Lama_Multiparametro after Batería, Pierina after PRES_BARO.
        Assert.False(host.Handler.PopulateLocation(lama))
        lama("Batería") = "12.6"
        Assert.True(host.Handler.PopulateLocation(lama))
        Dim pierina As DataRow = host.AddRow("Pierina", "número_de_hoja_de_calibración", "HC-12")
        Assert.False(host.Handler.Populate_dt_test_Pierina(pierina))
        ' HasCOC is True for the Pierina row with a calibration sheet number and False for the
        ' Argentina row holding only a water level.
        Assert.True(host.Handler.HasCOC(pierina))
        pierina("PRES_BARO") = "560"
        Assert.True(host.Handler.Populate_dt_test_Pierina(pierina))
        Dim argentina As DataRow = host.AddRow("Argentina", "Nivel_de_Agua", "3.2")
        Assert.False(host.Handler.HasCOC(argentina))
        Assert.True(host.Handler.PopulateWaterLevel_Argentina(argentina))
        ' The Argentina row fills a water level but no dt_test, while Pascua's depth and flow fill
        ' both.
        Assert.False(host.Handler.Populate_dt_test_Argentina(argentina))
        Dim pascua As DataRow = host.AddRow("Pascua", "Profundidad_del_Agua_m", "4.1", "Flujo", "1.5")
        Assert.True(host.Handler.PopulateWaterLevel_Pascua(pascua))
        Assert.True(host.Handler.Populate_dt_test_Pascua(pascua))
        ' The column name with parentheses is looked up as written.
        Assert.True(host.Handler.HasVEL_2_ms_WVc_1(host.AddRow("Lag_N_Micromet", "VEL_2_ms_WVc(1)", "2.5")))
    End Sub
End Class
