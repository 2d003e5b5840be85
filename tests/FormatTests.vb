' Jobs 1-3: opening the format, the format's error statuses, and its error texts.
Public Class FormatTests
    Private Const Lab As String = "Resultados_de_Laboratorio"

    ''' <summary>
    ''' Default Host: database, shipped enumerations, invariant culture; copper 0.3 at PZ-01 is
    ''' above LB_PIERINA's 0.2, and Warn025 quotes the two shipped text-result cas_rn values.
    ''' </summary>
    <Fact>
    Public Sub OpeningTheFormatReadsItsEnumerationsAndTheDatabaseLevels()
        Dim host As New Host()
        Dim row As DataRow = host.AddLab(Lab, "valor_del_resultado", "0.3")
        Assert.True(host.Has(row, "valor_del_resultado", EddErrors.WarningLevelExceeded))
        Assert.Equal("Valor_del_resultado debe ser numérico menos cas_rn='COLOR', o 'OLOR'", host.Handler.ErrorMessage(EddErrors.Warn025))
        ' Without a database and in a comma-decimal culture, Warn025 is expected to read the same.
        Dim commaCulture As New Host(False, Nothing, "fr-FR")
        Assert.Equal("Valor_del_resultado debe ser numérico menos cas_rn='COLOR', o 'OLOR'", commaCulture.Handler.ErrorMessage(EddErrors.Warn025))
    End Sub

    <Fact>
    Public Sub ActionLevelsGoByStationOrTheFirstLevelServesEveryStation()
        Dim byStation As New Host()
        ' LN-01 takes LB_LAG_NORTE's copper maximum of 0.5, so 0.3 passes and 0.6 is flagged;
        ' ZZ-09 matches no level, and even 9 passes.
        Assert.False(byStation.Has(byStation.AddLab(Lab, "código_de_la_estación", "LN-01", "valor_del_resultado", "0.3"), "valor_del_resultado", EddErrors.WarningLevelExceeded))
        Assert.True(byStation.Has(byStation.AddLab(Lab, "código_de_la_estación", "LN-01", "valor_del_resultado", "0.6"), "valor_del_resultado", EddErrors.WarningLevelExceeded))
        Assert.False(byStation.Has(byStation.AddLab(Lab, "código_de_la_estación", "ZZ-09", "valor_del_resultado", "9"), "valor_del_resultado", EddErrors.WarningLevelExceeded))

        ' Here action_levels has no zl:station, and the first entry, LB_LAG_NORTE, is expected to
        ' serve every station: PZ-01 at 0.3 passes though LB_PIERINA's maximum is 0.2, and ZZ-09
        ' at 0.6 exceeds 0.5.
        Dim forAll As New Host(True, "<xs:simpleType name=""charge_balance_cas_rn""><xs:restriction base=""xs:string""><xs:enumeration value=""16887-00-6"" /></xs:restriction></xs:simpleType>" &
            "<xs:simpleType name=""holding_times_cas_rn""><xs:restriction base=""xs:string""><xs:enumeration value=""7440-50-8"" /></xs:restriction></xs:simpleType>" &
            "<xs:simpleType name=""action_levels""><xs:restriction base=""xs:string""><xs:enumeration value=""LB_LAG_NORTE"" /><xs:enumeration value=""LB_PIERINA"" /></xs:restriction></xs:simpleType>")
        Assert.False(forAll.Has(forAll.AddLab(Lab, "código_de_la_estación", "PZ-01", "valor_del_resultado", "0.3"), "valor_del_resultado", EddErrors.WarningLevelExceeded))
        Assert.True(forAll.Has(forAll.AddLab(Lab, "código_de_la_estación", "ZZ-09", "valor_del_resultado", "0.6"), "valor_del_resultado", EddErrors.WarningLevelExceeded))
    End Sub

    <Theory>
    <InlineData("A", "'A'")>
    <InlineData("A B", "'A', o 'B'")>
    <InlineData("A B C", "'A','B', o 'C'")>
    Public Sub TheTextResultCasRnListRewordsWarn025(ByVal casRn As String, ByVal listed As String)
        ' One facet per cas_rn; the expected wording quotes each, joins all but the last with a
        ' bare comma, and puts ", o " before the last.
        Dim facets As String = String.Concat(Array.ConvertAll(casRn.Split(" "c), Function(c) "<xs:enumeration value=""" & c & """ />"))
        Dim host As New Host(False, "<xs:simpleType name=""cas_rn_for_text_results""><xs:restriction base=""xs:string"">" & facets & "</xs:restriction></xs:simpleType>")
        Assert.Equal("Valor_del_resultado debe ser numérico menos cas_rn=" & listed, host.Handler.ErrorMessage(EddErrors.Warn025))
    End Sub

    <Fact>
    Public Sub ARepeatedChargeBalanceCasRnEndsTheLoadWithAMessage()
        ' Message.Show writes to standard error, so it is captured here and the real writer is
        ' restored in Finally, also when the constructor throws.
        Dim shown As New IO.StringWriter()
        Dim standardError As IO.TextWriter = Console.Error
        Console.SetError(shown)
        Dim host As Host
        Try
            ' charge_balance_cas_rn repeats 16887-00-6. The asserts expect a message naming it and
            ' the load to stop there: action_levels, given before, still applies, while
            ' cas_rn_for_text_results, given after, is not read, so Warn025 keeps its plain text.
            host = New Host(True, "<xs:simpleType name=""action_levels""><xs:restriction base=""xs:string""><xs:enumeration value=""LB_PIERINA"" zl:station=""PZ-01"" /></xs:restriction></xs:simpleType>" &
                "<xs:simpleType name=""charge_balance_cas_rn""><xs:restriction base=""xs:string""><xs:enumeration value=""16887-00-6"" zl:molecular_weight=""35.45"" zl:anion_or_cation=""anion"" /><xs:enumeration value=""16887-00-6"" zl:molecular_weight=""35.45"" zl:anion_or_cation=""anion"" /></xs:restriction></xs:simpleType>" &
                "<xs:simpleType name=""cas_rn_for_text_results""><xs:restriction base=""xs:string""><xs:enumeration value=""COLOR"" /></xs:restriction></xs:simpleType>")
        Finally
            Console.SetError(standardError)
        End Try
        Assert.Contains("16887-00-6", shown.ToString())
        Assert.True(host.Has(host.AddLab(Lab, "valor_del_resultado", "0.3"), "valor_del_resultado", EddErrors.WarningLevelExceeded))
        Assert.Equal("Valor_del_resultado debe ser numérico.", host.Handler.ErrorMessage(EddErrors.Warn025))
    End Sub

    <Fact>
    Public Sub AssigningErrIgnoresTheFormatsIgnoredCodes()
        ' Built without a Host, so only the Err assignment runs: Warn021 becomes Ignore and Err002
        ' keeps Error.
        Dim handler As New ZalriLiaHandler()
        handler.Err = New EddError()
        Assert.Equal(EddError.ErrorStatus.Ignore, handler.Err.GetStatus(EddErrors.Warn021))
        Assert.Equal(EddError.ErrorStatus.Error, handler.Err.GetStatus(EddErrors.Err002))
    End Sub

    <Fact>
    Public Sub ErrorMessageIsSpanishWithTheBaseTextForTheRest()
        Dim handler As New ZalriLiaHandler()
        ' Err2 has a Spanish text; Err65 has none, and the test expects the code's name.
        Assert.Equal("Error: Código_Estación debe existir en el envase o base de datos.", handler.ErrorMessage(EddErrors.Err2))
        Assert.Equal("Err65", handler.ErrorMessage(EddErrors.Err65))
    End Sub
End Class
