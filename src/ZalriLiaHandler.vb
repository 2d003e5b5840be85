' Wires validation onto the tables of an EDD format definition and loads the reference data those
' checks use. AddDataHandlers must run first: it caches the tables, attaches a ColumnChanged
' handler to each named table, and fills the lookup collections. Those collections come from
' database action-level tables and from enumeration facets in the schema's "-enum" includes. Each
' cell edit then reaches a Check_ method, which routes on the lowercased column name to one or
' more ERR checks; ERR37 runs first for every column. ErrorMessage turns each error code into a
' Spanish message, and the Err setter switches a fixed set of codes to Ignore whenever a new error
' object is assigned.
Imports System.Globalization
Imports System.Xml
Imports System.Xml.Schema
Imports EarthSoft.EDP
Imports EarthSoft.Common

Partial Public Class ZalriLiaHandler
    Inherits EddCustomHandler

    ''' <summary>
    ''' Holds the definition passed to AddDataHandlers, so handlers can look up tables by name after
    ''' setup.
    ''' </summary>
    Dim _Efd As EddFormatDefinition
    ''' <summary>
    ''' These four tables are cached in fields when handlers are attached; the other tables are only
    ''' fetched by name at that moment.
    ''' </summary>
    Dim Resultados_de_Laboratorio As DataTable
    Dim Resultados_de_Laboratorio_X As DataTable
    Dim Pierina As DataTable
    Dim Lag_Norte As DataTable

    ''' <summary>
    ''' Gets "dt_action_level_parameter" and "rt_unit_conversion_factor" only when the package has a
    ''' connection; otherwise it stays an empty DataSet.
    ''' </summary>
    Dim ds_ActionLevels As DataSet = New DataSet
    ''' <summary>
    ''' One entry per non-blank "action_levels" facet, in schema order; repeated values are not
    ''' merged.
    ''' </summary>
    Dim actionLevelsList As New List(Of ZalriLiaHandler.ActionLevel)
    ''' <summary>
    ''' Keys are trimmed, uppercased CAS numbers, and values are molecular weights rounded by CInt;
    ''' for example, "7782-50-5" with weight 35.45 is stored as 35.
    ''' </summary>
    Dim Anions As New Dictionary(Of String, Integer)
    Dim Cations As New Dictionary(Of String, Integer)
    ''' <summary>
    ''' Every value is exactly "METAL" or "NUTRIENT"; a facet with any other kind is never stored.
    ''' </summary>
    Dim HoldingTimesCasRn As New Dictionary(Of String, String)
    ''' <summary>
    ''' Trimmed, uppercased CAS numbers with no duplicates, kept in schema order so the Warn025 text
    ''' lists them in that order.
    ''' </summary>
    Dim textResults As New List(Of String)
    ''' <summary>
    ''' Default text for Warn025, kept when the schema has no "cas_rn_for_text_results" type or that
    ''' type has no usable values.
    ''' </summary>
    Dim Err25_Message As String = "Valor_del_resultado debe ser numérico."
    ''' <summary>
    ''' The three sample types that the Warn027 message names; "DL" is also in
    ''' SampleType_Not_In_Database.
    ''' </summary>
    Dim SampleType_For_Err27 As New List(Of String)
    Dim _dbLocations As New List(Of String)
    Dim _dbSamples As New Dictionary(Of String, Object)
    Dim SampleType_Not_In_Database As New List(Of String)
    ''' <summary>
    ''' Eleven TypeCodes covering Byte, SByte, the signed and unsigned 16/32/64-bit integers,
    ''' Single, Double and Decimal; String, Boolean and DateTime are not in it.
    ''' </summary>
    Dim numericTypes As New List(Of TypeCode)
    ''' <summary>
    ''' Both separators are read once when the instance is built, so a culture change after
    ''' construction is not reflected.
    ''' </summary>
    Dim decimalSep As String = CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator
    Dim thousandSep As String = CultureInfo.CurrentCulture.NumberFormat.NumberGroupSeparator

    ''' <summary>
    ''' Fills only the fixed lists; tables and schema data stay empty until AddDataHandlers runs.
    ''' </summary>
    Public Sub New()
        numericTypes.Add(TypeCode.Double)
        numericTypes.Add(TypeCode.Decimal)
        numericTypes.Add(TypeCode.Int16)
        numericTypes.Add(TypeCode.Int32)
        numericTypes.Add(TypeCode.Int64)
        numericTypes.Add(TypeCode.Single)
        numericTypes.Add(TypeCode.UInt16)
        numericTypes.Add(TypeCode.UInt32)
        numericTypes.Add(TypeCode.UInt64)
        numericTypes.Add(TypeCode.Byte)
        numericTypes.Add(TypeCode.SByte)
        SampleType_For_Err27.Add("DC")
        SampleType_For_Err27.Add("DL")
        SampleType_For_Err27.Add("T")
        SampleType_Not_In_Database.Add("BL")
        SampleType_Not_In_Database.Add("DL")
        SampleType_Not_In_Database.Add("CL")
        SampleType_Not_In_Database.Add("SL")
    End Sub

    ''' <summary>
    ''' Handlers are attached before the Try, so they stay in place even when loading action levels
    ''' or parsing the schema throws.
    ''' </summary>
    Public Overrides Sub AddDataHandlers(ByRef Efd As EddFormatDefinition)
        _Efd = Efd
        Resultados_de_Laboratorio = Efd.Tables("Resultados_de_Laboratorio")
        Resultados_de_Laboratorio_X = Efd.Tables("Resultados_de_Laboratorio_X")
        Pierina = Efd.Tables("Pierina")
        Lag_Norte = Efd.Tables("Lag_Norte")
        ' Both result tables share one handler, so any change to the checks in
        ' Check_Resultados_de_Laboratorio applies to both.
        AddHandler Resultados_de_Laboratorio.ColumnChanged, AddressOf Check_Resultados_de_Laboratorio
        AddHandler Resultados_de_Laboratorio_X.ColumnChanged, AddressOf Check_Resultados_de_Laboratorio
        AddHandler _Efd.Tables("Estaciónes").ColumnChanged, AddressOf Check_Estaciónes
        AddHandler _Efd.Tables("Argentina").ColumnChanged, AddressOf Check_Argentina
        AddHandler Pierina.ColumnChanged, AddressOf Check_Pierina
        AddHandler Lag_Norte.ColumnChanged, AddressOf Check_Lag_Norte

        AddHandler _Efd.Tables("Met1").ColumnChanged, AddressOf Check_Met1
        AddHandler _Efd.Tables("CR10X").ColumnChanged, AddressOf Check_CR10X
        AddHandler _Efd.Tables("Pascua").ColumnChanged, AddressOf Check_Pascua
        AddHandler _Efd.Tables("Lama_Multiparametro").ColumnChanged, AddressOf Check_Lama_Multiparametro
        AddHandler _Efd.Tables("Lama_Multiparam2").ColumnChanged, AddressOf Check_Lama_Multiparam2
        AddHandler _Efd.Tables("Datos_de_Estación").ColumnChanged, AddressOf Check_Datos_de_Estación
        AddHandler _Efd.Tables("Purgado_pozos").ColumnChanged, AddressOf Check_Purgado_pozos
        AddHandler _Efd.Tables("Lama_Meteorologia").ColumnChanged, AddressOf Check_Lama_Meteorologia
        AddHandler _Efd.Tables("Lag_N_Micromet").ColumnChanged, AddressOf Check_Lag_N_Micromet
        AddHandler _Efd.Tables("Niveles_de_Agua").ColumnChanged, AddressOf Check_Niveles_de_Agua
        AddHandler _Efd.Tables("Resultados_de_Pierina_Historico").ColumnChanged, AddressOf Check_Resultados_de_Pierina_Historico
        ' One Try covers the database fills and all schema parsing; the first exception stops
        ' every later facet and include from loading.
        Try
            ' Without a connection the database fills are skipped, but the schema enumerations
            ' below are still read.
            If Not Efd.Package.Connection Is Nothing Then
                Efd.Package.Connection.UseAlternateDecimalSeparator = True
                Efd.Package.Connection.Fill(ds_ActionLevels, "dt_action_level_parameter", "select * from dt_action_level_parameter")
                Efd.Package.Connection.Fill(ds_ActionLevels, "rt_unit_conversion_factor", "select * from rt_unit_conversion_factor")
            End If

            ' Only includes whose location contains "-enum", in any case, are read; each item in
            ' them is treated as a named simple type.
            For Each includeObject As XmlSchemaObject In Efd.Schema.Includes
                Dim include As XmlSchemaInclude = DirectCast(includeObject, XmlSchemaInclude)
                If include.SchemaLocation.ToLower().Contains("-enum") Then
                    For Each item As XmlSchemaObject In include.Schema.Items
                        Dim typeName As String = DirectCast(item, XmlSchemaSimpleType).Name
                        ' "action_levels" is matched case-sensitively, while the other three type
                        ' names are lowercased before comparison.
                        If typeName = "action_levels" Then
                            For Each facet As XmlSchemaObject In CType(CType(item, XmlSchemaSimpleType).Content, XmlSchemaSimpleTypeRestriction).Facets
                                If TypeOf facet Is XmlSchemaEnumerationFacet Then
                                    Dim action_level As String = CType(facet, XmlSchemaEnumerationFacet).Value.Trim()
                                    ' A facet whose value is blank after trimming is skipped, so
                                    ' no ActionLevel with an empty name is added.
                                    If Not action_level.Length = 0 Then
                                        Dim alevel As New ActionLevel(action_level)
                                        Dim loc As String = String.Empty
                                        ' The first extra attribute is taken as the location,
                                        ' whatever its name. A facet with none has no location.
                                        If CType(facet, XmlSchemaEnumerationFacet).UnhandledAttributes IsNot Nothing AndAlso CType(facet, XmlSchemaEnumerationFacet).UnhandledAttributes.Length > 0 Then
                                            loc = CType(facet, XmlSchemaEnumerationFacet).UnhandledAttributes(0).Value.Trim()
                                            If loc.Length > 0 Then
                                                alevel.Location = loc
                                            End If
                                        End If
                                        ' Added whether or not a location was found; a location
                                        ' that is blank after trimming leaves Location unset.
                                        actionLevelsList.Add(alevel)
                                    End If
                                End If
                            Next
                        ElseIf typeName.ToLower() = "charge_balance_cas_rn" Then
                            For Each facet As XmlSchemaObject In CType(CType(item, XmlSchemaSimpleType).Content, XmlSchemaSimpleTypeRestriction).Facets
                                If TypeOf facet Is XmlSchemaEnumerationFacet Then
                                    Dim kind As String = String.Empty
                                    Dim MolWeight As Double = 0
                                    Dim cas_rn = CType(facet, XmlSchemaEnumerationFacet).Value.Trim().ToUpper()
                                    ' Blank CAS values are skipped before their attributes are
                                    ' read.
                                    If cas_rn.Length = 0 Then Continue For
                                    ' A facet with no extra attributes yields an empty array, so
                                    ' kind stays empty and the Select Case below ignores the
                                    ' facet.
                                    For Each att As XmlAttribute In If(CType(facet, XmlSchemaEnumerationFacet).UnhandledAttributes, New XmlAttribute() {})
                                        Dim localname = att.LocalName.ToLower()
                                        ' Attribute names are compared in lowercase, so
                                        ' "Molecular_Weight" also matches; a missing weight leaves
                                        ' 0.
                                        If localname = "molecular_weight" Then
                                            ' The schema writes the weight with a dot, whatever
                                            ' the current culture.
                                            MolWeight = Double.Parse(att.Value, CultureInfo.InvariantCulture)
                                        ElseIf localname = "anion_or_cation" Then
                                            kind = att.Value
                                        End If
                                    Next
                                    ' Kind is compared in lowercase; any value other than anion or
                                    ' cation drops the facet. A CAS number already in the
                                    ' dictionary makes Add throw, which ends parsing through the
                                    ' Catch.
                                    Select Case kind.ToLower()
                                        Case "anion"
                                            ' CInt rounds half to even, so a weight of 62.5
                                            ' becomes 62 and 96.06 becomes 96.
                                            Anions.Add(cas_rn, CInt(MolWeight))
                                        Case "cation"
                                            Cations.Add(cas_rn, CInt(MolWeight))
                                    End Select
                                End If
                            Next
                        ElseIf typeName.ToLower() = "holding_times_cas_rn" Then
                            For Each facet As XmlSchemaObject In CType(CType(item, XmlSchemaSimpleType).Content, XmlSchemaSimpleTypeRestriction).Facets
                                If TypeOf facet Is XmlSchemaEnumerationFacet Then
                                    Dim kind As String = String.Empty
                                    Dim cas_rn = CType(facet, XmlSchemaEnumerationFacet).Value.Trim().ToUpper()
                                    If cas_rn.Length = 0 Then Continue For
                                    For Each att As XmlAttribute In If(CType(facet, XmlSchemaEnumerationFacet).UnhandledAttributes, New XmlAttribute() {})
                                        ' Only "metal_or_nutrient" is read; a facet without it is
                                        ' not stored.
                                        If att.LocalName.ToLower() = "metal_or_nutrient" Then
                                            kind = att.Value
                                        End If
                                    Next
                                    Select Case kind.ToLower()
                                        Case "metal"
                                            ' The stored kind is normalized to uppercase whatever
                                            ' case the schema used; a repeated CAS number throws
                                            ' on Add.
                                            HoldingTimesCasRn.Add(cas_rn, "METAL")
                                        Case "nutrient"
                                            HoldingTimesCasRn.Add(cas_rn, "NUTRIENT")
                                    End Select
                                End If
                            Next
                        ElseIf typeName.ToLower() = "cas_rn_for_text_results" Then
                            For Each facet As XmlSchemaObject In CType(CType(item, XmlSchemaSimpleType).Content, XmlSchemaSimpleTypeRestriction).Facets
                                If TypeOf facet Is XmlSchemaEnumerationFacet Then
                                    Dim cas_rn = CType(facet, XmlSchemaEnumerationFacet).Value.Trim().ToUpper()
                                    ' Contains keeps the list free of repeats, so a CAS number
                                    ' repeated in the schema appears once in the message.
                                    If cas_rn.Length > 0 AndAlso Not textResults.Contains(cas_rn) Then
                                        textResults.Add(cas_rn)
                                    End If
                                End If
                            Next
                            ' With values A, B and C the loop builds "...cas_rn='A','B', o 'C'";
                            ' with one value just "'A'", and with two "'A', o 'B'".
                            If textResults.Count > 0 Then
                                Err25_Message = "Valor_del_resultado debe ser numérico menos cas_rn="
                                For i As Integer = 0 To textResults.Count - 1
                                    If i = 0 Then
                                        Err25_Message &= String.Format("'{0}'", textResults(i))
                                    ElseIf i = textResults.Count - 1 Then
                                        Err25_Message &= String.Format(", o '{0}'", textResults(i))
                                    Else
                                        Err25_Message &= String.Format(",'{0}'", textResults(i))
                                    End If
                                Next
                            Else
                                Err25_Message = "Valor_del_resultado debe ser numérico."
                            End If
                        End If
                    Next
                End If
            Next

        Catch ex As Exception
            ' Any parse or fill error is shown to the user, and the collections keep whatever was
            ' loaded up to that point.
            Message.Show(ex)

        End Try
    End Sub
    ''' <summary>
    ''' Each assignment of a new EddError resets the listed codes to Ignore, so those checks never
    ''' surface for this format.
    ''' </summary>
    Public Overrides Property Err() As EddError
        Get
            Return MyBase.Err
        End Get
        Set(ByVal value As EddError)
            _Err = value
            ' Err070 and fourteen warnings are silenced, including Warn010 and Warn012, the
            ' temperature and pressure range warnings named in ErrorMessage.
            _Err.SetStatus(EddErrors.Err070, EddError.ErrorStatus.Ignore)
            _Err.SetStatus(EddErrors.Warn003, EddError.ErrorStatus.Ignore)
            _Err.SetStatus(EddErrors.Warn004, EddError.ErrorStatus.Ignore)
            _Err.SetStatus(EddErrors.Warn005, EddError.ErrorStatus.Ignore)
            _Err.SetStatus(EddErrors.Warn006, EddError.ErrorStatus.Ignore)
            _Err.SetStatus(EddErrors.Warn007, EddError.ErrorStatus.Ignore)
            _Err.SetStatus(EddErrors.Warn010, EddError.ErrorStatus.Ignore)
            _Err.SetStatus(EddErrors.Warn012, EddError.ErrorStatus.Ignore)
            _Err.SetStatus(EddErrors.Warn017, EddError.ErrorStatus.Ignore)
            _Err.SetStatus(EddErrors.Warn018, EddError.ErrorStatus.Ignore)
            _Err.SetStatus(EddErrors.Warn021, EddError.ErrorStatus.Ignore)
            _Err.SetStatus(EddErrors.Warn024, EddError.ErrorStatus.Ignore)
            _Err.SetStatus(EddErrors.Warn030, EddError.ErrorStatus.Ignore)
            _Err.SetStatus(EddErrors.Warn032, EddError.ErrorStatus.Ignore)
            _Err.SetStatus(EddErrors.Warn035, EddError.ErrorStatus.Ignore)
        End Set
    End Property
    ''' <summary>
    ''' Codes not listed fall through to the base class text; Warn036 is the only message here with
    ''' no Error or Advertencia prefix.
    ''' </summary>
    Public Overrides Function ErrorMessage(ByVal err As EddErrors) As String
        Select Case err
            Case EddErrors.Err001
                Return "Error: Se requier el código de muestra de origen cuando el código de muestra es = BD, FD, FR, FS, LR, MS, SD, or MSD. (1)"
            Case EddErrors.Err002
                Return "Error: Código_Estación debe existir en el envase o base de datos."
            Case EddErrors.Warn003
                Return "QC Advertencia: Si Tipo_muestra (N/B/D) = 'BL', y luego Indicador_De_Detección debe ser 'N'."
            Case EddErrors.Warn004
                Return "QC Advertencia: Si Tipo_muestra (N/B/D) = 'DL' o 'DC', y luego la diferencia porcentual relativa (RPD) debe ser inferior al 15%. RPD = (|(resultado muestra - resultado duplicado)| / (resultado muestra + duplicado resultado)) * 100"
            Case EddErrors.Warn005
                Return "QC Advertencia: Si dos muestras con la misma cas_rn existe, entonces el resultado disuelto debe ser inferior o igual al resultado total."
            Case EddErrors.Warn006
                Return "QC Advertencia: La diferencia de cationes y aniones concentraciones deben estar dentro del rango aceptable. Rangos aceptables son (aniones Suma = Diferencia): 3,0-10,0 = +-2%, 10,0-800 = +-5%."
            Case EddErrors.Warn007
                Return "QC Advertencia: Para los metales, fecha_de_análisis - fecha_hora_de_muestreo debe ser <= 180 días. Bacteriológicos y de nutrientes, fecha_de_análisis - fecha_hora_de_muestreo debe ser <= 36 horas."
            Case EddErrors.Err008
                Return "Error: La velocidad del viento debe ser >= 0."
            Case EddErrors.Err009
                Return "Error: La dirección del viento debe ser >= 0 y <= 360."
            Case EddErrors.Warn010
                Return "Advertencia: la temperatura del aire debe ser >= -10 y <= 40"
            Case EddErrors.Err011
                Return "Error: La humedad relativa debe ser >= 0 y <= 100."
            Case EddErrors.Warn012
                Return "Advertencia: La presión barométrica debe ser >= 400 y <= 760."
            Case EddErrors.Err013
                Return "Error: Lluvia debe ser> = 0."
            Case EddErrors.Err014
                Return "Error: Lluvia acumulada debe ser >= 0."
            Case EddErrors.Err015
                Return "Error: Velocidad máxima del viento debe ser >= 0."
            Case EddErrors.Err016
                Return "Error: Min velocidad del viento debe ser >= 0."
            Case EddErrors.Warn017
                Return "Advertencia: la temperatura máxima del aire debe ser <= 40."
            Case EddErrors.Warn018
                Return "Advertencia: la temperatura del aire mínima debe ser >= -10."
            Case EddErrors.Warn021
                Return "Advertencia: El resultado está fuera del rango de línea base para este parámetro."
            Case EddErrors.Err022
                Return "Error: pH_CAMPO debe estar entre 0 y 14."
            Case EddErrors.Warn024
                Return "Advertencia: Cas_rn y nómbre_quimico deben coincidir."
            Case EddErrors.Warn025
                ' Returns the text built during schema parsing, so the list of exempt CAS numbers
                ' reflects the loaded schema; before AddDataHandlers runs, it is the default.
                Return Err25_Message
            Case EddErrors.Err026
                Return "Error: Si Tipo_muestra (N/B/D)='DC', el campo Codigo_madre_muestra debería ser poblado"
            Case EddErrors.Warn027
                Return "Error: Si Tipo_muestra (N/B/D)='DL', 'DC' o 'T', el campo Codigo_madre_muestra debería ser poblado"
            Case EddErrors.Err028
                Return "Error: Si indicador_de_detección='N', el campo límite_de_detección debería ser poblado"
            Case EddErrors.Err029
                Return "Error: Si Tipo_de_Muestra='DC' el campo ID_de_muestra_de_origin debería ser poblado"
            Case EddErrors.Warn030
                Return "Advertencia: La muestra ya debería estar en el base de datos"
            Case EddErrors.Err031
                Return "Error: La fecha no puede ser en el futuro."
            Case EddErrors.Warn032
                Return "Advertecia: la fecha_de_muestra debe ser igual a la existente en la base de datos"
            Case EddErrors.Err033
                Return "Error: Fecha_de_analisis no puede ser menor que la fecha_de_muestreo"
            Case EddErrors.Err034
                Return "Error: Si indicador_de_detección=Y y el comentario es nulo entonces  se necesita valor_del_resultado"
            Case EddErrors.Warn035
                Return "Advertencia: Si indicador_de_detección=Y y el resultado es nulo y si ademas hay un comentario entonces debera revisarlo"
            Case EddErrors.Warn036
                Return "Separador de miles y el separador decimal puede estar en una posición incorrecta."
            Case Else
                Return MyBase.ErrorMessage(err)
        End Select
    End Function
    Public Sub RowChanged(ByVal sender As Object, ByVal e As DataRowChangeEventArgs)
    End Sub
    ''' <summary>
    ''' ERR37 runs before the column switch, so it fires for every column, including ones with no
    ''' case below.
    ''' </summary>
    Private Sub Check_Resultados_de_Laboratorio(ByVal sender As Object, ByVal e As DataColumnChangeEventArgs)
        ERR37(e)

        ' Names are lowercased but accents and spaces must match exactly; "tipo_muestra (n/b/d)"
        ' matches only with that single space and the parentheses.
        Select Case e.Column.ColumnName.ToLower
            Case "cas_rn"
                ERR02(e)
                ERR04(e)
                ERR05(e)
                ERR07(e)
                ERR24(e)
                ERR25(e)
            ' Changing the station code triggers only ERR21, even though other checks cover this
            ' table's rows.
            Case "código_de_la_estación"
                ERR21(e)
            Case "codigo_unico_muestra"
                ' ERR04 is repeated under eight of the columns below, so editing any field it
                ' depends on runs it again.
                ERR04(e)
                ERR31(e)
                ERR32(e)
            Case "codigo_madre_muestra"
                ERR04(e)
                ERR27(e)
            Case "comentarios"
                ERR36(e)
            Case "fecha_de_análisis"
                ERR07(e)
                ERR33(e)
                ERR34(e)
            Case "fecha_hora_de_muestreo"
                ERR07(e)
                ERR33(e)
                ERR32(e)
                ERR34(e)
            Case "fecha_de_recibir"
                ERR33(e)
            Case "indicador_de_detección"
                ERR02(e)
                ERR03(e)
                ERR29(e)
                ERR36(e)
            Case "límite_de_detección"
                ERR29(e)
            Case "nombre_de_método_anl_de_laboratorio"
                ERR04(e)
            Case "nómbre_quimico"
                ERR24(e)
            Case "matriz_de_muestra"
                ERR02(e)
            Case "tipo_muestra (n/b/d)" 'HASmultiple checks
                ERR03(e)
                ERR04(e)
                ERR05(e)
                ERR27(e)
                ERR31(e)
                ERR32(e)
            Case "total_o_disuelto"
                ERR02(e)
                ERR04(e)
                ERR05(e)
            Case "unidad_de_resultado"
                ERR02(e)
                ERR04(e)
                ERR05(e)
            ' The result value sets off the most checks here, five of them, so this case carries
            ' the most cost per edit.
            Case "valor_del_resultado"
                ERR02(e)
                ERR04(e)
                ERR05(e)
                ERR25(e)
                ERR36(e)
        End Select
    End Sub
    ''' <summary>
    ''' Only ERR37 and, for the station code, ERR21 run for this historical table.
    ''' </summary>
    Private Sub Check_Resultados_de_Pierina_Historico(ByVal sender As Object, ByVal e As DataColumnChangeEventArgs)
        ERR37(e)
        Select Case e.Column.ColumnName.ToLower
            Case "cas_rn"
            Case "código_de_la_estación"
                ERR21(e)
            Case "codigo_unico_muestra"

            Case "codigo_madre_muestra"

            Case "comentarios"

            Case "fecha_de_análisis"

            Case "fecha_hora_de_muestreo"

            Case "fecha_de_recibir"

            Case "indicador_de_detección"

            Case "límite_de_detección"

            Case "nombre_de_método_anl_de_laboratorio"

            Case "nómbre_quimico"

            Case "matriz_de_muestra"

            Case "tipo_muestra (n/b/d)" 'HASmultiple checks

            Case "total_o_disuelto"

            Case "unidad_de_resultado"

            Case "valor_del_resultado"

        End Select
    End Sub
    ''' <summary>
    ''' Water-level rows get only the generic ERR37 check and the station-code check.
    ''' </summary>
    Private Sub Check_Niveles_de_Agua(ByVal sender As Object, ByVal e As DataColumnChangeEventArgs)
        ERR37(e)
        Select Case e.Column.ColumnName.ToLower
            Case "código_de_la_estación"
                ERR21(e)
        End Select
    End Sub
    ''' <summary>
    ''' The short column names route one-to-one to ERR08 through ERR13; the error codes Err008 to
    ''' Err013 in ErrorMessage cover wind speed, wind direction, air temperature, humidity, pressure
    ''' and rain.
    ''' </summary>
    Public Sub Check_Met1(ByVal sender As Object, ByVal e As DataColumnChangeEventArgs)
        ERR37(e)
        Select Case e.Column.ColumnName.ToLower
            Case "código_de_la_estación"
                ERR21(e)
            ' The date column goes to the same ERR33 used for the laboratory date columns.
            Case "fecha"
                ERR33(e)
            Case "ws"
                ERR08(e)
            Case "wd"
                ERR09(e)
            Case "at"
                ERR10(e)
            Case "rh"
                ERR11(e)
            Case "bp"
                ERR12(e)
            Case "rn"
                ERR13(e)
        End Select
    End Sub
#Region "ValidationMethods"
    ''' <summary>
    ''' These are instance fields, so their contents carry across every ColumnChanged event on every
    ''' table this one handler instance serves.
    ''' </summary>
    Dim DuplicateSample As New List(Of Integer)
    Dim UpdateCells_ERR04 As Boolean = False
    Dim TotalAndDissolved As New List(Of Integer)
    Dim UpdateCells_ERR05 As Boolean = False
    Dim AnionAndCationRows As New Dictionary(Of Integer, DataRow)
    Dim UpdateCells_ERR06 As Boolean = False
#End Region
End Class
