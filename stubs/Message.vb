' Stand-in for the host's API (EDP data processor): its message box, which here writes the
' message to standard error.
Namespace EarthSoft.Common
    Public Class Message
        Public Shared Sub Show(ByVal ex As Exception)
            Console.Error.WriteLine(ex.Message)
        End Sub
    End Class
End Namespace
