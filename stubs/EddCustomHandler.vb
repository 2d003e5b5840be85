' Stand-in for the host's API (EDP data processor): the base class of a format's custom handler,
' with the hooks the host calls and the column-error bookkeeping the checks use.
Namespace EarthSoft.EDP
    Public Class EddCustomHandler
        Protected _Err As EddError

        Public Structure TestAlternateKey
            Public sample_id As Integer
            Public analytic_method As String
            Public fraction As String
            Public test_type As String
            Public analysis_date As Date
        End Structure

        Public Overridable Property Err As EddError
            Get
                Return _Err
            End Get
            Set(ByVal value As EddError)
                _Err = value
            End Set
        End Property

        Public Overridable Sub AddDataHandlers(ByRef Efd As EddFormatDefinition)
        End Sub

        Public Overridable Sub Grid_AfterCellUpdate(ByVal sender As Object, ByVal e As Object, ByVal edp As Object)
        End Sub

        Public Overridable Sub Grid_AfterCellListCloseUp(ByVal sender As Object, ByVal e As Object, ByVal edp As Object)
        End Sub

        ''' <summary>The base text of a code that the format does not word: its name.</summary>
        Public Overridable Function ErrorMessage(ByVal err As EddErrors) As String
            Return err.ToString()
        End Function

        ''' <summary>Adds the code as a line of the cell's column error, once.</summary>
        Public Sub AddError(ByVal row As DataRow, ByVal column As DataColumn, ByVal code As EddErrors)
            Dim lines As List(Of String) = ErrorLines(row, column)
            If lines.Exists(Function(line) EddError.CodeOf(line) = CInt(code)) Then Return
            lines.Add(String.Format("[{0}] {1}", CInt(code), Me.ErrorMessage(code)))
            row.SetColumnError(column, String.Join(ControlChars.Lf, lines))
        End Sub

        ''' <summary>Takes the code's line out of the cell's column error, if it is there.</summary>
        Public Sub RemoveError(ByVal row As DataRow, ByVal column As DataColumn, ByVal code As EddErrors)
            Dim lines As List(Of String) = ErrorLines(row, column)
            If lines.RemoveAll(Function(line) EddError.CodeOf(line) = CInt(code)) > 0 Then
                row.SetColumnError(column, String.Join(ControlChars.Lf, lines))
            End If
        End Sub

        Private Shared Function ErrorLines(ByVal row As DataRow, ByVal column As DataColumn) As List(Of String)
            Dim text As String = row.GetColumnError(column)
            Return New List(Of String)(text.Split(ControlChars.Lf, StringSplitOptions.RemoveEmptyEntries))
        End Function
    End Class
End Namespace
