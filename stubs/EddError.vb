' Stand-in for the host's API (EDP data processor): the statuses of the error codes, and the
' column-error text in which the host keeps a cell's codes, one line "[number] text" a code.
Imports System.Text.RegularExpressions

Namespace EarthSoft.EDP
    Public Class EddError
        Public Enum ErrorStatus
            [Error]
            Warning
            Ignore
        End Enum

        Private ReadOnly _status As New Dictionary(Of Integer, ErrorStatus)
        Private ReadOnly _lines As New List(Of String)

        Public Sub New()
            For Each name As String In [Enum].GetNames(GetType(EddErrors))
                If Regex.IsMatch(name, "^Warn\d+$") Then
                    _status(CInt([Enum].Parse(GetType(EddErrors), name))) = ErrorStatus.Warning
                End If
            Next
        End Sub

        Public Sub SetStatus(ByVal code As EddErrors, ByVal status As ErrorStatus)
            _status(CInt(code)) = status
        End Sub

        Public Function GetStatus(ByVal code As EddErrors) As ErrorStatus
            Dim status As ErrorStatus = ErrorStatus.Error
            _status.TryGetValue(CInt(code), status)
            Return status
        End Function

        ''' <summary>The code of one line of a column-error text, or -1.</summary>
        Public Shared Function CodeOf(ByVal line As String) As Integer
            Dim m As Match = Regex.Match(line, "^\[(\d+)\]")
            Return If(m.Success, CInt(m.Groups(1).Value), -1)
        End Function

        ''' <summary>Reads the codes of a column-error text into this object.</summary>
        Public Sub Parse(ByVal text As String)
            _lines.Clear()
            For Each line As String In If(text, String.Empty).Split(ControlChars.Lf)
                If CodeOf(line) >= 0 Then _lines.Add(line)
            Next
        End Sub

        Public ReadOnly Property Codes As List(Of EddErrors)
            Get
                Return _lines.ConvertAll(Function(line) CType(CodeOf(line), EddErrors))
            End Get
        End Property

        Public Function HasErrors(ByVal text As String) As Boolean
            Parse(text)
            Return Codes.Exists(Function(code) GetStatus(code) = ErrorStatus.Error)
        End Function

        Public Overrides Function ToString() As String
            Return String.Join(ControlChars.Lf, _lines)
        End Function
    End Class
End Namespace
