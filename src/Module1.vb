''' <summary>
''' The start of the program and the helpers that Module2 uses.
''' </summary>
Module Module1

    ''' <summary>
    ''' Creates the routing database in the current folder when it is not there, imports the routing
    ''' file named on the command line, and backs up the log.
    ''' </summary>
    Public Sub Main()
        actpfad = CurDir()
        GeoRouter_Datenbankname = actpfad & "\GeoRouter.mdb"
        protokoll_writer = New StreamWriter(actpfad & "\georoute_protokoll.txt")
        GALSABEX_WebForm.Show()

        If Check_Georouter_Datenbank_schon_vorhanden() = 0 Then
            New_GeoRouter_Datenbank()
        End If
        GeoRouterImp_Neu(Replace(Command(), """", ""))

        protokoll_writer.Close()
        Check_Protokoll_Kopie_Pfad()
        If protokoll_kopie_pfad_str <> "" Then
            Datensicherung_Protokolldatei()
        End If
        End
    End Sub

    Public Sub SetHourGlass(ByVal Formular As Form)
        Formular.Cursor = Cursors.WaitCursor
    End Sub

    Public Sub ResetMouse(ByVal Formular As Form)
        Formular.Cursor = Cursors.Default
    End Sub

    ''' <summary>Shows the current error in a message box.</summary>
    Public Sub ShowError()
        MsgBox("Fehler " & Err.Number & ": " & Err.Description, MsgBoxStyle.Critical)
    End Sub

    ''' <summary>Writes the current error to the log.</summary>
    Public Sub ShowError_Protokoll()
        protokoll_writer.WriteLine("Fehler " & Err.Number & ": " & Err.Description)
    End Sub

    ''' <summary>The file name with its extension: "C:\Daten\GeoRouter.mdb" gives "GeoRouter.mdb".</summary>
    Public Function Dateiname(ByVal PfadName As String) As String
        Dateiname = Mid(PfadName, InStrRev(PfadName, "\") + 1)
    End Function

    ''' <summary>The name without its extension: "GeoRouter.mdb" gives "GeoRouter".</summary>
    Public Function NameOhneKennung(ByVal Name As String) As String
        NameOhneKennung = Left(Name, InStrRev(Name, ".") - 1)
    End Function

    ''' <summary>The folder: "C:\Daten\GeoRouter.mdb" gives "C:\Daten".</summary>
    Public Function Pfad(ByVal PfadName As String) As String
        Pfad = Left(PfadName, InStrRev(PfadName, "\") - 1)
    End Function

End Module
