' Jobs 5-7: the field sheets, the weather stations and the other sections.
Public Class FieldTests
    ''' <summary>
    ''' At PZ-01 in WG, 1500 taken through the 0.001 factor is 1.5 mS/cm, above the 1.2 maximum of
    ''' LB_PIERINA's COND_CAMPO level, so Err21. LN-01 has no such level, AG matches no row, and
    ''' 1000, that is 1.0, lies within 0.1 to 1.2.
    ''' </summary>
    <Theory>
    <InlineData("Pierina")>
    <InlineData("Lag_Norte")>
    Public Sub AFieldReadingIsComparedWithItsStationsLevelInTheLevelsUnit(ByVal section As String)
        Dim host As New Host()
        Dim row As DataRow = host.AddRow(section, "Codigo_unico_muestra", "P-001", "Tipo_muestra (N/B/D)", "N", "código_de_la_estación", "PZ-01", "Matriz_de_muestra", "WG", "COND_CAM", "1500")
        Assert.True(host.Has(row, "COND_CAM", EddErrors.Err21))
        ' COND_CAM is not set again after the station or matrix changes, yet its flag is expected
        ' to follow each change.
        row("código_de_la_estación") = "LN-01"
        Assert.False(host.Has(row, "COND_CAM", EddErrors.Err21))
        row("código_de_la_estación") = "PZ-01"
        row("Matriz_de_muestra") = "AG"
        Assert.False(host.Has(row, "COND_CAM", EddErrors.Err21))
        row("Matriz_de_muestra") = "WG"
        row("COND_CAM") = "1000"
        Assert.False(host.Has(row, "COND_CAM", EddErrors.Err21))
    End Sub

    <Fact>
    Public Sub FreeCyanideIsComparedOnlyWhenDetected()
        Dim host As New Host()
        ' 0.5 is above the 0.1 maximum of LB_ARGENTINA's 57-12-5F_Campo level, but Err21 is
        ' expected only once CN_Detectado is set, and a lower-case y counts.
        Dim row As DataRow = host.AddRow("Argentina", "código_de_la_estación", "AR-01", "CN_Detectado", "N", "CN_Libre", "0.5")
        Assert.False(host.Has(row, "CN_Libre", EddErrors.Err21))
        row("CN_Detectado") = "y"
        Assert.True(host.Has(row, "CN_Libre", EddErrors.Err21))
    End Sub

    <Fact>
    Public Sub PascuaReadsItsStationAndMatrix()
        Dim host As New Host()
        ' Pascua's own column names: 35 at AR-01 in WG exceeds LB_ARGENTINA's TEMP_A maximum of
        ' 30; matrix AG matches no level, and station XX-99 gets Err2.
        Dim row As DataRow = host.AddRow("Pascua", "ID_de_Muestra", "M-1", "código_de_la_estación", "AR-01", "código_matriz_de_muestra", "WG", "Aire_Temperatura_C", "35")
        Assert.True(host.Has(row, "Aire_Temperatura_C", EddErrors.Err21))
        row("código_matriz_de_muestra") = "AG"
        Assert.False(host.Has(row, "Aire_Temperatura_C", EddErrors.Err21))
        row("código_de_la_estación") = "XX-99"
        Assert.True(host.Has(row, "código_de_la_estación", EddErrors.Err2))
    End Sub

    <Fact>
    Public Sub PhParentsOriginConductivityUnitAndFutureDates()
        Dim host As New Host()
        ' A DC row with no parent code: pH 14 is the upper bound and gets no code, 14.1 gets Err22
        ' and 0 passes; a sampling date of tomorrow gets Err31.
        Dim pierina As DataRow = host.AddRow("Pierina", "Codigo_unico_muestra", "P-002", "Tipo_muestra (N/B/D)", "DC", "pH_CAMPO", "14",
                                             "fecha_hora_de_muestreo", DateTime.Now.AddDays(1).ToString("yyyy-MM-dd"))
        Assert.Empty(host.Codes(pierina, "pH_CAMPO"))
        Assert.True(host.Has(pierina, "Codigo_madre_muestra", EddErrors.Err26))
        Assert.True(host.Has(pierina, "fecha_hora_de_muestreo", EddErrors.Err31))
        pierina("pH_CAMPO") = "14.1"
        Assert.True(host.Has(pierina, "pH_CAMPO", EddErrors.Err22))
        pierina("pH_CAMPO") = "0"
        Assert.Empty(host.Codes(pierina, "pH_CAMPO"))
        ' P-001 is no row yet, so the parent code gets Err65 alone.
        pierina("Codigo_madre_muestra") = "P-001"
        Assert.Equal({EddErrors.Err65}, host.Codes(pierina, "Codigo_madre_muestra"))
        ' Once P-001 exists the parent code is set again to re-run its check, and it clears.
        host.AddRow("Pierina", "Codigo_unico_muestra", "P-001")
        pierina("Codigo_madre_muestra") = "P-001"
        Assert.Empty(host.Codes(pierina, "Codigo_madre_muestra"))

        ' A Pascua DC row without ID_de_muestra_de_origen gets Err29, and an Argentina
        ' conductivity without COND_Campo_unidad gets Err66 on the unit column.
        Dim pascua As DataRow = host.AddRow("Pascua", "ID_de_Muestra", "M-2", "Tipo_de_Muestra", "DC")
        Assert.True(host.Has(pascua, "ID_de_muestra_de_origen", EddErrors.Err29))
        Dim argentina As DataRow = host.AddRow("Argentina", "COND_Campo", "900")
        Assert.True(host.Has(argentina, "COND_Campo_unidad", EddErrors.Err66))
    End Sub

    <Fact>
    Public Sub AWeatherRowIsCheckedAsItsCellsAreSet()
        Dim host As New Host()
        ' An unknown station gets Err2, a negative wind speed NegativeValueInvalid, and 180
        ' degrees no code.
        Dim row As DataRow = host.AddRow("CR10X", "código_de_la_estación", "XX-99", "WS", "-1", "WD", "180")
        Assert.True(host.Has(row, "código_de_la_estación", EddErrors.Err2))
        Assert.True(host.Has(row, "WS", EddErrors.NegativeValueInvalid))
        Assert.Empty(host.Codes(row, "WD"))
    End Sub

    <Fact>
    Public Sub WeatherRangesHoldAtTheirBounds()
        Dim host As New Host()
        Dim row As DataRow = host.AddRow("CR10X")
        ' Each entry gives the column, values that pass, values that fail, and the code of the
        ' failures; the passing values include the bounds, so each range is inclusive, such as
        ' wind direction 0 to 360 or pressure 400 to 760.
        Dim ranges As Object()() = {
            New Object() {"WS", "0", "-0.1", EddErrors.NegativeValueInvalid},
            New Object() {"WD", "0 360", "-0.1 360.1", EddErrors.WindDirectionInvalid},
            New Object() {"AT_2m", "-10 40", "-10.1 40.1", EddErrors.ValueOutOfRange},
            New Object() {"RH", "0 100", "-0.1 100.1", EddErrors.HumidityOutOfRange},
            New Object() {"BP", "400 760", "399.9 760.1", EddErrors.PressureOutOfRange},
            New Object() {"RN", "0", "-0.1", EddErrors.NegativeRainfall},
            New Object() {"RNacc", "0", "-0.1", EddErrors.NegativeAccumulatedRainfall},
            New Object() {"WSMax", "0", "-0.1", EddErrors.NegativeMaxWindSpeed},
            New Object() {"WSMin", "0", "-0.1", EddErrors.NegativeMinWindSpeed},
            New Object() {"ATMax", "40", "40.1", EddErrors.MaxTemperatureExceeded},
            New Object() {"ATMin", "-10", "-10.1", EddErrors.Err18}}
        For Each range As Object() In ranges
            For Each value As String In CStr(range(1)).Split(" "c)
                ' One row serves all columns; earlier columns keep their last failing value, and
                ' each assert looks only for the expected code on the column just set.
                row(range(0)) = value
                Assert.False(host.Has(row, range(0), range(3)), range(0) & "=" & value)
            Next
            For Each value As String In CStr(range(2)).Split(" "c)
                row(range(0)) = value
                Assert.True(host.Has(row, range(0), range(3)), range(0) & "=" & value)
            Next
        Next

        ' PZ-01 is known, so the station gets no code; tomorrow's fecha gets Err31, AT 40.1 the
        ' ValueOutOfRange that AT_2m gets above 40, and WS -1 NegativeValueInvalid.
        Dim met1 As DataRow = host.AddRow("Met1", "código_de_la_estación", "PZ-01", "fecha", DateTime.Now.AddDays(1).ToString("yyyy-MM-dd"), "AT", "40.1", "WS", "-1")
        Assert.Empty(host.Codes(met1, "código_de_la_estación"))
        Assert.True(host.Has(met1, "fecha", EddErrors.Err31))
        Assert.True(host.Has(met1, "AT", EddErrors.ValueOutOfRange))
        Assert.True(host.Has(met1, "WS", EddErrors.NegativeValueInvalid))
    End Sub

    <Fact>
    Public Sub OtherSectionsCheckStationFutureDateAndSeparators()
        Dim host As New Host()
        Dim tomorrow As String = DateTime.Now.AddDays(1).ToString("yyyy-MM-dd")
        For Each section As String In {"Niveles_de_Agua", "Lama_Multiparametro", "Lama_Multiparam2", "Datos_de_Estación", "Purgado_pozos", "Lama_Meteorologia", "Resultados_de_Pierina_Historico"}
            ' Each of these sections is expected to give station XX-99 Err2.
            Assert.True(host.Has(host.AddRow(section, "código_de_la_estación", "XX-99"), "código_de_la_estación", EddErrors.Err2), section)
        Next
        ' Each section keeps its date under its own column, the name after the space, and tomorrow
        ' there gets Err31.
        For Each sectionAndDate As String In {"Lama_Multiparam2 fecha_tiempo", "Datos_de_Estación fecha_tiempo", "Purgado_pozos fecha", "Lama_Meteorologia measurement_date", "Lag_N_Micromet fecha"}
            Dim names As String() = sectionAndDate.Split(" "c)
            Assert.True(host.Has(host.AddRow(names(0), names(1), tomorrow), names(1), EddErrors.Err31), sectionAndDate)
        Next
        ' In Estaciónes the station 1,2345 gets no code at all, neither Err2 nor a separator
        ' error, while latitud 1,2345.5 gets Err36.
        Dim station As DataRow = host.AddRow("Estaciónes", "código_de_la_estación", "1,2345", "latitud", "1,2345.5")
        Assert.True(host.Has(station, "latitud", EddErrors.Err36))
        Assert.Empty(host.Codes(station, "código_de_la_estación"))
    End Sub
End Class
