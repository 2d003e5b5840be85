' Joins the handler as the host does: the shipped format (or one with other enumerations), the
' example package, a SQLite database built with parameters, Err assigned, AddDataHandlers called.
Imports System.Globalization
Imports System.IO
Imports Microsoft.Data.Sqlite

Public Class Host
    Public ReadOnly Efd As EddFormatDefinition
    Public ReadOnly Handler As New ZalriLiaHandler()

    ''' <summary>
    ''' Rows of dt_action_level_parameter in its column order: code, param_code, fraction, matrix,
    ''' unit, warning_level as the maximum, warning_level_min. Nothing is stored as NULL, so arsenic
    ''' has no matrix and no minimum and nitrate no maximum; copper at LB_PIERINA allows 0.05 to 0.2
    ''' mg/L in WG.
    ''' </summary>
    Private Shared ReadOnly Levels As Object()() = {
        New Object() {"LB_PIERINA", "7440-50-8", "T", "WG", "mg/L", 0.2, 0.05},
        New Object() {"LB_PIERINA", "7440-38-2", "T", Nothing, "ug/L", 10.0, Nothing},
        New Object() {"LB_PIERINA", "14797-55-8", "T", "WG", "ug/L", Nothing, 100.0},
        New Object() {"LB_PIERINA", "COND_CAMPO", "N", "WG", "mS/cm", 1.2, 0.1},
        New Object() {"LB_LAG_NORTE", "7440-50-8", "T", "WG", "mg/L", 0.5, Nothing},
        New Object() {"LB_ARGENTINA", "57-12-5F_Campo", "N", Nothing, "mg/L", 0.1, Nothing},
        New Object() {"LB_ARGENTINA", "TEMP_A", "N", "WG", "C", 30.0, Nothing}}

    ''' <summary>
    ''' An empty culture name gives the invariant culture; the setting lasts past the constructor,
    ''' and since each Host sets it, a later Host with the default undoes a culture such as fr-FR.
    ''' </summary>
    Public Sub New(Optional ByVal database As Boolean = True, Optional ByVal enumTypes As String = Nothing, Optional ByVal culture As String = "")
        CultureInfo.CurrentCulture = CultureInfo.GetCultureInfo(culture)
        Dim xsd As String = Path.Combine(AppContext.BaseDirectory, "ZalriLia.xsd")
        ' With other enumerations, the schema is copied unchanged into a new temporary folder, and
        ' ZalriLia-enum.xsd is written beside it with only the given simple types, so the shipped
        ' files in the build output stay as they are.
        If enumTypes IsNot Nothing Then
            Dim folder As String = Directory.CreateTempSubdirectory().FullName
            File.Copy(xsd, Path.Combine(folder, "ZalriLia.xsd"))
            ' The zl prefix is declared so that enumeration facets can carry attributes such as
            ' zl:station or zl:molecular_weight.
            File.WriteAllText(Path.Combine(folder, "ZalriLia-enum.xsd"), "<xs:schema xmlns:xs=""http://www.w3.org/2001/XMLSchema"" xmlns:zl=""urn:zalrilia:format"">" & enumTypes & "</xs:schema>")
            xsd = Path.Combine(folder, "ZalriLia.xsd")
        End If
        Efd = New EddFormatDefinition(xsd)
        ' With database False the package gets no connection, the case of working without a
        ' database; otherwise the connection gets a new file from Create and the value 1, the
        ' facility_id that Create writes on each location and sample row.
        Efd.Package = New EddPackage(Path.Combine(AppContext.BaseDirectory, "package.xml"), If(database, New EddConnection(Create(), 1), Nothing))
        ' The assignment by itself already applies the format's ignored codes, as
        ' AssigningErrIgnoresTheFormatsIgnoredCodes shows without calling AddDataHandlers.
        Handler.Err = New EddError()
        Handler.AddDataHandlers(Efd)
    End Sub

    ''' <summary>
    ''' Each call creates a new file named by a fresh GUID in the temp folder, so two Hosts do not
    ''' share rows; only the connection string leaves the method.
    ''' </summary>
    Private Shared Function Create() As String
        Dim connectionString As String = "Data Source=" & Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".db")
        Using connection As New SqliteConnection(connectionString)
            connection.Open()
            Run(connection, "CREATE TABLE dt_action_level_parameter (action_level_code TEXT, param_code TEXT, fraction TEXT, matrix TEXT, unit TEXT, warning_level REAL, warning_level_min REAL)")
            Run(connection, "CREATE TABLE rt_unit_conversion_factor (reported_unit TEXT, target_unit TEXT, conversion_factor REAL)")
            Run(connection, "CREATE TABLE dt_location (facility_id INTEGER, sys_loc_code TEXT)")
            ' sample_date keeps seconds; a lab row sampled 45 seconds later in the same minute is
            ' expected to match it, and one a minute later to get Err32.
            Run(connection, "CREATE TABLE dt_sample (facility_id INTEGER, sys_sample_code TEXT, sample_date TEXT)")
            For Each level As Object() In Levels
                Run(connection, "INSERT INTO dt_action_level_parameter VALUES (@p0, @p1, @p2, @p3, @p4, @p5, @p6)", level)
            Next
            ' A value in reported_unit times the factor gives target_unit: 1500 uS/cm is 1.5 mS/cm
            ' and 0.05 mg/L is 50 ug/L; no row converts g/L.
            Run(connection, "INSERT INTO rt_unit_conversion_factor VALUES (@p0, @p1, @p2)", "uS/cm", "mS/cm", 0.001)
            Run(connection, "INSERT INTO rt_unit_conversion_factor VALUES (@p0, @p1, @p2)", "mg/L", "ug/L", 1000.0)
            For Each station As String In {"PZ-01", "LN-01", "AR-01"}
                Run(connection, "INSERT INTO dt_location VALUES (@p0, @p1)", 1, station)
            Next
            ' S-001 is the one sample in the database, so codes such as S-777 or S-999 are
            ' unknown.
            Run(connection, "INSERT INTO dt_sample VALUES (@p0, @p1, @p2)", 1, "S-001", "2026-11-10 08:30:00")
        End Using
        Return connectionString
    End Function

    Private Shared Sub Run(ByVal connection As SqliteConnection, ByVal sql As String, ParamArray values As Object())
        Using command As SqliteCommand = connection.CreateCommand()
            command.CommandText = sql
            For i As Integer = 0 To values.Length - 1
                command.Parameters.AddWithValue("@p" & i, If(values(i), DBNull.Value))
            Next
            command.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>Adds a row with its Line, then sets every cell in column order, as the host loads an
    ''' EDD line: the given cells (name, value, ...), the others empty.</summary>
    Public Function AddRow(ByVal section As String, ParamArray cells As Object()) As DataRow
        ' Names match columns ignoring case, and a name given twice keeps its last value, which is
        ' how AddLab's extra cells replace its defaults.
        Dim values As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
        For i As Integer = 0 To cells.Length - 1 Step 2
            ' cells must come in name and value pairs; an odd count reads past the end of the
            ' array and throws.
            values(CStr(cells(i))) = cells(i + 1)
        Next
        Dim table As DataTable = Efd.Tables(section)
        Dim row As DataRow = table.NewRow()
        ' Line counts the rows already in the table: the first row gets 2, the next 3.
        row("Line") = table.Rows.Count + 2
        table.Rows.Add(row)
        For Each column As DataColumn In table.Columns
            ' Skipped so that the loop does not overwrite Line with DBNull.
            If column.ColumnName = "Line" Then Continue For
            Dim value As Object = Nothing
            values.TryGetValue(column.ColumnName, value)
            ' Each other column is assigned, a missing one with DBNull, so a cell the test leaves
            ' out is still set, empty, in column order.
            row(column) = If(value, DBNull.Value)
        Next
        Return row
    End Function

    ''' <summary>A lab row of sample S-001, copper at PZ-01, with the given cells in place of these.</summary>
    Public Function AddLab(ByVal section As String, ParamArray extra As Object()) As DataRow
        ' Defaults: sample S-001 of type N at station PZ-01, matrix WG, total copper in mg/L,
        ' detected; they match LB_PIERINA's copper level and the database's station, sample and
        ' time.
        Dim cells As New List(Of Object) From {"Codigo_unico_muestra", "S-001", "Tipo_muestra (N/B/D)", "N", "código_de_la_estación", "PZ-01",
            "matriz_de_muestra", "WG", "fecha_hora_de_muestreo", "2026-11-10 08:30", "fecha_de_análisis", "2026-11-12 10:00",
            "nombre_de_método_anl_de_laboratorio", "SW6010", "total_o_disuelto", "T", "cas_rn", "7440-50-8", "nómbre_quimico", "Cobre",
            "unidad_de_resultado", "mg/L", "indicador_de_detección", "Y"}
        ' Extra pairs come after the defaults, so they win in AddRow's dictionary; Nothing as a
        ' value gives an empty cell.
        cells.AddRange(extra)
        Return AddRow(section, cells.ToArray())
    End Function

    ''' <summary>The codes that the cell's column error holds.</summary>
    Public Function Codes(ByVal row As DataRow, ByVal column As String) As List(Of EddErrors)
        ' A code counts only if the checks wrote it into the cell's column error text, which the
        ' handler's Err parses back into codes.
        Handler.Err.Parse(row.GetColumnError(column))
        Return Handler.Err.Codes
    End Function

    Public Function Has(ByVal row As DataRow, ByVal column As String, ByVal code As EddErrors) As Boolean
        Return Codes(row, column).Contains(code)
    End Function
End Class
