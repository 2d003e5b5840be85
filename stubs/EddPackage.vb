' Stand-in for the host's API (EDP data processor): the package of target tables and reference
' values, read from a DataSet XML file with its inline schema, and the database connection.
Namespace EarthSoft.EDP
    Public Class EddPackage
        Inherits DataSet

        ''' <summary>Nothing when the host works without a database.</summary>
        Public Property Connection As EddConnection

        Public Sub New(ByVal xmlPath As String, Optional ByVal connection As EddConnection = Nothing)
            ReadXml(xmlPath, XmlReadMode.ReadSchema)
            Me.Connection = connection
        End Sub
    End Class
End Namespace
