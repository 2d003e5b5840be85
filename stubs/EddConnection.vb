' Stand-in for the host's API (EDP data processor): its database connection. A SQLite database
' through Microsoft.Data.Sqlite stands in for the host's database.
Imports Microsoft.Data.Sqlite

Namespace EarthSoft.EDP
    Public Class EddConnection
        Private ReadOnly _connectionString As String

        Public ReadOnly Property FacilityId As Integer
        Public Property UseAlternateDecimalSeparator As Boolean

        Public Sub New(ByVal connectionString As String, ByVal facilityId As Integer)
            _connectionString = connectionString
            Me.FacilityId = facilityId
        End Sub

        ''' <summary>Runs the SQL as given and loads its rows into ds.Tables(tableName).</summary>
        Public Sub Fill(ByVal ds As DataSet, ByVal tableName As String, ByVal sql As String)
            If Not ds.Tables.Contains(tableName) Then ds.Tables.Add(tableName)
            Using connection As New SqliteConnection(_connectionString)
                connection.Open()
                Using command As SqliteCommand = connection.CreateCommand()
                    command.CommandText = sql
                    Using reader As SqliteDataReader = command.ExecuteReader()
                        ds.Tables(tableName).Load(reader)
                    End Using
                End Using
            End Using
        End Sub
    End Class
End Namespace
