' Stand-in for the Jet engine's replication library JRO: compacts the database, in SQLite through
' Mono.Data.Sqlite. Only the member the program calls.
Namespace JRO

    Public Class JetEngine

        ''' <summary>
        ''' Writes a compacted copy of the source database to the target's file. As with Jet, it fails
        ''' where that file already exists.
        ''' </summary>
        Public Sub CompactDatabase(ByVal SourceConnection As String, ByVal DestConnection As String)
            Dim Target As String = ADODB.Jet.DataSource(DestConnection)
            If File.Exists(Target) Then Throw New IOException(Target & " already exists")
            Using Source As SqliteConnection = ADODB.Jet.Open(SourceConnection)
                Using Command As New SqliteCommand("VACUUM INTO @target", Source)
                    Command.Parameters.AddWithValue("@target", Target)
                    Command.ExecuteNonQuery()
                End Using
            End Using
        End Sub

    End Class

End Namespace
