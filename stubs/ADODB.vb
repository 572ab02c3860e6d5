' Stand-in for the Jet engine's ADO library ADODB: the program's connections and recordsets, with
' the database kept in an SQLite file through Mono.Data.Sqlite. Only the members the program calls.
Namespace ADODB

    Public Enum CursorTypeEnum
        adOpenKeyset = 1
    End Enum

    Public Enum LockTypeEnum
        adLockOptimistic = 3
    End Enum

    Public Enum EditModeEnum
        adEditNone = 0
        adEditAdd = 2
    End Enum

    Public Enum ObjectStateEnum
        adStateClosed = 0
        adStateOpen = 1
    End Enum

    Friend Module Jet

        ''' <summary>
        ''' The file named by "Data Source=" in a Jet connection string, its backslashes read as
        ''' folder separators, so that SQLite reaches the file the program's own file calls reach.
        ''' </summary>
        Friend Function DataSource(ByVal ConnectionString As String) As String
            For Each Part As String In ConnectionString.Split(";"c)
                If Part.Trim().StartsWith("Data Source=", StringComparison.OrdinalIgnoreCase) Then
                    Return Part.Trim().Substring(12).Replace("\"c, Path.DirectorySeparatorChar)
                End If
            Next
            Throw New ArgumentException("No Data Source in " & ConnectionString)
        End Function

        ''' <summary>
        ''' Opens the database of a connection string. As with Jet, a missing file or a file that
        ''' is no database fails, where SQLite alone would make a new one or open it anyway.
        ''' </summary>
        Friend Function Open(ByVal ConnectionString As String) As SqliteConnection
            Dim FileName As String = DataSource(ConnectionString)
            Dim Header(15) As Byte
            Using Stream As FileStream = File.OpenRead(FileName)
                Stream.Read(Header, 0, 16)
            End Using
            If Text.Encoding.ASCII.GetString(Header) <> "SQLite format 3" & ChrW(0) Then
                Throw New InvalidDataException(FileName & " is no database")
            End If
            Dim Database As New SqliteConnection("Data Source=" & FileName)
            Database.Open()
            Return Database
        End Function

    End Module

    Public Class Connection
        Public Property ConnectionString As String
        Friend Database As SqliteConnection

        Public Sub Open(Optional ByVal ConnectionString As String = "")
            If ConnectionString <> "" Then Me.ConnectionString = ConnectionString
            Database = Jet.Open(Me.ConnectionString)
        End Sub

        ''' <summary>Runs a statement. Jet's "DELETE * FROM table" is SQLite's "DELETE FROM table".</summary>
        Public Sub Execute(ByVal CommandText As String)
            CommandText = Text.RegularExpressions.Regex.Replace(CommandText, "^\s*DELETE\s+\*\s+FROM\b", "DELETE FROM",
                                                                 Text.RegularExpressions.RegexOptions.IgnoreCase)
            Using Command As New SqliteCommand(CommandText, Database)
                Command.ExecuteNonQuery()
            End Using
        End Sub

        Public Sub Close()
            Database.Close()
        End Sub

        Public ReadOnly Property State As ObjectStateEnum
            Get
                Return If(Database IsNot Nothing AndAlso Database.State = Data.ConnectionState.Open,
                          ObjectStateEnum.adStateOpen, ObjectStateEnum.adStateClosed)
            End Get
        End Property
    End Class

    Public Class Field
        Friend ReadOnly Name As String
        ''' <summary>The column's type as it was created: NCHAR, NVARCHAR, NTEXT, INTEGER or DOUBLE.</summary>
        Friend ReadOnly Kind As String
        ''' <summary>The size a text column was created with, 0 for the other columns.</summary>
        Public ReadOnly DefinedSize As Integer
        Public Property Value As Object = DBNull.Value

        Friend Sub New(ByVal Name As String, ByVal Declared As String)
            Me.Name = Name
            Dim Parts() As String = Declared.Split("("c, ")"c)
            Kind = Parts(0).Trim().ToUpperInvariant()
            If Parts.Length > 1 Then DefinedSize = CInt(Parts(1))
        End Sub
    End Class

    ''' <summary>A table opened for appending rows: AddNew, set Fields(i).Value, Update.</summary>
    Public Class Recordset
        Private ActiveConnection As Connection
        ''' <summary>The INSERT of one row of the open table, its values @p0, @p1, ... in column order.</summary>
        Private Insert As String
        Public ReadOnly Fields As New List(Of Field)
        ''' <summary>adEditAdd from AddNew until the new row is written or cancelled.</summary>
        Public ReadOnly Property EditMode As EditModeEnum = EditModeEnum.adEditNone

        Public ReadOnly Property State As ObjectStateEnum
            Get
                Return If(ActiveConnection Is Nothing, ObjectStateEnum.adStateClosed, ObjectStateEnum.adStateOpen)
            End Get
        End Property

        Public Sub Open(ByVal Source As String, ByVal ActiveConnection As Connection, ByVal CursorType As CursorTypeEnum, ByVal LockType As LockTypeEnum)
            If Me.ActiveConnection IsNot Nothing Then Throw New InvalidOperationException("The recordset is already open")
            Fields.Clear()
            Using Command As New SqliteCommand("SELECT name, type FROM pragma_table_info(@table)", ActiveConnection.Database)
                Command.Parameters.AddWithValue("@table", Source)
                Using Reader As SqliteDataReader = Command.ExecuteReader()
                    While Reader.Read()
                        Fields.Add(New Field(Reader.GetString(0), Reader.GetString(1)))
                    End While
                End Using
            End Using
            If Fields.Count = 0 Then Throw New ArgumentException("No table " & Source)
            Insert = "INSERT INTO """ & Source.Replace("""", """""") & """ VALUES (" &
                String.Join(", ", Fields.Select(Function(Column, i) "@p" & i)) & ")"
            Me.ActiveConnection = ActiveConnection
        End Sub

        ''' <summary>Starts a new row. As with ADO, a new row still pending is written first.</summary>
        Public Sub AddNew()
            If ActiveConnection Is Nothing Then Throw New InvalidOperationException("The recordset is closed")
            If EditMode = EditModeEnum.adEditAdd Then Update()
            For Each Column As Field In Fields
                Column.Value = DBNull.Value
            Next
            _EditMode = EditModeEnum.adEditAdd
        End Sub

        ''' <summary>Drops the new row. As with ADO, it fails where no new row is pending.</summary>
        Public Sub CancelUpdate()
            If EditMode <> EditModeEnum.adEditAdd Then Throw New InvalidOperationException("No new row to cancel")
            _EditMode = EditModeEnum.adEditNone
        End Sub

        ''' <summary>
        ''' Writes the new row. As with Jet, text longer than its column is rejected, and a value for
        ''' a number column is stored as a number.
        ''' </summary>
        Public Sub Update()
            Using Command As New SqliteCommand(Insert, ActiveConnection.Database)
                For Each Column As Field In Fields
                    Dim Value As Object = Column.Value
                    If Not IsDBNull(Value) Then
                        Select Case Column.Kind
                            Case "INTEGER" : Value = CInt(Value)
                            Case "DOUBLE" : Value = CDbl(Value)
                            Case Else
                                If Column.DefinedSize > 0 AndAlso Len(CStr(Value)) > Column.DefinedSize Then
                                    Throw New ArgumentException("The value is too long for the field " & Column.Name)
                                End If
                        End Select
                    End If
                    Command.Parameters.AddWithValue("@p" & Command.Parameters.Count, Value)
                Next
                Command.ExecuteNonQuery()
            End Using
            _EditMode = EditModeEnum.adEditNone
        End Sub

        Public Sub Close()
            ActiveConnection = Nothing
            _EditMode = EditModeEnum.adEditNone
        End Sub
    End Class

End Namespace
