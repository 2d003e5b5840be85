Imports EarthSoft.EDP
Imports System.Data
Imports System.Collections.Generic

Partial Public Class ZalriLiaHandler
    Inherits EddCustomHandler

    ' Agrega un error cuando el valor mínimo de aire a los 10m de profundidad es menor a -10 grados centígrados 
    Private Sub ERR18(ByVal e As System.Data.DataColumnChangeEventArgs)
        Dim row As DataRow = e.Row
        Dim value As Double
        If Not row.IsNull("ATMin") Then
            If Double.TryParse(row.Item("ATMin").ToString, value) AndAlso value < -10 Then
                Err.Parse(e.Row.GetColumnError(e.Row.Table.Columns("ATMin")))
                ' si no tiene agregado algún error, agrega error 
                If Not Err.HasErrors(Err.ToString) Then
                    ' si el error es diferente agrega error 
                    AddError(e.Row, e.Row.Table.Columns("ATMin"), EddErrors.Err18)
                Else
                    RemoveError(e.Row, e.Row.Table.Columns("ATMin"), EddErrors.Err18)
                End If
            Else
                RemoveError(e.Row, e.Row.Table.Columns("ATMin"), EddErrors.Err18)
            End If
        Else
            RemoveError(e.Row, e.Row.Table.Columns("ATMin"), EddErrors.Err18)
        End If
    End Sub

    ' Locations en la base: existentes o nuevos que ya fueron validados

    ''' <summary>
    ''' Works on whichever column raised the event and reports EddErrors.Err2. Only locations found
    ''' by the database query are added to _dbLocations, so a missing one is queried again for each
    ''' row.
    ''' </summary>
    Private Sub ERR21(ByVal e As System.Data.DataColumnChangeEventArgs)
        Dim row As DataRow = e.Row
        If Not _Efd.package.Connection Is Nothing AndAlso Not row.IsNull(e.Column.ColumnName) Then
            Dim LocationId As String = row.Item(e.Column.ColumnName).ToString
            Dim facid As Integer = _Efd.package.Connection.FacilityId
            If _dbLocations.Contains(LocationId) Then
                RemoveError(e.Row, e.Column, EddErrors.Err2)
                Exit Sub
            Else
                Dim datasetAux As DataSet
                ' Single quotes are doubled so a value such as O'Brien stays one string literal in
                ' the filter and in the query.
                Dim packageRows() As DataRow = _Efd.Package.Tables("dt_location").Select(String.Format("facility_id={0} and sys_loc_code='{1}'", facid, LocationId.Replace("'", "''")))
                ' A match in the package table clears the error but does not end the check; the
                ' database query below still runs and its result sets the final state.
                If (packageRows.Length > 0) Then
                    RemoveError(e.Row, e.Column, EddErrors.Err2)
                End If
                Dim query As String = String.Format("select * from dt_location where facility_id = {1} and sys_loc_code = '{0}'", LocationId.Replace("'", "''"), facid)
                datasetAux = New DataSet
                _Efd.package.Connection.Fill(datasetAux, "location", query)
                If datasetAux.Tables("location").Rows.Count > 0 Then
                    RemoveError(e.Row, e.Column, EddErrors.Err2)
                    ' se agrega para no buscarla para la proxima fila
                    _dbLocations.Add(LocationId)
                Else
                    AddError(e.Row, e.Column, EddErrors.Err2)
                End If
            End If
        End If
    End Sub

    ' Valida que el valor de ph en campo este en  el rango 0-14 
    Friend Sub ERR22(ByVal e As System.Data.DataColumnChangeEventArgs)
        Dim row As DataRow = e.Row
        Dim value As Double
        If Not row.IsNull("pH_CAMPO") Then
            If Double.TryParse(row.Item("pH_CAMPO").ToString, value) AndAlso (value < 0 OrElse value > 14) Then
                AddError(e.Row, e.Row.Table.Columns("pH_CAMPO"), EddErrors.Err22)
            Else
                RemoveError(e.Row, e.Row.Table.Columns("pH_CAMPO"), EddErrors.Err22)
            End If
        Else
            RemoveError(e.Row, e.Row.Table.Columns("pH_CAMPO"), EddErrors.Err22)
        End If
    End Sub

    ' Error 24: nombre quimico asociado a número de registro de resumen  químico 
    Private Sub ERR24(ByVal e As System.Data.DataColumnChangeEventArgs)
        Dim row As DataRow = e.Row
        If Not row.IsNull("cas_rn") AndAlso Not row.IsNull("nómbre_quimico") AndAlso _Efd.Package.Tables.Contains("rt_analyte") Then
            If _Efd.Package.Tables("rt_analyte").Select(String.Format("cas_rn='{0}' and chemical_name='{1}'", row.Item("cas_rn").ToString.Replace("'", "''"), row.Item("nómbre_quimico").ToString.Replace("'", "''"))).Length > 0 Then
                RemoveError(e.Row, e.Row.Table.Columns("nómbre_quimico"), EddErrors.Err24)
            Else
                'si no tiene agregado algún error, agrega error 
                Err.Parse(e.Row.GetColumnError(e.Row.Table.Columns("nómbre_quimico")))
                If Not Err.HasErrors(Err.ToString) Then
                    ' si el error es diferente agrega error 
                    AddError(e.Row, e.Row.Table.Columns("nómbre_quimico"), EddErrors.Err24)
                Else
                    RemoveError(e.Row, e.Row.Table.Columns("nómbre_quimico"), EddErrors.Err24)
                End If
            End If
        Else
            RemoveError(e.Row, e.Row.Table.Columns("nómbre_quimico"), EddErrors.Err24)
        End If
    End Sub

    ''' <summary>
    ''' A non-numeric value is allowed when the upper-cased cas_rn is in textResults, so entries
    ''' there must be upper case. An empty value clears the error.
    ''' </summary>
    Friend Sub ERR25(ByVal e As System.Data.DataColumnChangeEventArgs)

        Dim row As DataRow = e.Row
        Dim value As Double

        ' si el valor del resultado no esta vacío 
        If Not row.IsNull("valor_del_resultado") Then
            ' si el valor del resultado no es un double debe ponerse de toda formas error
            If Not row.IsNull("valor_del_resultado") AndAlso Double.TryParse(row.Item("valor_del_resultado").ToString, value) Then
                RemoveError(e.Row, e.Row.Table.Columns("valor_del_resultado"), EddErrors.Err25)
            ElseIf Not row.IsNull("cas_rn") AndAlso textResults.Contains(row.Item("cas_rn").ToString.ToUpper) Then
                RemoveError(e.Row, e.Row.Table.Columns("valor_del_resultado"), EddErrors.Err25)
            Else
                AddError(e.Row, e.Row.Table.Columns("valor_del_resultado"), EddErrors.Err25)
            End If
        Else
            ' si el valor del resultado esta vacío, se quita el error. Se hace de esta forma, porque si tiene 
            ' menos caracteres que el mínimo también se marca erroneamente el error 
            RemoveError(e.Row, e.Row.Table.Columns("valor_del_resultado"), EddErrors.Err25)

        End If

    End Sub

    ''' <summary>
    ''' Only type "DC" needs a parent sample here; ERR27 covers the types in SampleType_For_Err27 on
    ''' the same column with a separate error.
    ''' </summary>
    Friend Sub ERR26(ByVal e As System.Data.DataColumnChangeEventArgs)
        Dim row As DataRow = e.Row
        If row.IsNull("Codigo_madre_muestra") AndAlso row.Item("Tipo_muestra (N/B/D)").ToString.ToUpper = "DC" Then
            AddError(e.Row, e.Row.Table.Columns("Codigo_madre_muestra"), EddErrors.Err26)
        Else
            RemoveError(e.Row, e.Row.Table.Columns("Codigo_madre_muestra"), EddErrors.Err26)
        End If
    End Sub

    Friend Sub ERR27(ByVal e As System.Data.DataColumnChangeEventArgs)
        Dim row As DataRow = e.Row
        If row.IsNull("Codigo_madre_muestra") AndAlso SampleType_For_Err27.Contains(row.Item("Tipo_muestra (N/B/D)").ToString.ToUpper) Then
            AddError(e.Row, e.Row.Table.Columns("Codigo_madre_muestra"), EddErrors.Err27)
        Else
            RemoveError(e.Row, e.Row.Table.Columns("Codigo_madre_muestra"), EddErrors.Err27)
        End If
    End Sub

    ' Error 65: debe existir la muestra madre en el archivo
    ' se utiliza con distintos tipos de muestra
    Friend Sub ERR28(ByVal e As System.Data.DataColumnChangeEventArgs, ByVal sampleCodeName As String, ByVal parentSampleName As String)
        Dim row As DataRow = e.Row
        If Not (row.IsNull(parentSampleName)) Then
            Dim foundRows() As DataRow
            foundRows = e.Row.Table.Select(String.Format("{0}='{1}'", sampleCodeName, row(parentSampleName).ToString.Replace("'", "''")))
            If foundRows.Length = 0 Then
                AddError(e.Row, e.Row.Table.Columns(parentSampleName), EddErrors.Err65)
            Else
                RemoveError(e.Row, e.Row.Table.Columns(parentSampleName), EddErrors.Err65)
            End If
        Else
            RemoveError(e.Row, e.Row.Table.Columns(parentSampleName), EddErrors.Err65)
        End If
    End Sub


    ''' <summary>
    ''' Reports EddErrors.Err28 when the detection flag is "N", in any case, and no detection limit
    ''' is given.
    ''' </summary>
    Private Sub ERR29(ByVal e As System.Data.DataColumnChangeEventArgs)
        Dim row As DataRow = e.Row
        If row.Item("indicador_de_detección").ToString.ToUpper = "N" AndAlso row.IsNull("límite_de_detección") Then
            AddError(e.Row, e.Row.Table.Columns("límite_de_detección"), EddErrors.Err28)
        Else
            RemoveError(e.Row, e.Row.Table.Columns("límite_de_detección"), EddErrors.Err28)
        End If
    End Sub

    ' Error 29: debe existir el ID de muestra de origen en el archivo
    Friend Sub ERR30(ByVal e As System.Data.DataColumnChangeEventArgs)

        Dim row As DataRow = e.Row
        If row.IsNull("ID_de_muestra_de_origen") AndAlso row.Item("Tipo_de_Muestra").ToString.ToUpper = "DC" Then
            'si no tiene agregado algún error, agrega error 
            Err.Parse(e.Row.GetColumnError(e.Row.Table.Columns("ID_de_muestra_de_origen")))
            If Not Err.HasErrors(Err.ToString) Then
                ' si el error es diferente agrega error 
                AddError(e.Row, e.Row.Table.Columns("ID_de_muestra_de_origen"), EddErrors.Err29)
            Else
                RemoveError(e.Row, e.Row.Table.Columns("ID_de_muestra_de_origen"), EddErrors.Err29)
            End If
        Else
            RemoveError(e.Row, e.Row.Table.Columns("ID_de_muestra_de_origen"), EddErrors.Err29)
        End If
    End Sub


    ' Samples en la base: existentes o nuevas que ya fueron validadas

    ''' <summary>
    ''' Types listed in SampleType_Not_In_Database skip the lookup and end with the error cleared,
    ''' as do rows without a connection or sample code. Only samples found in the database are
    ''' cached, so a missing code is queried again on each check. This check reports
    ''' EddErrors.Err30.
    ''' </summary>
    Private Sub ERR31(ByVal e As System.Data.DataColumnChangeEventArgs)
        Dim row As DataRow = e.Row
        If Not _Efd.package.Connection Is Nothing AndAlso Not row.IsNull("Codigo_unico_muestra") Then
            If row.IsNull("Tipo_muestra (N/B/D)") OrElse Not SampleType_Not_In_Database.Contains(row.Item("Tipo_muestra (N/B/D)").ToString.ToUpper()) Then
                Dim sampleCode As String = row.Item("Codigo_unico_muestra").ToString()

                ' Ya existe en la lista auxiliar
                If _dbSamples.ContainsKey(sampleCode) Then
                    RemoveError(e.Row, e.Row.Table.Columns("Codigo_unico_muestra"), EddErrors.Err30)
                    Exit Sub
                Else
                    ' Chequear que este en la base
                    Dim dtResult As DataTable = Me.GetDatabaseSample(sampleCode)

                    If dtResult.Rows.Count > 0 Then
                        ' Agregar la muestra y su fecha a la lista
                        _dbSamples.Add(sampleCode, dtResult.Rows(0)("sample_date"))
                        RemoveError(e.Row, e.Row.Table.Columns("Codigo_unico_muestra"), EddErrors.Err30)
                        Exit Sub
                    Else
                        AddError(e.Row, e.Row.Table.Columns("Codigo_unico_muestra"), EddErrors.Err30)
                        Exit Sub
                    End If
                End If
            End If
        End If

        RemoveError(e.Row, e.Row.Table.Columns("Codigo_unico_muestra"), EddErrors.Err30)
    End Sub

    Private Function GetDatabaseSample(ByVal sample_code As String) As DataTable
        Dim query As String = String.Format("select * from dt_sample where facility_id = {1} and sys_sample_code = '{0}'", sample_code.Replace("'", "''"), _Efd.package.Connection.FacilityId)
        Dim datasetAux As New DataSet

        _Efd.package.Connection.Fill(datasetAux, "sample", query)
        Return datasetAux.Tables("sample")
    End Function

    ' Error 32: Validar que la fecha y hora de muestreo sea única para cada pozo. 
    Private Sub ERR32(ByVal e As System.Data.DataColumnChangeEventArgs)

        Dim row As DataRow = e.Row

        If Not _Efd.package.Connection Is Nothing AndAlso Not row.IsNull("Codigo_unico_muestra") Then
            If row.IsNull("Tipo_muestra (N/B/D)") OrElse Not SampleType_Not_In_Database.Contains(row.Item("Tipo_muestra (N/B/D)").ToString.ToUpper()) Then
                Dim sampleCode As String = row.Item("Codigo_unico_muestra").ToString()

                If _dbSamples.ContainsKey(sampleCode) Then
                    ' Comparar la fecha con la fecha en la lista
                    If CompareSampleDates(e.Row, _dbSamples(sampleCode)) Then
                        RemoveError(e.Row, e.Row.Table.Columns("fecha_hora_de_muestreo"), EddErrors.Err32)
                    Else
                        AddError(e.Row, e.Row.Table.Columns("fecha_hora_de_muestreo"), EddErrors.Err32)
                    End If
                Else
                    ' Está en la base?
                    Dim dtResult As DataTable = Me.GetDatabaseSample(sampleCode)

                    If dtResult.Rows.Count > 0 Then
                        ' Agregar la muestra y su fecha a la lista
                        _dbSamples.Add(sampleCode, dtResult.Rows(0)("sample_date"))

                        ' Comparar la fecha con la de la base
                        If CompareSampleDates(e.Row, dtResult.Rows(0)("sample_date")) Then
                            RemoveError(e.Row, e.Row.Table.Columns("fecha_hora_de_muestreo"), EddErrors.Err32)
                        Else
                            AddError(e.Row, e.Row.Table.Columns("fecha_hora_de_muestreo"), EddErrors.Err32)
                        End If
                    Else
                        ' Es nueva
                        RemoveError(e.Row, e.Row.Table.Columns("fecha_hora_de_muestreo"), EddErrors.Err32)
                    End If
                End If
                Exit Sub
            End If
        End If

        RemoveError(e.Row, e.Row.Table.Columns("fecha_hora_de_muestreo"), EddErrors.Err32)
    End Sub

    ''' <summary>
    ''' Both dates empty count as equal, and only one empty counts as different. A value either side
    ''' that does not parse also counts as different. Seconds are dropped, so 10:15:42 and 10:15:05
    ''' match, but 10:15 and 10:16 do not.
    ''' </summary>
    Private Function CompareSampleDates(ByVal eddRow As System.Data.DataRow, ByVal dbDate As Object) As Boolean

        Dim databaseDate As DateTime ' timestamp de la db
        Dim eddDate As DateTime ' timestamp del SDG

        If eddRow.IsNull("fecha_hora_de_muestreo") Then
            Return (dbDate Is Nothing OrElse TypeOf dbDate Is System.DBNull)
        Else
            If dbDate Is Nothing OrElse TypeOf dbDate Is System.DBNull Then
                Return False
            Else
                If DateTime.TryParse(eddRow.Item("fecha_hora_de_muestreo").ToString, eddDate) AndAlso DateTime.TryParse(dbDate.ToString(), databaseDate) Then

                    ' Quitarle los segundos a las fechas para compararlas

                    Dim RowTimeWithoutSeconds As DateTime = New DateTime(eddDate.Year, eddDate.Month, eddDate.Day, eddDate.Hour, eddDate.Minute, 0)
                    Dim dbTimeWithoutSeconds As DateTime = New DateTime(databaseDate.Year, databaseDate.Month, databaseDate.Day, databaseDate.Hour, databaseDate.Minute, 0)

                    Return RowTimeWithoutSeconds.CompareTo(dbTimeWithoutSeconds) = 0
                Else
                    Return False
                End If
            End If
        End If
    End Function

    ' Valida que la fecha de análisis no sea mayor a la fecha actual
    Private Sub ERR33(ByVal e As System.Data.DataColumnChangeEventArgs)
        Dim row As DataRow = e.Row
        Dim compval As DateTime

        If Not row.IsNull(e.Column.ColumnName) AndAlso DateTime.TryParse(row.Item(e.Column.ColumnName).ToString, compval) Then
            If compval.Date.CompareTo(DateTime.Now.Date) > 0 Then ' la fecha del archivo es mayor a la fecha actual 
                AddError(e.Row, e.Column, EddErrors.Err31)
                Exit Sub
            End If
        End If
        RemoveError(e.Row, e.Column, EddErrors.Err31)
    End Sub

    ' Valida que la fecha de análisis sea mayor o igual a la de  muestreo 
    Private Sub ERR34(ByVal e As System.Data.DataColumnChangeEventArgs)
        Dim row As DataRow = e.Row
        Dim SampledDate As DateTime
        Dim AnalysisDate As DateTime

        If Not row.IsNull("fecha_hora_de_muestreo") AndAlso Not row.IsNull("fecha_de_análisis") Then
            If DateTime.TryParse(row.Item("fecha_hora_de_muestreo").ToString, SampledDate) AndAlso _
               DateTime.TryParse(row.Item("fecha_de_análisis").ToString, AnalysisDate) Then
                If AnalysisDate.Date.CompareTo(SampledDate.Date) < 0 Then
                    AddError(e.Row, e.Row.Table.Columns("fecha_de_análisis"), EddErrors.Err33)
                    Exit Sub
                End If
            End If

        End If
        RemoveError(e.Row, e.Row.Table.Columns("fecha_de_análisis"), EddErrors.Err33)
    End Sub

    ''' <summary>
    ''' A conductivity value needs a unit; reports Err66.
    ''' </summary>
    Private Sub ERR35(ByVal e As System.Data.DataColumnChangeEventArgs)
        Dim row As DataRow = e.Row
        If Not row.IsNull("COND_Campo") AndAlso row.IsNull("COND_Campo_unidad") Then
            AddError(e.Row, e.Row.Table.Columns("COND_Campo_unidad"), EddErrors.Err66)
        Else
            RemoveError(e.Row, e.Row.Table.Columns("COND_Campo_unidad"), EddErrors.Err66)
        End If
    End Sub

    ' Si el valor del resultado está vacío y el indicador de detección es "Y" se debe informar en los comentarios la causa
    Private Sub ERR36(ByVal e As System.Data.DataColumnChangeEventArgs)

        Dim row As DataRow = e.Row

        If row.IsNull("valor_del_resultado") AndAlso row.Item("indicador_de_detección").ToString.ToUpper = "Y" Then
            If row.IsNull("comentarios") Then
                AddError(e.Row, e.Row.Table.Columns("valor_del_resultado"), EddErrors.Err34)
                RemoveError(e.Row, e.Row.Table.Columns("valor_del_resultado"), EddErrors.Err35)
            Else
                AddError(e.Row, e.Row.Table.Columns("valor_del_resultado"), EddErrors.Err35)
                RemoveError(e.Row, e.Row.Table.Columns("valor_del_resultado"), EddErrors.Err34)
            End If
        Else
            RemoveError(e.Row, e.Row.Table.Columns("valor_del_resultado"), EddErrors.Err34)
            RemoveError(e.Row, e.Row.Table.Columns("valor_del_resultado"), EddErrors.Err35)
        End If

    End Sub

    ' Checkear que los separadores de mil y decimales son correctos
    Private Sub ERR37(ByVal e As System.Data.DataColumnChangeEventArgs)
        Dim row As DataRow = e.Row
        Dim decimalIndex As Integer
        Dim text As String

        If TypeOf e.Column Is EddColumn AndAlso numericTypes.Contains(CType(e.Column, EddColumn).DefinedTypeCode) AndAlso Not row.IsNull(e.Column.ColumnName) Then
            text = row.Item(e.Column.ColumnName).ToString
            decimalIndex = text.LastIndexOf(decimalSep)

            If decimalIndex < 0 Then
                ' El valor es entero
                decimalIndex = text.Length
            End If

            If text.Contains(thousandSep) Then
                ' Hay separador de miles en el valor
                ' Debe estar a la izquierda del separador decimal y a 3 dígitos de distancia
                If decimalIndex - text.LastIndexOf(thousandSep) - 1 <> 3 Then
                    AddError(e.Row, e.Column, EddErrors.Err36)
                    Exit Sub
                End If
            End If
        End If

        RemoveError(e.Row, e.Column, EddErrors.Err36)

    End Sub

    ' Determina si la fila es un comentario o no
    Private Function IsCommentRow(ByVal row As Data.DataRow) As Boolean

        For Each comment As String In _Efd.CommentIndicator
            If row.Item(0).ToString.StartsWith(comment) Then
                Return True
            End If
        Next

        Return False
    End Function


    ''' <summary>
    ''' Keys come from the "next" property of dt_test.test_surrogate_key. A dt_test row takes the
    ''' current value and advances it. dt_test_batch_assign and dt_result rows take next minus one,
    ''' which is the key of the last dt_test row, so that row has to be created first. Example: with
    ''' next = 5, a dt_test row gets 5 and next becomes 6, then a dt_result row gets 5. Other tables
    ''' get the current value without advancing it, and any exception returns -1.
    ''' </summary>
    Public Function CreateTestSurrogateKey(ByVal eddRow As System.Data.DataRow, ByVal targetRow As System.Data.DataRow) As Integer
        Try
            Dim colprops As PropertyCollection = targetRow.Table.DataSet.Tables("dt_test").Columns("test_surrogate_key").ExtendedProperties
            Dim index As Integer = colprops.Item("next")
            Select Case targetRow.Table.TableName.ToLower
                Case "dt_test"
                    colprops.Item("next") = index + 1
                Case "dt_test_batch_assign", "dt_result"
                    index = index - 1
            End Select
            Return index
        Catch ex As Exception
            Return -1
        End Try

    End Function

    Public Overrides Sub Grid_AfterCellListCloseUp(ByVal sender As Object, ByVal e As Object, ByVal edp As Object)
    End Sub

    ''' <summary>
    ''' Both laboratory result tables share one refresh, as do Pierina and Lag_Norte. Pierina and
    ''' Lag_Norte must be assigned before the first edit, since their table names are read while the
    ''' cases are tested.
    ''' </summary>
    Public Overrides Sub Grid_AfterCellUpdate(ByVal sender As Object, ByVal e As Object, ByVal edp As Object)
        Try
            Dim table As String = CType(e.cell.row.listObject, DataRowView).DataView.Table.TableName
            Select Case table
                Case "Resultados_de_Laboratorio", "Resultados_de_Laboratorio_X"
                    Resultados_de_Laboratorio_Refresh(sender, e, edp)
                    Return
                Case "Argentina"
                    Argentina_Refresh(sender, e, edp)
                    Return
                Case Pierina.TableName, Lag_Norte.TableName
                    Pierina_Refresh(sender, e, edp)
                    Return
                Case "Pascua"
                    Pascua_Refresh(sender, e, edp)
                    Return
                Case Lag_Norte.TableName
                    Lag_Norte_Refresh(sender, e, edp)
            End Select

        Catch ex As Exception
        End Try
    End Sub
End Class
