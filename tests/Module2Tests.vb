<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Module2's jobs, with the globals set as Sub Main sets them, in a folder of each test's own. Each
''' message of the program holds 2 seconds, so the tests keep failing lines few.
''' </summary>
Public Class Module2Tests
    Implements IDisposable

    ''' <summary>
    ''' A new temporary folder with a unique name per instance; xUnit builds a new instance for each
    ''' test, so each test gets an empty folder of its own.
    ''' </summary>
    Private ReadOnly Ordner As String = Path.Combine(Path.GetTempPath(), "vchecker_" & Guid.NewGuid().ToString("N"))

    ''' <summary>
    ''' Sets the globals as Sub Main does, without the form; tests run one at a time because these
    ''' globals are shared module state.
    ''' </summary>
    Public Sub New()
        Directory.CreateDirectory(Ordner)
        actpfad = Ordner
        GeoRouter_Datenbankname = actpfad & "\GeoRouter.mdb"
        protokoll_writer = New StreamWriter(actpfad & "\georoute_protokoll.txt")
    End Sub

    ''' <summary>
    ''' The writer is closed before the folder is deleted so the log file is flushed and released;
    ''' closing it again after Protokoll is harmless.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        protokoll_writer.Close()
        Directory.Delete(Ordner, True)
    End Sub

    Private Function Datei(ByVal Name As String, ByVal Inhalt As String) As String
        Datei = Path.Combine(Ordner, Name)
        File.WriteAllText(Datei, Inhalt)
    End Function

    ''' <summary>The rows of a statement on the routing database in Ordner, or in another folder.</summary>
    Private Function Abfrage(ByVal Sql As String, Optional ByVal DatenbankOrdner As String = Nothing) As List(Of Object())
        Abfrage = New List(Of Object())
        ' Opens the file directly through SQLite, not through the ADODB stub, so statements run
        ' here bypass the program's own connection.
        Using Datenbank As New SqliteConnection("Data Source=" & Path.Combine(If(DatenbankOrdner, Ordner), "GeoRouter.mdb"))
            Datenbank.Open()
            ' Also used for INSERT and DELETE, which run during ExecuteReader and give no rows.
            Using Befehl As New SqliteCommand(Sql, Datenbank), Leser As SqliteDataReader = Befehl.ExecuteReader()
                While Leser.Read()
                    Dim Zeile(Leser.FieldCount - 1) As Object
                    Leser.GetValues(Zeile)
                    Abfrage.Add(Zeile)
                End While
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Closes the shared writer so buffered lines reach the file; nothing more can be logged
    ''' afterwards, so call it last in a test.
    ''' </summary>
    Private Function Protokoll() As String
        protokoll_writer.Close()
        Return File.ReadAllText(Path.Combine(Ordner, "georoute_protokoll.txt"))
    End Function

    <Fact>
    Public Sub Neue_Datenbank_hat_die_elf_Routing_Tabellen_und_scheitert_an_einer_vorhandenen_Datei()
        ' Returns 1 on success; the table names come back sorted, so the expected list is
        ' alphabetical.
        Assert.Equal(1, New_GeoRouter_Datenbank())
        Assert.Equal({"ascode_table", "businessunit_table", "country_table", "customerr3osort_table", "customerroute_table",
                      "depots_table", "network_table", "postcode_table", "socode_table", "soserviceinfo_table", "version_table"},
                     Abfrage("SELECT name FROM sqlite_master WHERE type = 'table' ORDER BY name").Select(Function(z) CStr(z(0))))

        ' A second call fails because the file already exists; it gives 0 and writes the error to
        ' the log rather than throwing.
        Assert.Equal(0, New_GeoRouter_Datenbank())
        Assert.Contains("Fehler beim Erstellen der neuen Georouter-Datenbank", Protokoll())
    End Sub

    <Fact>
    Public Sub Pruefung_findet_nur_eine_vorhandene_Datenbank()
        ' No file gives 0, and a file that is not a database also gives 0, so only a real database
        ' gives 1.
        Assert.Equal(0, Check_Georouter_Datenbank_schon_vorhanden())
        Datei("GeoRouter.mdb", "keine Datenbank")
        Assert.Equal(0, Check_Georouter_Datenbank_schon_vorhanden())

        File.Delete(Path.Combine(Ordner, "GeoRouter.mdb"))
        New_GeoRouter_Datenbank()
        Assert.Equal(1, Check_Georouter_Datenbank_schon_vorhanden())
    End Sub

    <Fact>
    Public Sub Einlesen_schreibt_jede_Satzart_in_ihre_Tabelle()
        New_GeoRouter_Datenbank()
        Dim Routerdatei As String = Datei("route.txt", String.Join(vbCrLf,
            "# Routerdatei",
            "VERSION;20261201;20261201;20271231;A",
            "COUNTRY;DE;276;DEU;de,en;1;#####;0;Y;Y;EU;N",
            "POSTALCODE;DE;01067;01099;N",
            "CUSTOMERROUTE;MAN;DE;N;01067;01099;100,101;Z01;5;0110;S1;P1;D1",
            "BUSINESSUNIT;MAN;001;Germany;DE;REG;Fin;Geo;Tec;ABC",
            "ASCODE;ABCDEFGH;Service;E1",
            "SOCODE;101;Classic;X;;N",
            "CUSTOMERR3OSORT;PLACES;DE;0110;01067;01099;100;Z01;7;OS1",
            "customerr3osort;PLACES;DE;0110;01067;01099;100;Z01;abc;OS1",
            "",
            "UNKNOWN;1;2",
            "soserviceinfo.DE;1;x",
            "DEPOTS;0150;0150;FRA;G1;;;;;;;;;;;;;;;;;MAN;50.1;8.6;N;60000",
            "NETWORK;NET;MAN;DE;Network",
            "SOSERVICEINFO.DE;1011;Info",
            "SOSERVICEINFO;102;   ",
            "#end"))

        ' The comment line, the empty line, the unknown record type and the lowercase
        ' soserviceinfo line are all skipped, not counted as errors, and the lowercase "#end" is
        ' accepted as the end line.
        Assert.Equal(1, GeoRouterImp_Neu(Routerdatei))
        Assert.Equal(1, Router_OK_Flag)
        For Each Tabelle In {"version_table", "country_table", "postcode_table", "customerroute_table", "businessunit_table",
                             "ascode_table", "socode_table", "depots_table", "network_table"}
            Assert.Single(Abfrage("SELECT * FROM " & Tabelle))
        Next
        ' "20261201" is stored as a number, so validfrom is a numeric column.
        Assert.Equal(20261201.0, Abfrage("SELECT validfrom FROM version_table")(0)(0))
        ' Text is cut to its column, and an empty field stays null.
        Assert.Equal("ABCDEF", Abfrage("SELECT ascode FROM ascode_table")(0)(0))
        ' "SOCODE;101;Classic;X;;N" gives null for its empty field.
        Assert.Equal({"101", DBNull.Value, "N"}, Abfrage("SELECT socode, soelementcodes, ascodeneeded FROM socode_table")(0))
        ' The depot line's many empty fields keep the later fields in their positions, and the
        ' postcode 60000 stays text.
        Assert.Equal({"0150", "MAN", "60000"}, Abfrage("SELECT depotstr, bucode, addresspostcode FROM depots_table")(0))
        ' Record types are read in any letter case, a numeric priority is stored as a number and
        ' any other as null.
        Assert.Equal({7L, DBNull.Value}, Abfrage("SELECT priority FROM customerr3osort_table ORDER BY rowid").Select(Function(z) z(0)))
        ' SOSERVICEINFO only in capitals, with the country behind the dot.
        Assert.Equal({New Object() {"101", "Info", "DE"}, New Object() {"102", DBNull.Value, DBNull.Value}},
                     Abfrage("SELECT socode, sofieldinfo, country FROM soserviceinfo_table ORDER BY rowid"))
        Assert.Contains("Fehler-Zeilen: 0", Protokoll())
    End Sub

    <Fact>
    Public Sub Eine_fehlerhafte_Zeile_zaehlt_als_Fehler_Zeile_und_das_Einlesen_geht_weiter()
        New_GeoRouter_Datenbank()

        ' The failed row is dropped, so the next line of its table is written.
        Assert.Equal(1, GeoRouterImp_Neu(Datei("route.txt", String.Join(vbLf,
            "COUNTRY;XX;;;;99999999999", "COUNTRY;DE;276", "POSTALCODE;DE;01067;01099;NN", "POSTALCODE;DE;01100;01199;N", "#End"))))
        ' "COUNTRY;XX" fails on its eleven-digit number, and the POSTALCODE line with "NN" fails
        ' because "NN" is one character longer than "N", so two failed lines are counted.
        Assert.Equal({"DE"}, Abfrage("SELECT countrycode FROM country_table").Select(Function(z) CStr(z(0))))
        Assert.Equal({"01100"}, Abfrage("SELECT beginpostcode FROM postcode_table").Select(Function(z) CStr(z(0))))
        Assert.Contains("Fehler-Zeilen: 2", Protokoll())
    End Sub

    <Fact>
    Public Sub Abgelehnte_Dateien()
        New_GeoRouter_Datenbank()
        ' A row written beforehand shows whether a rejected file clears the tables.
        Abfrage("INSERT INTO network_table (networkcode) VALUES ('ALT')")

        ' An empty file leaves the database as it is.
        Assert.Equal(0, GeoRouterImp_Neu(Datei("leer.txt", "")))
        ' The earlier row is still there, so the empty file was turned away before any table was
        ' emptied.
        Assert.Single(Abfrage("SELECT * FROM network_table"))
        ' Without a file the import's own error path answers.
        Assert.Equal(0, GeoRouterImp_Neu(""))
        ' An error in the read loop, here a line of more fields than SemiIndex holds, ends the import,
        ' and leaves nothing open that the next import needs.
        Assert.Equal(0, GeoRouterImp_Neu(Datei("felder.txt", "NETWORK" & New String(";"c, 250) & vbLf & "#End")))
        ' The next import succeeds, which shows that the aborted one released the connection and
        ' recordsets.
        Assert.Equal(1, GeoRouterImp_Neu(Datei("route.txt", "NETWORK;NET" & vbLf & "#End")))
        ' A short file without an "#End" line is rejected, and the database deleted.
        Assert.Equal(0, GeoRouterImp_Neu(Datei("ohne_ende.txt", "NETWORK;NET" & vbCrLf)))
        ' A rejection resets the flag that an earlier success had set to 1.
        Assert.Equal(0, Router_OK_Flag)
        ' 0 here means the database file was deleted.
        Assert.Equal(0, Check_Georouter_Datenbank_schon_vorhanden())
        Assert.Contains("Funktion GeoRouterImp_Neu", Protokoll())
    End Sub

    <Fact>
    Public Sub Ohne_End_Zeile_wird_eine_Datei_ab_100000_Zeilen_angenommen()
        New_GeoRouter_Datenbank()

        ' "NETWORK;NET" followed by 100000 line feeds reads as that line plus 99999 empty ones,
        ' 100000 lines in all, exactly the count the test name gives.
        Assert.Equal(1, GeoRouterImp_Neu(Datei("lang.txt", "NETWORK;NET" & New String(ControlChars.Lf, 100000))))
        Assert.Single(Abfrage("SELECT * FROM network_table"))
    End Sub

    <Fact>
    Public Sub Entruempeln_ersetzt_die_Datenbank_durch_ihre_verdichtete_Kopie()
        New_GeoRouter_Datenbank()
        Abfrage("INSERT INTO network_table (networkcode) VALUES ('NET')")
        ' printf pads to one million "x" characters, so the file grows past 1 MB; after the
        ' DELETE, those pages stay in the file until it is compacted.
        Abfrage("INSERT INTO customerr3osort_table (routingplaces) VALUES (printf('%.*c', 1000000, 'x'))")
        Abfrage("DELETE FROM customerr3osort_table")

        Routerdatei_Entrümpeln()
        ' Only compaction can bring the file under 500000 bytes, since the deleted row's space is
        ' otherwise kept.
        Assert.True(New FileInfo(Path.Combine(Ordner, "GeoRouter.mdb")).Length < 500000)
        ' The compacted copy, written under the name GeoRouter.$$$, must not be left behind.
        Assert.False(File.Exists(Path.Combine(Ordner, "GeoRouter.$$$")))
        Assert.Equal("NET", Abfrage("SELECT networkcode FROM network_table")(0)(0))
    End Sub

    <Fact>
    Public Sub Sicherungsordner_ist_die_erste_Zeile_von_protokoll_kopie_pfad_txt()
        ' A stale value shows that a missing file resets the path to an empty string.
        protokoll_kopie_pfad_str = "alt"
        Check_Protokoll_Kopie_Pfad()
        Assert.Equal("", protokoll_kopie_pfad_str)

        ' Only the first line is taken, without its line break.
        Datei("protokoll_kopie_pfad.txt", "/srv/sicherung" & vbCrLf & "zweite Zeile" & vbCrLf)
        Check_Protokoll_Kopie_Pfad()
        Assert.Equal("/srv/sicherung", protokoll_kopie_pfad_str)
    End Sub

    <Fact>
    Public Sub Datensicherung_kopiert_das_Protokoll_mit_Zeitstempel()
        protokoll_kopie_pfad_str = Directory.CreateDirectory(Path.Combine(Ordner, "sicherung")).FullName
        protokoll_writer.WriteLine("Protokoll")
        ' The log is closed first so the copy holds all of its text.
        protokoll_writer.Close()

        Datensicherung_Protokolldatei()
        Dim Kopie As String = Assert.Single(Directory.GetFiles(protokoll_kopie_pfad_str))
        ' The anchor at the end means the copy's name ends in exactly 14 digits, with no
        ' extension.
        Assert.Matches("georoute_protokoll_\d{14}$", Kopie)
        Assert.Equal("Protokoll" & Environment.NewLine, File.ReadAllText(Kopie))
    End Sub

    <Fact>
    Public Sub Start_legt_die_Datenbank_an_liest_die_Datei_ein_und_sichert_das_Protokoll()
        Dim Start As String = Directory.CreateDirectory(Path.Combine(Ordner, "start")).FullName
        Dim Sicherung As String = Directory.CreateDirectory(Path.Combine(Start, "sicherung")).FullName
        File.WriteAllText(Path.Combine(Start, "protokoll_kopie_pfad.txt"), Sicherung)
        File.WriteAllText(Path.Combine(Start, "route datei.txt"), "NETWORK;NET;MAN;DE;Network" & vbLf & "#End" & vbLf)

        ' Runs the built program under mono in its own folder; the file name has a space, so it is
        ' passed in quotes, which Main removes from the command line.
        Dim Programm As New ProcessStartInfo("mono", """" & GetType(GALSABEX_WebForm).Assembly.Location & """ ""route datei.txt""") With {
            .WorkingDirectory = Start, .UseShellExecute = False}
        Using Prozess As Process = Process.Start(Programm)
            Assert.True(Prozess.WaitForExit(120000))
        End Using
        ' The database was created in the working folder, because Main takes the folder from
        ' CurDir.
        Assert.Equal("NET", Abfrage("SELECT networkcode FROM network_table", Start)(0)(0))
        ' The backup folder named in protokoll_kopie_pfad.txt receives exactly one log copy.
        Assert.Single(Directory.GetFiles(Sicherung))
    End Sub

End Class
