' Stand-in for the Jet engine's ADO library ADOX: makes the database file and its tables and
' indexes, in SQLite through Mono.Data.Sqlite. Only the members the program calls.
Namespace ADOX

    Public Enum DataTypeEnum
        adInteger = 3
        adDouble = 5
        adWChar = 130
        adVarWChar = 202
        adLongVarWChar = 203
    End Enum

    Public Enum AllowNullsEnum
        adIndexNullsAllow = 0
    End Enum

    Public Class Catalog
        Public Property ActiveConnection As ADODB.Connection
        Public ReadOnly Tables As Tables

        Public Sub New()
            Tables = New Tables(Me)
        End Sub

        ''' <summary>Makes an empty database. As with Jet, it fails where a file already exists.</summary>
        Public Sub Create(ByVal ConnectionString As String)
            Dim FileName As String = ADODB.Jet.DataSource(ConnectionString)
            If File.Exists(FileName) Then Throw New IOException(FileName & " already exists")
            Using Database As New SqliteConnection("Data Source=" & FileName)
                Database.Open()
                ' SQLite writes the file's header with its first change.
                Using Command As New SqliteCommand("PRAGMA user_version = 1", Database)
                    Command.ExecuteNonQuery()
                End Using
            End Using
        End Sub
    End Class

    Public Class Tables
        Private ReadOnly Catalog As Catalog

        Friend Sub New(ByVal Catalog As Catalog)
            Me.Catalog = Catalog
        End Sub

        ''' <summary>Creates the table in the database, its columns in Append order, then its indexes.</summary>
        Public Sub Append(ByVal Table As Table)
            Execute("CREATE TABLE " & Quote(Table.Name) & " (" &
                    String.Join(", ", Table.Columns.Select(Function(c) Quote(c.Name) & " " & c.Declaration())) & ")")
            ' Each index's IndexNulls is stored but never read here, unlike ADOX, where it decides
            ' whether null keys are allowed; SQLite indexes accept nulls, as adIndexNullsAllow
            ' does.
            For Each Index As Index In Table.Indexes
                Execute("CREATE INDEX " & Quote(Index.Name) & " ON " & Quote(Table.Name) & " (" &
                        String.Join(", ", Index.Columns.Select(Function(c) Quote(c.Name))) & ")")
            Next
        End Sub

        Private Sub Execute(ByVal CommandText As String)
            Using Command As New SqliteCommand(CommandText, Catalog.ActiveConnection.Database)
                Command.ExecuteNonQuery()
            End Using
        End Sub

        Private Shared Function Quote(ByVal Name As String) As String
            Return """" & Name.Replace("""", """""") & """"
        End Function
    End Class

    Public Class Table
        Public Property Name As String
        Public Property ParentCatalog As Catalog
        Public ReadOnly Columns As New Columns
        Public ReadOnly Indexes As New Indexes
    End Class

    Public Class Column
        Friend Property Name As String
        Public Property [Type] As DataTypeEnum
        Public Property DefinedSize As Integer
        Public ReadOnly Properties As New Dictionary(Of String, [Property])(StringComparer.OrdinalIgnoreCase) From {
            {"Nullable", New [Property] With {.Value = False}}}

        Friend Function Declaration() As String
            Select Case [Type]
                Case DataTypeEnum.adInteger : Declaration = "INTEGER"
                Case DataTypeEnum.adDouble : Declaration = "DOUBLE"
                Case DataTypeEnum.adLongVarWChar : Declaration = "NTEXT"
                Case DataTypeEnum.adWChar : Declaration = "NCHAR(" & DefinedSize & ")"
                Case Else : Declaration = "NVARCHAR(" & DefinedSize & ")"
            End Select
            If Not CBool(Properties("Nullable").Value) Then Declaration &= " NOT NULL"
        End Function
    End Class

    Public Class [Property]
        Public Property Value As Object
    End Class

    Public Class Columns
        Inherits ObjectModel.KeyedCollection(Of String, Column)

        Public Sub Append(ByVal Name As String, ByVal [Type] As DataTypeEnum, Optional ByVal DefinedSize As Integer = 0)
            Add(New Column With {.Name = Name, .Type = [Type], .DefinedSize = DefinedSize})
        End Sub

        Protected Overrides Function GetKeyForItem(ByVal Item As Column) As String
            Return Item.Name
        End Function
    End Class

    Public Class Index
        Public Property Name As String
        Public Property IndexNulls As AllowNullsEnum
        Public ReadOnly Columns As New Columns
    End Class

    Public Class Indexes
        Inherits List(Of Index)

        Public Sub Append(ByVal Index As Index)
            Add(Index)
        End Sub
    End Class

End Namespace
